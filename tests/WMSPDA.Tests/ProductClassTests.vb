Imports System.Web.UI.WebControls
Imports Xunit

''' <summary>Item maintenance through modProductClass over a signed-on Login's ConnectionString.</summary>
Public Class ProductClassTests
    ''' <summary>
    ''' Holds the ConnectionString of a Login signed on as TUSER, so each call below runs over that
    ''' account rather than the root client that Sql uses.
    ''' </summary>
    Private ReadOnly Connect As String
    ''' <summary>
    ''' A new object per test, aimed at TCL and TITEM. The _Selected properties carry inputs, and
    ''' SQLstatus_Selected and SQLmsg_Selected carry results, 0 on success and -1 on failure.
    ''' </summary>
    Private ReadOnly Product As New modProductClass With {.Client_Selected = "TCL", .Item_Selected = "TITEM"}

    Public Sub New()
        AddTestUser()
        ' TITEM has no stock. TWH has A-01 and A-02 in zone Z1 and B-01 in Z2, and A-02 holds
        ' another item's stock.
        Sql("DELETE FROM products WHERE client = 'TCL'; DELETE FROM stock WHERE client = 'TCL';" &
            "DELETE FROM locations WHERE warehouse = 'TWH';" &
            "INSERT INTO products (client, item_no, description) VALUES ('TCL', 'TITEM', 'Test item');" &
            "INSERT INTO locations (warehouse, location, zone) VALUES ('TWH', 'A-01', 'Z1'), ('TWH', 'A-02', 'Z1'), ('TWH', 'B-01', 'Z2');" &
            "INSERT INTO stock VALUES ('TCL', 'OTHER', 'A', 'TWH', 'A-02', 5);")
        Dim account As New UserProfile.Login
        account.SignOn("TUSER", "secret")
        Connect = account.ConnectionString
    End Sub

    <Fact>
    Public Sub ItemCodeUpdateSavesTheItem()
        ' TNEW is not in products beforehand, so the row read back shows ItemCodeUpdate creating
        ' it.
        Product.Item_Selected = "TNEW"
        Product.ItemDescription_Selected = "New item"
        Product.ProdGrp_Selected = "GRP"
        Product.ReOrder_Selected = "12.5"
        Product.Retail_Selected = "3.1415926"
        Product.Status_Selected = "ACTIVE"
        Product.Brand_Selected = "ACME"
        Product.ItemCodeUpdate(Connect, "TUSER")
        Assert.Equal(0, Product.SQLstatus_Selected)
        ' Numbers come back with six decimals, so 3.1415926 is stored rounded to 3.141593;
        ' updated_by takes the user passed in.
        Assert.Equal("New item" & vbTab & "GRP" & vbTab & "12.500000" & vbTab & "3.141593" & vbTab & "ACME" & vbTab & "TUSER",
                     Sql("SELECT description, product_group, reorder_qty, retail_price, brand, updated_by FROM products WHERE client = 'TCL' AND item_no = 'TNEW'"))
        ' Text that is not a number must end with status -1 rather than an exception.
        Product.ReOrder_Selected = "twelve"
        Product.ItemCodeUpdate(Connect, "TUSER")
        Assert.Equal(-1, Product.SQLstatus_Selected)
    End Sub

    <Fact>
    Public Sub ItemCodeDeleteRemovesTheItemOnce()
        ' The first delete succeeds. A connection to an unknown DSN then gives -1, and deleting
        ' the item that is now gone gives -1 with "Item not found".
        Product.ItemCodeDelete(Connect, "TUSER")
        Assert.Equal(0, Product.SQLstatus_Selected)
        Assert.Equal("0", Sql("SELECT COUNT(*) FROM products WHERE client = 'TCL' AND item_no = 'TITEM'"))
        Product.ItemCodeDelete(Encrypt("Provider=MSDASQL; DSN=NoSuchDSN; UID=x; PWD=y"), "TUSER")
        Assert.Equal(-1, Product.SQLstatus_Selected)
        Product.ItemCodeDelete(Connect, "TUSER")
        Assert.Equal(-1, Product.SQLstatus_Selected)
        Assert.Equal("Item not found", Product.SQLmsg_Selected)
    End Sub

    <Fact>
    Public Sub PreferredLocationUpdateStoresAKnownLocation()
        ' Sets preferred row 1 to A-01, a location that exists in TWH.
        Product.PreferredLocationUpdate("TWH", 1, "A-01", Connect, "TUSER")
        Assert.Equal(0, Product.SQLstatus_Selected)
        Assert.Equal("A-01", Sql("SELECT location FROM prefer_locations WHERE client = 'TCL' AND item_no = 'TITEM' AND row_no = 1"))
    End Sub

    <Fact>
    Public Sub PreferredLocationUpdateRefusesAnUnknownLocation()
        Product.PreferredLocationUpdate("TWH", 1, "NOWHERE", Connect, "TUSER")
        ' Only a negative status is required for a location that TWH lacks.
        Assert.True(Product.SQLstatus_Selected < 0)
    End Sub

    <Fact>
    Public Sub ItemUOM2LevelUpdateStoresThePickUnit()
        ' Depth and width are set but not read back; uom_2_level is expected to become Y.
        Product.PickUnit_Selected = "CTN"
        Product.ItemHeight_Selected = "1.5"
        Product.ItemDepth_Selected = "2"
        Product.ItemWidth_Selected = "3"
        Product.ItemWeight_Selected = "4.25"
        Product.ItemQty_Selected = "12"
        Product.ItemUOM2LevelUpdate(Connect, "TUSER")
        Assert.Equal(0, Product.SQLstatus_Selected)
        Assert.Equal("CTN" & vbTab & "1.500000" & vbTab & "4.250000" & vbTab & "12.000000" & vbTab & "Y",
                     Sql("SELECT pick_unit, item_height, item_weight, item_qty, uom_2_level FROM products WHERE client = 'TCL' AND item_no = 'TITEM'"))
        Product.ItemHeight_Selected = "tall"
        Product.ItemUOM2LevelUpdate(Connect, "TUSER")
        Assert.Equal(-1, Product.SQLstatus_Selected)
    End Sub

    <Fact>
    Public Sub LoadlocationListsFreeLocations()
        Dim box As New ListBox
        ' With the empty argument and zone Z1, A-02 drops out because it holds stock and B-01
        ' because it is in Z2, leaving A-01.
        Product.Loadlocation(box, Connect, "TUSER", "TWH", "", "Z1", "TCL", "TITEM")
        Assert.Equal({"A-01"}, box.Items.Cast(Of ListItem)().Select(Function(i) i.Text).ToArray())
    End Sub
End Class
