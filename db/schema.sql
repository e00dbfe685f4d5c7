-- WMSPDA database: the tables and stored procedures the program calls through ODBC, and the two
-- accounts it signs in with. Safe to load again: existing rows are kept.
CREATE DATABASE IF NOT EXISTS wmspda;
USE wmspda;

CREATE TABLE IF NOT EXISTS sys_config (
    cfg_code VARCHAR(50) PRIMARY KEY,
    cfg_description VARCHAR(200),
    cfg_value VARCHAR(200)
);
INSERT IGNORE INTO sys_config VALUES ('COMPANY', 'My Company', '');

CREATE TABLE IF NOT EXISTS user_groups (
    user_group VARCHAR(50) PRIMARY KEY,
    group_name VARCHAR(100),
    access_lvl INT NOT NULL DEFAULT 10
);

-- profile: the sign-on profile SignOn sends, for the Encryption setting sha256 the upper-case hex
-- SHA-256 of user ID and password joined.
CREATE TABLE IF NOT EXISTS users (
    user_id VARCHAR(50) PRIMARY KEY,
    profile VARCHAR(256) NOT NULL,
    username VARCHAR(100),
    user_group VARCHAR(50),
    language VARCHAR(50),
    warehouse VARCHAR(50),
    date_format VARCHAR(20) NOT NULL DEFAULT 'dd/MM/yyyy',
    last_logout DATETIME
);

CREATE TABLE IF NOT EXISTS clients (
    client VARCHAR(50) PRIMARY KEY,
    client_name VARCHAR(100)
);

CREATE TABLE IF NOT EXISTS user_clients (
    user_id VARCHAR(50),
    client VARCHAR(50),
    PRIMARY KEY (user_id, client)
);

CREATE TABLE IF NOT EXISTS products (
    client VARCHAR(50),
    item_no VARCHAR(50),
    product_class VARCHAR(50),
    description VARCHAR(80),
    product_group VARCHAR(50),
    reorder_qty DECIMAL(18,6),
    max_stock DECIMAL(18,6),
    grade VARCHAR(50),
    status VARCHAR(50) NOT NULL DEFAULT 'ACTIVE',
    retail_price DECIMAL(18,6),
    image_file VARCHAR(50),
    brand VARCHAR(50),
    pick_unit VARCHAR(50),
    item_height DECIMAL(18,6),
    item_depth DECIMAL(18,6),
    item_width DECIMAL(18,6),
    item_weight DECIMAL(18,6),
    item_qty DECIMAL(18,6),
    uom_2_level CHAR(1),
    updated_by VARCHAR(50),
    PRIMARY KEY (client, item_no)
);

CREATE TABLE IF NOT EXISTS locations (
    warehouse VARCHAR(50),
    location VARCHAR(50),
    zone VARCHAR(50),
    status VARCHAR(20) NOT NULL DEFAULT 'AVAIL',
    loc_type VARCHAR(10) NOT NULL DEFAULT 'S',
    PRIMARY KEY (warehouse, location)
);

CREATE TABLE IF NOT EXISTS prefer_locations (
    client VARCHAR(50),
    item_no VARCHAR(50),
    warehouse VARCHAR(50),
    row_no INT,
    location VARCHAR(50),
    updated_by VARCHAR(50),
    PRIMARY KEY (client, item_no, warehouse, row_no)
);

CREATE TABLE IF NOT EXISTS stock (
    client VARCHAR(50),
    item_no VARCHAR(50),
    grade VARCHAR(50),
    warehouse VARCHAR(50),
    location VARCHAR(50),
    qty DECIMAL(18,6)
);

CREATE TABLE IF NOT EXISTS sales_orders (
    order_no VARCHAR(50) PRIMARY KEY,
    client VARCHAR(50),
    customer VARCHAR(50),
    order_date DATETIME,
    status VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS sales_order_lines (
    order_no VARCHAR(50),
    item_no VARCHAR(50),
    qty DECIMAL(18,6)
);

DELIMITER //

CREATE OR REPLACE PROCEDURE about_system()
BEGIN
    SELECT cfg_code, cfg_description, cfg_value FROM sys_config;
END //

CREATE OR REPLACE PROCEDURE rf3_check_user_password(p_user VARCHAR(50), p_profile VARCHAR(256))
BEGIN
    SELECT 0 AS sqlstatus, '' AS sqlmsg FROM users WHERE user_id = p_user AND profile = p_profile;
END //

CREATE OR REPLACE PROCEDURE get_user_profile(p_user VARCHAR(50))
BEGIN
    SELECT u.user_id AS userid, u.username, u.user_group AS User_Group, g.access_lvl AS Access_Lvl,
           g.group_name, u.language AS Language, u.warehouse AS Warehouse, u.date_format
    FROM users u LEFT JOIN user_groups g ON g.user_group = u.user_group
    WHERE u.user_id = p_user;
END //

CREATE OR REPLACE PROCEDURE logout_system(p_user VARCHAR(50))
BEGIN
    UPDATE users SET last_logout = NOW() WHERE user_id = p_user;
END //

CREATE OR REPLACE PROCEDURE get_user_client(p_user VARCHAR(50))
BEGIN
    SELECT client FROM user_clients WHERE user_id = p_user ORDER BY client;
END //

CREATE OR REPLACE PROCEDURE get_client(p_client VARCHAR(50))
BEGIN
    SELECT client, client_name FROM clients WHERE client = p_client;
END //

CREATE OR REPLACE PROCEDURE get_matching_product2(p_client VARCHAR(50), p_item VARCHAR(80),
                                                  p_status VARCHAR(50), p_user VARCHAR(50))
BEGIN
    SELECT p.item_no, p.description FROM products p
    JOIN user_clients uc ON uc.client = p.client AND uc.user_id = p_user
    WHERE p.client = p_client AND p.item_no LIKE IFNULL(p_item, '%')
      AND (p_status IS NULL OR p.status = p_status)
    ORDER BY p.item_no;
END //

CREATE OR REPLACE PROCEDURE ITEM_GRADE_STOCK_GET(p_client VARCHAR(50), p_item VARCHAR(50))
BEGIN
    SELECT grade AS stock_description, SUM(qty) AS qty FROM stock
    WHERE client = p_client AND item_no = p_item
    GROUP BY grade ORDER BY grade;
END //

CREATE OR REPLACE PROCEDURE rpt_item_salesorder(p_client VARCHAR(50), p_item VARCHAR(50),
                                                p_start VARCHAR(30), p_end VARCHAR(30), p_status VARCHAR(20))
BEGIN
    SELECT o.order_no, o.customer, o.status FROM sales_orders o
    WHERE o.client = p_client
      AND EXISTS (SELECT 1 FROM sales_order_lines l WHERE l.order_no = o.order_no AND l.item_no = p_item)
      AND (p_start IS NULL OR o.order_date >= CAST(p_start AS DATETIME))
      AND (p_end IS NULL OR o.order_date <= CAST(p_end AS DATETIME))
      AND (p_status IS NULL OR p_status = 'ALL' OR o.status = p_status)
    ORDER BY o.order_date, o.order_no;
END //

-- Locations of the warehouse with the given status and type, optionally in a zone, starting with
-- the location text, and holding no stock other than the given client's item.
CREATE OR REPLACE PROCEDURE location_available_get(p_warehouse VARCHAR(50), p_zone VARCHAR(50),
        p_location VARCHAR(50), p_status VARCHAR(20), p_type VARCHAR(10), p_client VARCHAR(50), p_item VARCHAR(50))
BEGIN
    SELECT l.location AS Location FROM locations l
    WHERE l.warehouse = p_warehouse
      AND (p_zone IS NULL OR l.zone = p_zone)
      AND (p_location IS NULL OR l.location LIKE CONCAT(p_location, '%'))
      AND l.status = p_status AND l.loc_type = p_type
      AND NOT EXISTS (SELECT 1 FROM stock s
                      WHERE s.warehouse = l.warehouse AND s.location = l.location AND s.qty > 0
                        AND NOT (s.client <=> p_client AND s.item_no <=> p_item))
    ORDER BY l.location;
END //

CREATE OR REPLACE PROCEDURE product_uom_2_level_update(p_client VARCHAR(50), p_item VARCHAR(50),
        p_pick_unit VARCHAR(50), p_height DECIMAL(18,6), p_depth DECIMAL(18,6), p_width DECIMAL(18,6),
        p_weight DECIMAL(18,6), p_qty DECIMAL(18,6), p_user VARCHAR(50), p_flag VARCHAR(1))
BEGIN
    UPDATE products SET pick_unit = p_pick_unit, item_height = p_height, item_depth = p_depth,
           item_width = p_width, item_weight = p_weight, item_qty = p_qty, uom_2_level = p_flag,
           updated_by = p_user
    WHERE client = p_client AND item_no = p_item;
    IF ROW_COUNT() > 0 THEN
        SELECT 0 AS sqlstatus, 'Unit of measure updated' AS sqlmsg;
    ELSE
        SELECT -1 AS sqlstatus, 'Item not found' AS sqlmsg;
    END IF;
END //

CREATE OR REPLACE PROCEDURE product_prefer_location_update(p_client VARCHAR(50), p_item VARCHAR(50),
        p_warehouse VARCHAR(50), p_row INT, p_location VARCHAR(50), p_user VARCHAR(50))
BEGIN
    IF NOT EXISTS (SELECT 1 FROM products WHERE client = p_client AND item_no = p_item) THEN
        SELECT -1 AS sqlstatus, 'Item not found' AS sqlmsg, p_item AS sqlmsg2;
    ELSEIF NOT EXISTS (SELECT 1 FROM locations WHERE warehouse = p_warehouse AND location = p_location) THEN
        SELECT -2 AS sqlstatus, 'Location not found' AS sqlmsg, p_location AS sqlmsg2;
    ELSE
        REPLACE INTO prefer_locations VALUES (p_client, p_item, p_warehouse, p_row, p_location, p_user);
        SELECT 0 AS sqlstatus, 'Preferred location updated' AS sqlmsg, '' AS sqlmsg2;
    END IF;
END //

CREATE OR REPLACE PROCEDURE delete_product(p_client VARCHAR(50), p_item VARCHAR(50), p_user VARCHAR(50))
BEGIN
    DELETE FROM products WHERE client = p_client AND item_no = p_item;
    IF ROW_COUNT() > 0 THEN
        SELECT 0 AS sqlstatus, 'Item deleted' AS sqlmsg;
    ELSE
        SELECT -1 AS sqlstatus, 'Item not found' AS sqlmsg;
    END IF;
END //

-- 67 parameters in ItemCodeUpdate's order; the positions it leaves empty are not stored.
CREATE OR REPLACE PROCEDURE upd_product(
    p_client VARCHAR(50), p_item VARCHAR(50), p_class VARCHAR(50), p_description VARCHAR(80), p5 VARCHAR(50),
    p_group VARCHAR(50), p7 VARCHAR(50), p8 VARCHAR(50), p9 VARCHAR(50), p10 VARCHAR(50),
    p11 VARCHAR(50), p12 VARCHAR(50), p13 VARCHAR(50), p14 DECIMAL(18,6), p_reorder DECIMAL(18,6),
    p_max_stock DECIMAL(18,6), p17 DECIMAL(18,6), p18 DECIMAL(18,6), p19 DECIMAL(18,6), p20 DECIMAL(18,6),
    p21 VARCHAR(1), p22 DECIMAL(18,6), p23 VARCHAR(1), p24 VARCHAR(1), p25 VARCHAR(1),
    p26 VARCHAR(1), p27 VARCHAR(1), p28 VARCHAR(1), p29 VARCHAR(1), p30 VARCHAR(1),
    p31 VARCHAR(1), p32 VARCHAR(1), p33 VARCHAR(1), p34 VARCHAR(1), p35 VARCHAR(1),
    p36 VARCHAR(1), p37 VARCHAR(1), p38 VARCHAR(1), p39 VARCHAR(50), p40 VARCHAR(50),
    p41 VARCHAR(50), p42 VARCHAR(50), p43 VARCHAR(50), p44 VARCHAR(50), p_grade VARCHAR(50),
    p46 VARCHAR(50), p_status VARCHAR(50), p48 VARCHAR(50), p49 DECIMAL(18,6), p50 DECIMAL(18,6),
    p51 DECIMAL(18,6), p_retail DECIMAL(18,6), p53 DECIMAL(18,6), p54 DECIMAL(18,6), p55 VARCHAR(50),
    p56 VARCHAR(50), p57 DECIMAL(18,6), p_image VARCHAR(50), p59 VARCHAR(50), p60 VARCHAR(50),
    p61 VARCHAR(50), p62 VARCHAR(50), p_user VARCHAR(50), p64 DECIMAL(18,6), p65 DECIMAL(18,6),
    p_brand VARCHAR(50), p67 DECIMAL(18,6))
BEGIN
    INSERT INTO products (client, item_no, product_class, description, product_group, reorder_qty,
                          max_stock, grade, status, retail_price, image_file, brand, updated_by)
    VALUES (p_client, p_item, p_class, p_description, p_group, p_reorder, p_max_stock, p_grade,
            IFNULL(p_status, 'ACTIVE'), p_retail, p_image, p_brand, p_user)
    ON DUPLICATE KEY UPDATE product_class = p_class, description = p_description, product_group = p_group,
        reorder_qty = p_reorder, max_stock = p_max_stock, grade = p_grade, status = IFNULL(p_status, status),
        retail_price = p_retail, image_file = p_image, brand = p_brand, updated_by = p_user;
    SELECT 0 AS sqlstatus, 'Item saved' AS sqlmsg;
END //

DELIMITER ;

-- The Login UID account, used before sign-on, and the Database UID account, whose password is
-- the one SignOn hands to DBConnection after a good sign-on.
CREATE USER IF NOT EXISTS 'wms_login'@'localhost' IDENTIFIED BY 'wms_login_pw';
CREATE USER IF NOT EXISTS 'wms_user'@'localhost' IDENTIFIED BY '<DB_PASSWORD>';
GRANT EXECUTE ON PROCEDURE wmspda.about_system TO 'wms_login'@'localhost';
GRANT EXECUTE ON PROCEDURE wmspda.rf3_check_user_password TO 'wms_login'@'localhost';
GRANT EXECUTE ON wmspda.* TO 'wms_user'@'localhost';
