-- The CRM page's database (SQLite). host/start creates src/App_Data/crm.db from this file when it is missing.

-- A hospital, with the base URL of its bill-history application.
CREATE TABLE Hospital (
    HoCode         TEXT PRIMARY KEY,
    BillHistoryUrl TEXT NOT NULL DEFAULT ''
);

-- A menu item: module (CM for CRM), status (E: enabled), type (UM: user menu), group and link.
CREATE TABLE Menu (
    MenuId         INTEGER PRIMARY KEY,
    ModuleCode     TEXT NOT NULL,
    MenuStatus     TEXT NOT NULL DEFAULT 'E',
    MenuType       TEXT NOT NULL DEFAULT 'UM',
    MENUGROUP      TEXT NOT NULL,
    MenuName       TEXT NOT NULL,
    MenuUrl        TEXT NOT NULL DEFAULT '',
    CMENU_UNIQUEID TEXT
);

-- Which user has which menu item at which hospital.
CREATE TABLE UserMenu (
    HoCode   TEXT NOT NULL REFERENCES Hospital (HoCode),
    UserCode TEXT NOT NULL,
    MenuId   INTEGER NOT NULL REFERENCES Menu (MenuId),
    PRIMARY KEY (HoCode, UserCode, MenuId)
);

CREATE TABLE Patient (
    PtNo       TEXT PRIMARY KEY,
    Salutation TEXT NOT NULL DEFAULT '',
    PtFullName TEXT NOT NULL,
    PtGender   TEXT NOT NULL,
    PtDOB      DATE,
    PtAge      TEXT,
    AddressAll TEXT NOT NULL DEFAULT '',
    PtPhone    TEXT NOT NULL DEFAULT '',
    PtMobile   TEXT NOT NULL DEFAULT ''
);
