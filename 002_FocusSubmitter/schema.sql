-- Focus Submitter's tables (SQL Server). The SQL Server stand-in loads this file on its first start.
CREATE TABLE company (compID NVARCHAR(19) PRIMARY KEY, CompanyName NVARCHAR(200), IP NVARCHAR(100), Scheme NVARCHAR(20));
CREATE TABLE ADMIN_ACCESSRIGHT (UserID INT, MenuID INT, Branch INT, Modify_Flag INT);
CREATE TABLE Branch_Master (CompanyID NVARCHAR(19), BranchID INT, BranchName NVARCHAR(100));
CREATE TABLE Master_FinancYear (FinID INT PRIMARY KEY, FinancialYear NVARCHAR(9));
CREATE TABLE Config (co_Code NVARCHAR(19), br_Code INT, ConfigName NVARCHAR(100), Config NVARCHAR(200));
CREATE TABLE config_email (co_Code NVARCHAR(19), br_Code INT, SMTPServer NVARCHAR(200), UserName NVARCHAR(200), Password NVARCHAR(200), smtpusessl INT, SendUsing INT);
CREATE TABLE flat_files (ID INT IDENTITY(1,1) PRIMARY KEY, co_Code NVARCHAR(19), br_Code INT, yCode NVARCHAR(9), Module NVARCHAR(50), Job_No INT, FlatFileName NVARCHAR(200), FlatFileText NVARCHAR(MAX), ICEGATEID NVARCHAR(100), POF NVARCHAR(20), isSubmitted NVARCHAR(1) DEFAULT 'N', SubmittedBy INT);
CREATE TABLE i_document_header (Co_Code NVARCHAR(19), Br_Code INT, yCode NVARCHAR(9), EDI_Job_No INT, DocNo NVARCHAR(50), ImpExpCode NVARCHAR(20), BranchNo NVARCHAR(10), CHA_ExpName NVARCHAR(200));
CREATE TABLE b_header (Co_Code NVARCHAR(19), Br_Code INT, yCode NVARCHAR(9), EDI_Job_No INT, BEDocNo NVARCHAR(50), BEIECode NVARCHAR(20), BEBrSrNo NVARCHAR(10), BEImp_Name NVARCHAR(200));
CREATE TABLE Employee_Master (EmployeeID INT PRIMARY KEY, EmployeeName NVARCHAR(200), UserName NVARCHAR(100), Password NVARCHAR(200));
