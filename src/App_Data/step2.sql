-- Schema and seed data of the step 2 page's database. The scripts make App_Data/step2.sqlite
-- afresh from this file.

CREATE TABLE Users (
    UserID INTEGER PRIMARY KEY,
    LoginName TEXT NOT NULL UNIQUE,
    UniqueIdentifierID INTEGER NOT NULL
);

-- GetPromotions(siteID, statusID) lists the promotions of one site in one status.
CREATE TABLE Promotions (
    PromotionID INTEGER PRIMARY KEY,
    PromotionName TEXT NOT NULL,
    SiteID INTEGER NOT NULL,
    StatusID INTEGER NOT NULL
);

-- Profile values of each user, kept by the stand-in profile provider.
CREATE TABLE Profiles (
    UserName TEXT NOT NULL,
    PropertyName TEXT NOT NULL,
    PropertyValue TEXT,
    PRIMARY KEY (UserName, PropertyName)
);

INSERT INTO Users (UserID, LoginName, UniqueIdentifierID) VALUES
    (1, 'testuser', 5001),
    (2, 'cartuser', 5002),
    (3, 'socceruser', 5003);

INSERT INTO Promotions (PromotionID, PromotionName, SiteID, StatusID) VALUES
    (1, 'Spring Tire Rebate', 2, 1),
    (2, 'Obsalia Soccer Rebate', 2, 1),
    (3, 'Winter Tire Rebate (ended)', 2, 0),
    (4, 'Fleet Tire Rebate', 3, 1);

-- Dealer locations and each one's time in a promotion (dates as yyyy-MM-dd text).
CREATE TABLE Dealers (
    DealerID INTEGER PRIMARY KEY,
    DealerName TEXT NOT NULL,
    Address TEXT NOT NULL,
    City TEXT NOT NULL,
    State TEXT NOT NULL
);

CREATE TABLE PromotionDealers (
    PromotionID INTEGER NOT NULL,
    DealerID INTEGER NOT NULL,
    StartDate TEXT NOT NULL,
    EndDate TEXT NOT NULL
);

-- Tire brands, the promotions' tire models (listed by name) and each model's sizes.
CREATE TABLE Brands (
    BrandID INTEGER PRIMARY KEY,
    BrandName TEXT NOT NULL
);

CREATE TABLE TireModels (
    PromotionID INTEGER NOT NULL,
    BrandID INTEGER NOT NULL,
    ModelName TEXT NOT NULL
);

CREATE TABLE TireSizes (
    TireSizeID INTEGER PRIMARY KEY,
    ModelName TEXT NOT NULL,
    SizeName TEXT NOT NULL
);

CREATE TABLE SoccerLeagues (
    LeagueID INTEGER PRIMARY KEY,
    PromotionID INTEGER NOT NULL,
    LeagueName TEXT NOT NULL
);

-- The vehicles each promotion covers: one row per model and year.
CREATE TABLE VehicleMakes (
    MakeID INTEGER PRIMARY KEY,
    MakeName TEXT NOT NULL
);

CREATE TABLE Vehicles (
    VehicleID INTEGER PRIMARY KEY,
    PromotionID INTEGER NOT NULL,
    YearID INTEGER NOT NULL,
    MakeID INTEGER NOT NULL,
    ModelName TEXT NOT NULL
);

-- OH has two cities; Tire Town has two locations in Columbus; the Other dealer's one location
-- reads "Other ..."; Wheel Works took part in 2020 only; Lake Tire (MI) is in promotion 1 only.
INSERT INTO Dealers (DealerID, DealerName, Address, City, State) VALUES
    (1, 'Tire Town', '100 Main St', 'Columbus', 'OH'),
    (2, 'Tire Town', '250 High St', 'Columbus', 'OH'),
    (3, 'Other', 'Other (not listed)', 'Columbus', 'OH'),
    (4, 'Quick Tire', '12 Oak Ave', 'Dayton', 'OH'),
    (5, 'Wheel Works', '8 Elm St', 'Dayton', 'OH'),
    (6, 'Lake Tire', '9 Shore Rd', 'Detroit', 'MI');

INSERT INTO PromotionDealers (PromotionID, DealerID, StartDate, EndDate)
    SELECT PromotionID, DealerID, '2000-01-01', '2099-12-31' FROM Promotions, Dealers WHERE PromotionID <= 2 AND DealerID <= 4;
INSERT INTO PromotionDealers (PromotionID, DealerID, StartDate, EndDate) VALUES
    (1, 5, '2020-01-01', '2020-12-31'),
    (1, 6, '2000-01-01', '2099-12-31');

INSERT INTO Brands (BrandID, BrandName) VALUES (1, 'Obsalia'), (2, 'Trailstar');

INSERT INTO TireModels (PromotionID, BrandID, ModelName) VALUES
    (1, 1, 'Citywise'),
    (1, 1, 'Pathfinder AT'),
    (1, 2, 'Trail Grip'),
    (2, 1, 'Pathfinder AT'),
    (2, 2, 'Trail Grip'),
    (2, 2, 'Trail Grip Sport');

INSERT INTO TireSizes (TireSizeID, ModelName, SizeName) VALUES
    (1, 'Pathfinder AT', '225/65R17'),
    (2, 'Pathfinder AT', '245/70R16'),
    (3, 'Citywise', '205/55R16'),
    (4, 'Trail Grip', '265/70R17'),
    (5, 'Trail Grip Sport', '275/55R20');

INSERT INTO SoccerLeagues (LeagueID, PromotionID, LeagueName) VALUES
    (1, 2, 'Central Youth Soccer'),
    (2, 2, 'Valley Soccer Club');

INSERT INTO VehicleMakes (MakeID, MakeName) VALUES (1, 'Ford'), (2, 'Honda');

-- Promotion 2 covers the 2024 and later vehicles of promotion 1.
INSERT INTO Vehicles (VehicleID, PromotionID, YearID, MakeID, ModelName) VALUES
    (1, 1, 2023, 2, 'Civic'),
    (2, 1, 2024, 1, 'Escape'),
    (3, 1, 2024, 1, 'F-150'),
    (4, 1, 2024, 2, 'Civic'),
    (5, 1, 2025, 1, 'Escape'),
    (6, 1, 2025, 2, 'CR-V');
INSERT INTO Vehicles (PromotionID, YearID, MakeID, ModelName)
    SELECT 2, YearID, MakeID, ModelName FROM Vehicles WHERE YearID >= 2024;

-- The choices saved by step 2, one cart per submission; a cart belongs to a known user.
CREATE TABLE Carts (
    CartID INTEGER PRIMARY KEY,
    UserID INTEGER NOT NULL REFERENCES Users (UserID),
    IdentifierID INTEGER,
    PromotionID INTEGER NOT NULL,
    DealerState TEXT,
    DealerCity TEXT,
    DealerName TEXT,
    DealerID INTEGER,
    DealerNameOther TEXT,
    InvoiceNumber TEXT,
    PurchaseDate DATETIME,
    TireSizeID INTEGER,
    TireModel TEXT,
    TireModelOther TEXT,
    TireSizeOther TEXT,
    VehicleYearID INTEGER,
    VehicleMakeID INTEGER,
    VehicleModelID INTEGER,
    BrandID INTEGER,
    SoccerLeagueID INTEGER,
    SoccerRebateCode TEXT
);
