-- Tables of the inventory database that the supplier material code import reads and writes, with sample rows.
CREATE TABLE IF NOT EXISTS inventory (
    InventoryID INT NOT NULL PRIMARY KEY,
    InventoryName VARCHAR(100) NOT NULL
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS staffroleinventory (
    StaffRoleID INT NOT NULL,
    InventoryID INT NOT NULL REFERENCES inventory (InventoryID),
    PRIMARY KEY (StaffRoleID, InventoryID)
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS materials (
    MaterialID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    MaterialCode VARCHAR(50) NOT NULL UNIQUE
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS suppliers (
    SupplierID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    SupplierCode VARCHAR(50) NOT NULL UNIQUE
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS units (
    UnitID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    UnitName VARCHAR(50) NOT NULL UNIQUE
) ENGINE=InnoDB;

CREATE TABLE IF NOT EXISTS suppliermaterialcode (
    MaterialID INT NOT NULL PRIMARY KEY,
    SupplierMaterialCode VARCHAR(50) NOT NULL,
    Supplier1ID INT NULL,
    Supplier2ID INT NULL,
    Supplier3ID INT NULL,
    Supplier4ID INT NULL,
    Supplier5ID INT NULL,
    UnitID INT NOT NULL,
    FOREIGN KEY (MaterialID) REFERENCES materials (MaterialID),
    FOREIGN KEY (Supplier1ID) REFERENCES suppliers (SupplierID),
    FOREIGN KEY (Supplier2ID) REFERENCES suppliers (SupplierID),
    FOREIGN KEY (Supplier3ID) REFERENCES suppliers (SupplierID),
    FOREIGN KEY (Supplier4ID) REFERENCES suppliers (SupplierID),
    FOREIGN KEY (Supplier5ID) REFERENCES suppliers (SupplierID),
    FOREIGN KEY (UnitID) REFERENCES units (UnitID)
) ENGINE=InnoDB;

INSERT IGNORE INTO inventory (InventoryID, InventoryName) VALUES (1, 'Head Office');
INSERT IGNORE INTO staffroleinventory (StaffRoleID, InventoryID) VALUES (2, 1);
INSERT IGNORE INTO materials (MaterialCode) VALUES ('M001'), ('M002'), ('M003');
INSERT IGNORE INTO suppliers (SupplierCode) VALUES ('S01'), ('S02'), ('S03');
INSERT IGNORE INTO units (UnitName) VALUES ('kg'), ('box'), ('bottle');
