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

INSERT INTO Users (UserID, LoginName, UniqueIdentifierID) VALUES (1, 'testuser', 5001);

INSERT INTO Promotions (PromotionID, PromotionName, SiteID, StatusID) VALUES
    (1, 'Spring Tire Rebate', 2, 1),
    (2, 'Obsalia Soccer Rebate', 2, 1),
    (3, 'Winter Tire Rebate (ended)', 2, 0),
    (4, 'Fleet Tire Rebate', 3, 1);
