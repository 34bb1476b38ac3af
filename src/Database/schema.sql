-- eBioServerLibrary base schema for MySQL/MariaDB, as of version 'eBio 2.0'.
-- It holds every table and column that the SQL in src/Manage/*.vb and the vw_ texts in
-- src/Data/DatabaseConnection.vb use, except what CompanyManagement.UpgradeSoftwareVersion
-- creates or alters on its way from 'eBio 2.0' to the newest version: Locations, LocationEmployees,
-- UserLocations, EmployeeManagers, the visitor tables, DeviceOPLogs, OPCodes, the payroll tables and
-- the columns it adds (LocationId, AttendanceLocationId, AuthToken, Expiry, Settings, DeviceLogs'
-- WebhookSyncStatus, DownloadDate and AttDirectionCode). Load this file, then run the upgrade.
-- Monthly device log tables (DeviceLogs_M_YYYY) are created by the device server, not here.

-- Settings: one row per Name/Value.
CREATE TABLE MasterSettings (
  Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Name varchar(100),
  Value longtext,
  UNIQUE KEY ux_MasterSettings_Name (Name)
);

-- Companies (licence info counts employees per company)
CREATE TABLE Companies (
  CompanyId INT NOT NULL AUTO_INCREMENT PRIMARY KEY
);

-- Employees, their biometrics and attendance categories
CREATE TABLE Employees (
  EmployeeId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EmployeeName varchar(250),
  EmployeeCode varchar(50),
  StringCode varchar(50),
  NumericCode bigint,
  EmployeeRFIDNumber varchar(50),
  EmployeeDevicePassword varchar(50),
  Location varchar(3000),
  AttendanceLocation varchar(50) DEFAULT '',
  VerificationType varchar(50),
  Role varchar(50),
  Department varchar(250),
  Designation varchar(250),
  LastPunch datetime,
  LastPunchDeviceId INT,
  LastPunchDirection varchar(50),
  ExpiryFrom date,
  ExpiryTo date,
  GroupId varchar(25),
  DefaultShiftCode varchar(10),
  ReportingTo text,
  WeeklyOff1 varchar(10),
  WeeklyOff2 varchar(10),
  WeeklyOffDays varchar(50),
  AllPunchConsideration varchar(10),
  WorkStatus varchar(10),
  Password varchar(500),
  OverTimeApplicable varchar(10),
  CategoryId INT,
  CompanyId INT,
  RecordStatus INT DEFAULT 1,
  UNIQUE KEY ux_Employees_EmployeeCode (EmployeeCode)
);

CREATE TABLE EmployeesBio (
  EmployeeBioId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EmployeeCode varchar(50),
  BioName varchar(50),
  BioDescription varchar(250),
  Bio longtext
);

CREATE TABLE VerificationType (
  Code varchar(50) NOT NULL PRIMARY KEY,
  Name varchar(100)
);

CREATE TABLE Categories (
  CategoryId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  CategoryFName varchar(250),
  CategorySName varchar(50),
  OTFormula varchar(50),
  MinOT varchar(50),
  MaxOT varchar(50),
  GraceTime varchar(50),
  EarlyGoingGraceTime varchar(50),
  ConsiderFirstLastPunch varchar(50),
  ConsiderEarlyPunch varchar(50),
  ConsiderLatePunch varchar(50),
  SundayWeeklyOff varchar(50),
  SaturdayWeeklyOff varchar(50),
  WhichSaturday varchar(50),
  CalculateHalfDay varchar(50),
  HalfDayMins varchar(50),
  CalculateAbsentDay varchar(50),
  AbsentDayMins varchar(50),
  PCalculateHalfDay varchar(50),
  PHalfDayMins varchar(50),
  PCalculateAbsentDay varchar(50),
  PAbsentDayMins varchar(50),
  DeductBreakHours varchar(50),
  TransferHPintoCompOff varchar(50),
  TransferWOPintoCompOff varchar(50),
  ForMissedPunch varchar(50),
  WeeklyOff1 varchar(50),
  WeeklyOff2 varchar(50),
  MarkWOandHAsAbsent varchar(50),
  MarkAsAbsentForLate varchar(50),
  ContiousLateDay varchar(50),
  AbsentDayType varchar(50),
  MarkWOandHAsPreDayAbsent varchar(50),
  MarkWOandHAsBothDayAbsent varchar(50),
  MarkHalfDayForLate varchar(50),
  MarkHalfDayForEarlyGoing varchar(50),
  HalfDayLateByMins varchar(50),
  HalfDayEarlyGoingMins varchar(50),
  RecordStatus INT DEFAULT 1
);

-- Members (access-control people who are not employees) and their biometrics
CREATE TABLE Members (
  MemberId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  MemberName varchar(250),
  MemberCode varchar(50),
  StringCode varchar(50),
  NumericCode bigint,
  MemberRFIDNumber varchar(50),
  MemberDevicePassword varchar(50),
  Location varchar(3000),
  AttendanceLocation varchar(250),
  VerificationType varchar(50),
  Role varchar(50),
  ExpiryFrom varchar(20),
  ExpiryTo varchar(20),
  GroupId varchar(25),
  WorkStatus varchar(10),
  UNIQUE KEY ux_Members_MemberCode (MemberCode)
);

CREATE TABLE MembersBio (
  MemberBioId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  MemberCode varchar(50),
  BioName varchar(50),
  BioDescription varchar(250),
  Bio longtext
);

-- Users of the web front end
CREATE TABLE Users (
  UserId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  LoginName varchar(50),
  LoginPassword varchar(500),
  RoleName varchar(50),
  Locations text,
  Permissions text,
  StrongPassword varchar(10),
  BlockInvalidLogin varchar(10),
  Blocked varchar(50),
  UNIQUE KEY ux_Users_LoginName (LoginName)
);

-- Devices, their logs and the per-device sync queues
CREATE TABLE Devices (
  DeviceId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DeviceName varchar(100),
  DeviceDirection varchar(50),
  SerialNumber varchar(50),
  DeviceType varchar(50),
  Location varchar(250) DEFAULT '',
  IsAttendanceDevice INT DEFAULT 1,
  TransactionStamp varchar(50),
  OpStamp varchar(50),
  Timezone varchar(50),
  ActivationCode varchar(250),
  LastPing datetime,
  LastReset datetime
);

CREATE TABLE DeviceLogs (
  DeviceLogId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DeviceId INT,
  EmployeeCode varchar(50),
  MemberCode varchar(50),
  LogDate datetime,
  Direction varchar(50),
  WorkCode INT
);

CREATE TABLE DeviceEmployees (
  Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DeviceId INT,
  EmployeeId INT,
  EmployeeCode varchar(50),
  Role varchar(50),
  Command varchar(50),
  Status varchar(50),
  SyncDate varchar(50),
  IsDirtyDateTime datetime
);

CREATE TABLE DeviceMembers (
  Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DeviceId INT,
  MemberId INT,
  MemberCode varchar(50),
  Role varchar(50),
  Command varchar(50),
  Status varchar(50),
  SyncDate varchar(50),
  IsDirtyDateTime datetime
);

CREATE TABLE WorkCodes (
  WorkCode varchar(50) NOT NULL PRIMARY KEY,
  WorkCodeName varchar(100),
  Description varchar(250)
);

-- Shifts, rosters and holidays
CREATE TABLE ShiftTypes (
  Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Code varchar(2),
  Name varchar(100),
  Location varchar(250) DEFAULT '',
  BeginTime varchar(10),
  EndTime varchar(10),
  PartialDay varchar(10),
  PartialDayBeginTime varchar(10),
  PartialDayEndTime varchar(10),
  FullDayDuration varchar(10),
  PartialDayDuration varchar(10),
  PunchBeginBefore varchar(10),
  PunchEndAfter varchar(10)
);

CREATE TABLE ShiftSchedule (
  Date date NOT NULL,
  EmployeeId INT NOT NULL,
  Day1 varchar(10), Day2 varchar(10), Day3 varchar(10), Day4 varchar(10), Day5 varchar(10),
  Day6 varchar(10), Day7 varchar(10), Day8 varchar(10), Day9 varchar(10), Day10 varchar(10),
  Day11 varchar(10), Day12 varchar(10), Day13 varchar(10), Day14 varchar(10), Day15 varchar(10),
  Day16 varchar(10), Day17 varchar(10), Day18 varchar(10), Day19 varchar(10), Day20 varchar(10),
  Day21 varchar(10), Day22 varchar(10), Day23 varchar(10), Day24 varchar(10), Day25 varchar(10),
  Day26 varchar(10), Day27 varchar(10), Day28 varchar(10), Day29 varchar(10), Day30 varchar(10),
  Day31 varchar(10),
  PRIMARY KEY (EmployeeId, Date)
);

CREATE TABLE CompanyDepartmentShifts (
  CompanyDepartmentShiftId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  CompanyId INT,
  DepartmentId INT,
  FromDate date,
  ToDate date,
  ShiftId INT,
  ShiftType varchar(50),
  LastModifiedDate datetime
);

CREATE TABLE Holidays (
  Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Date date,
  Name varchar(100),
  Location varchar(250) DEFAULT ''
);

-- Leave, out-duty, comp-off and approved attendance
CREATE TABLE LeaveTypes (
  Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Code varchar(2),
  Name varchar(100),
  YearlyLimit decimal(10,2),
  LeaveTypeSName varchar(50),
  Gender varchar(10) DEFAULT 'All',
  RecordStatus INT DEFAULT 1
);

CREATE TABLE Leaves (
  Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EmployeeId INT,
  LeaveTypeId INT,
  FromDate date,
  ToDate date,
  Duration varchar(50),
  Remarks varchar(500),
  ApprovedById INT,
  ApprovedDate datetime,
  Status varchar(50),
  AppliedDate datetime
);

CREATE TABLE EmployeeLeaveLimits (
  Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EmployeeId INT,
  LeaveTypeId INT,
  Year INT,
  AllowedLimit decimal(10,2)
);

CREATE TABLE EmployeeLeaves (
  EmployeeLeavesId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EmployeeId INT,
  LeaveTypeId INT,
  LeaveYear INT,
  AllowedLeaves double
);

CREATE TABLE OutDuties (
  Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EmployeeId INT,
  Date date,
  Duration varchar(50),
  Remarks varchar(500),
  ApprovedById INT,
  ApprovedDate datetime,
  Status varchar(50),
  AppliedDate datetime
);

CREATE TABLE CompOffs (
  Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EmployeeId INT,
  Date date,
  Duration varchar(50),
  Remarks varchar(500),
  ApprovedById INT,
  ApprovedDate datetime,
  Status varchar(50),
  AppliedDate datetime
);

CREATE TABLE AttendanceRegister (
  EmployeeId INT NOT NULL,
  Date date NOT NULL,
  ApprovedDuration varchar(10),
  ApprovedOverTime varchar(10),
  PRIMARY KEY (EmployeeId, Date)
);

-- Loans (the payroll tables themselves come with the upgrade)
CREATE TABLE Loans (
  LoanId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EmployeeId INT
);

CREATE TABLE LoanRepayments (
  LoanRepaymentId INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  LoanId INT,
  RepaymentMonth INT,
  RepaymentYear INT,
  TotalAmount double,
  IsAutoDeduct INT,
  Remarks varchar(500)
);

-- The version this schema stands at; UpgradeSoftwareVersion starts from here.
insert into MasterSettings (Name, Value) values ('Version','eBio 2.0');
