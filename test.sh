#!/usr/bin/env bash
# Installs what a new machine lacks (Debian's Mono and MariaDB, NuGet's packages), starts the
# database, builds and runs the tests.
set -e
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || [ ! -e /usr/lib/mono/4.5/System.Web.dll ] || [ ! -e /usr/lib/mono/4.5/System.Data.dll ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-runtime libmono-system-web4.0-cil libmono-system-data4.0-cil >/dev/null
fi
source db/setup.sh
dotnet test tests/WMSPDA.Tests
