-- The site's database (SQLite): one table per definition in JobApplicationSystem/src/Business,
-- table and column names as the definitions give them. The start script runs this file, then
-- sample.sql, when App_Data/JobApplication.db is absent.
CREATE TABLE [Role] (
  [RoleID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [RoleName] NVARCHAR(25) NOT NULL);

CREATE TABLE [User] (
  [UserID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [Username] NVARCHAR(25) NOT NULL,
  [Password] NVARCHAR(25) NOT NULL,
  [Firstname] NVARCHAR(25) NOT NULL,
  [Lastname] NVARCHAR(25),
  [Email] NVARCHAR(255) NOT NULL,
  [Phone] NVARCHAR(20) NOT NULL);

CREATE TABLE [UserRole] (
  [UserID] INT NOT NULL PRIMARY KEY REFERENCES [User] ([UserID]),
  [RoleID] INT NOT NULL REFERENCES [Role] ([RoleID]));

CREATE TABLE [Departments] (
  [ID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [Name] NVARCHAR(50),
  [Image] NVARCHAR(100),
  [Photo] BLOB);

CREATE TABLE [Positions] (
  [ID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [Title] NVARCHAR(40),
  [Image] NVARCHAR(100),
  [Photo] BLOB);

CREATE TABLE [JobOpenings] (
  [ID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [JobPosition] INT NOT NULL REFERENCES [Positions] ([ID]),
  [OpenDate] DATETIME,
  [ExpirationDate] DATETIME,
  [Description] NTEXT,
  [DepartmentID] INT REFERENCES [Departments] ([ID]));

CREATE TABLE [Applications] (
  [ID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [FirstName] NVARCHAR(50),
  [LastName] NVARCHAR(50),
  [Address] NVARCHAR(50),
  [City] NVARCHAR(50),
  [State] NVARCHAR(20),
  [ZIP] NVARCHAR(20),
  [EmailAddress] NVARCHAR(100),
  [HomePhone] NVARCHAR(20),
  [WorkPhone] NVARCHAR(20),
  [SSN] NVARCHAR(15),
  [Image] NVARCHAR(100),
  [AvaliableToStart] DATETIME,
  [JobOpeningID] INT REFERENCES [JobOpenings] ([ID]),
  [Photo] BLOB);

CREATE TABLE [Education] (
  [ID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [ApplicationID] INT REFERENCES [Applications] ([ID]),
  [SchoolName] NVARCHAR(100),
  [SchoolLocation] NVARCHAR(100),
  [AttendedFrom] DATETIME,
  [AttendedTo] DATETIME,
  [CreditHoursCompleted] FLOAT,
  [Graduate] NVARCHAR(1),
  [Major] NVARCHAR(50),
  [Minor] NVARCHAR(50));

CREATE TABLE [EmploymentHistory] (
  [ID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [ApplicantID] INT REFERENCES [Applications] ([ID]),
  [EmployerName] NVARCHAR(40),
  [EmployerLocation] NVARCHAR(100),
  [DateStarted] DATETIME,
  [DateLeft] DATETIME,
  [JobTitle] NVARCHAR(40));
