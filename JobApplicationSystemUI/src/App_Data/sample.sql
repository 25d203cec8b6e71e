-- A little sample data; the user admin (password admin) has the role Administrator.
INSERT INTO [Role] ([RoleName]) VALUES ('Administrator'), ('Recruiter');
INSERT INTO [User] ([Username], [Password], [Firstname], [Lastname], [Email], [Phone]) VALUES
  ('admin', 'admin', 'Ada', 'Admin', 'admin@example.com', '555-0100'),
  ('rita', 'recruit', 'Rita', 'Rivera', 'rita@example.com', '555-0101');
INSERT INTO [UserRole] ([UserID], [RoleID]) VALUES (1, 1), (2, 2);
INSERT INTO [Departments] ([Name]) VALUES ('Engineering'), ('Sales'), ('Finance');
INSERT INTO [Positions] ([Title]) VALUES ('Software Developer'), ('Account Manager'), ('Accountant');
INSERT INTO [JobOpenings] ([JobPosition], [OpenDate], [ExpirationDate], [Description], [DepartmentID]) VALUES
  (1, '2026-11-01 00:00:00', '2027-01-31 00:00:00', 'Build and maintain the company''s web applications.', 1),
  (2, '2026-11-15 00:00:00', '2027-02-15 00:00:00', 'Look after our key customer accounts.', 2),
  (3, '2026-12-01 00:00:00', '2027-03-01 00:00:00', 'Keep the books and prepare the monthly reports.', 3);
INSERT INTO [Applications] ([FirstName], [LastName], [Address], [City], [State], [ZIP], [EmailAddress], [HomePhone], [AvaliableToStart], [JobOpeningID]) VALUES
  ('John', 'Smith', '12 Main Street', 'Springfield', 'IL', '62701', 'john.smith@example.com', '555-0110', '2027-01-04 00:00:00', 1),
  ('Mary', 'Jones', '7 Oak Avenue', 'Portland', 'OR', '97201', 'mary.jones@example.com', '555-0111', '2027-02-01 00:00:00', 2),
  ('Peter', 'Brown', '3 Elm Road', 'Austin', 'TX', '73301', 'peter.brown@example.com', '555-0112', '2027-01-15 00:00:00', 3);
INSERT INTO [Education] ([ApplicationID], [SchoolName], [SchoolLocation], [AttendedFrom], [AttendedTo], [CreditHoursCompleted], [Graduate], [Major], [Minor]) VALUES
  (1, 'State University', 'Springfield', '2015-09-01 00:00:00', '2019-06-30 00:00:00', 120, 'Y', 'Computer Science', 'Mathematics'),
  (2, 'City College', 'Portland', '2016-09-01 00:00:00', '2020-06-30 00:00:00', 118, 'Y', 'Business', 'Marketing'),
  (3, 'Tech Institute', 'Austin', '2017-09-01 00:00:00', '2019-06-30 00:00:00', 60, 'N', 'Accounting', '');
INSERT INTO [EmploymentHistory] ([ApplicantID], [EmployerName], [EmployerLocation], [DateStarted], [DateLeft], [JobTitle]) VALUES
  (1, 'Acme Software', 'Chicago', '2019-07-01 00:00:00', '2026-10-31 00:00:00', 'Developer'),
  (2, 'Northwind Traders', 'Seattle', '2020-08-01 00:00:00', '2026-09-30 00:00:00', 'Sales Associate'),
  (3, 'Contoso Ltd', 'Dallas', '2019-08-01 00:00:00', '2026-11-30 00:00:00', 'Bookkeeper');
