CREATE TABLE Users (pId CHAR(36) PRIMARY KEY, Username TEXT, ApplicationName TEXT DEFAULT '/',
  Email TEXT, Comment TEXT, Password TEXT, PasswordQuestion TEXT, PasswordAnswer TEXT, IsApproved BOOLEAN DEFAULT 1,
  LastActivityDate DATETIME DEFAULT CURRENT_TIMESTAMP, LastLoginDate DATETIME DEFAULT CURRENT_TIMESTAMP,
  LastPasswordChangedDate DATETIME DEFAULT CURRENT_TIMESTAMP, CreationDate DATETIME DEFAULT CURRENT_TIMESTAMP,
  IsOnLine BOOLEAN DEFAULT 0, IsLockedOut BOOLEAN DEFAULT 0, LastLockedOutDate DATETIME DEFAULT CURRENT_TIMESTAMP,
  FailedPasswordAttemptCount INTEGER DEFAULT 0, FailedPasswordAttemptWindowStart DATETIME DEFAULT CURRENT_TIMESTAMP,
  FailedPasswordAnswerAttemptCount INTEGER DEFAULT 0, FailedPasswordAnswerAttemptWindowStart DATETIME DEFAULT CURRENT_TIMESTAMP);
CREATE TABLE Profiles (UserName, Name, Value, PRIMARY KEY (UserName, Name));
CREATE TABLE Submissions (SubmissionID INTEGER PRIMARY KEY, UserID, CartID, Email, POBox,
  FirstName, LastName, Address, City, StProv, PostalCode, Phone, VehicleYear,
  VehicleMake, VehicleModel, TireModel, TireSize, DocumentSubmitMethodType, ObsaliaPromotionNumber);
CREATE TABLE AdImpressions (SiteID, UserName, PageUrl, Banner, Impressions, Clicks,
  CreatedAt DATETIME DEFAULT CURRENT_TIMESTAMP);

INSERT INTO Users (pId, Username, Password) VALUES
  ('00000000-0000-0000-0000-000000000001', 'alice', 'alice-pass'),
  ('00000000-0000-0000-0000-000000000002', 'bob', 'bob-pass'),
  ('00000000-0000-0000-0000-000000000003', 'carol', 'carol-pass'),
  ('00000000-0000-0000-0000-000000000004', 'dave', 'dave-pass');
INSERT INTO Profiles VALUES ('alice', 'CartID', '1'), ('alice', 'SubmissionID', '1'), ('carol', 'CartID', '2'),
  ('carol', 'SubmissionID', '2'), ('dave', 'SubmissionID', '1');
INSERT INTO Submissions VALUES
  (1, '00000000-0000-0000-0000-000000000001', 1, 'alice@example.com', 'P.O. Box 4410', 'Alice', 'Archer', '12 Elm Street',
   'Springfield', 'IL', '62701', '555-0101', '2019', 'Honda', 'Civic', 'Touring A/S', '205/55R16', 'Mail/Fax', 'PROMO-7731');
INSERT INTO Submissions (SubmissionID, UserID) VALUES (2, '00000000-0000-0000-0000-000000000003');
