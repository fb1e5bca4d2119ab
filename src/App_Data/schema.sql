-- The application's own tables (PostgreSQL 15, loaded after stubs/tsql-compat.sql).
-- Names are unquoted, so the code's mixed-case names resolve. Text is citext (compared without
-- regard to case), Yes/No flags are smallint (-1, 0 or 1), GUID keys uuid, dates timestamp(3).

-- The company (a single row).
CREATE TABLE Company (
    CoName citext,
    CoAddress citext,
    CoCity citext,
    CoState citext,
    CoZip citext,
    CoPhone citext,
    CoFax citext,
    LastUpdated timestamp(3)
);

-- The stored licence key of each product.
CREATE TABLE BQLicense (
    ProductCode citext NOT NULL,
    LicKey citext,
    NumofUsers integer,
    LastUpdated timestamp(3),
    PRIMARY KEY (ProductCode)
);

-- Settings: firm-wide (UserID '') or per user.
CREATE TABLE BQSTable (
    ParamName citext NOT NULL,
    ParamValue citext,
    UserID citext NOT NULL DEFAULT '',
    PRIMARY KEY (ParamName, UserID)
);

-- Employees and vendors (IsSub = -1 or 1 for a vendor); EmpPassword is the web login's password.
CREATE TABLE Employee (
    EmployeeID citext NOT NULL,
    EmpSalt citext,
    EmpFName citext,
    EmpMI citext,
    EmpLName citext,
    EmpCompany citext,
    EmpTitle citext,
    EmpDepartment citext,
    EmpStreet citext,
    EmpStreet2 citext,
    EmpCity citext,
    EmpState citext,
    EmpZip citext,
    EmpCountry citext,
    EmpHPhone citext,
    MobileNumber citext,
    EmpExtension citext,
    EmpHFax citext,
    EmpEmail citext,
    EmpSSN citext,
    EmpContact citext,
    EmpContactRelation citext,
    EmpContactPhone citext,
    EmpOther1 citext,
    EmpOther2 citext,
    EmpOther3 citext,
    EmpOther4 citext,
    EmpOther5 citext,
    Status citext,
    IsSub smallint,
    BQUser smallint,
    EmpManager citext,
    SubmitTo integer,
    EmpNSS citext,
    EmpRole integer,
    EmpBillRate numeric(19,4),
    EmpCostRate numeric(19,4),
    EmpOTBillRate numeric(19,4),
    EmpOTCostRate numeric(19,4),
    OverheadFactor numeric(19,4),
    EmpDateHired timestamp(3),
    EmpDateReleased timestamp(3),
    EmpReminderOnOff smallint,
    EmpReminderMessage citext,
    EmpReminderDate timestamp(3),
    EmpNextImpDate timestamp(3),
    EmpLoadReminder smallint,
    StandardHours numeric(19,4),
    StandardDayHours numeric(19,4),
    AutoOTCheck smallint,
    EmpPassword citext,
    LastUpdated timestamp(3),
    PRIMARY KEY (EmployeeID)
);

-- The employees who may log in to the web suite.
CREATE TABLE WebUsers (
    EmployeeID citext NOT NULL,
    Misc1 citext NOT NULL,
    PRIMARY KEY (EmployeeID, Misc1)
);

-- Security rows: Settings holds "|"-separated flags, after the encoded user ID for ModuleID 0.
CREATE TABLE SecurityTable (
    ModuleID integer NOT NULL,
    EmployeeID citext NOT NULL,
    Settings citext,
    PRIMARY KEY (EmployeeID, ModuleID)
);

-- The firm's names for records and custom fields.
CREATE TABLE CustomLabel (
    cTableName citext NOT NULL,
    cFieldName citext NOT NULL,
    cFieldCaption citext,
    cFieldMask citext,
    cFieldType citext,
    PRIMARY KEY (cTableName, cFieldName)
);

-- Projects, with their contract and entry rules.
CREATE TABLE Project (
    ProjectID citext NOT NULL,
    ProjectCode citext,
    ProjectPhase citext,
    ProjectName citext,
    ParentProjectID citext,
    ProjectIsPhase smallint,
    ClientID citext,
    CliConID citext,
    EmployeeID citext,
    ProjectStatus citext,
    ProjectConType citext,
    ProjectConAmt numeric(19,4),
    ProjectConRetainer numeric(19,4),
    ProjectStreet citext,
    ProjectStreet2 citext,
    ProjectCity citext,
    ProjectState citext,
    ProjectZip citext,
    ProjectPONum citext,
    ProjectMemo citext,
    UseProjectMemoOnInv smallint,
    MessageOnInvoice citext,
    ProjectMIType citext,
    ProjectMIFile citext,
    TermID uuid,
    CurrencyID uuid,
    DueDate timestamp(3),
    FSID citext,
    FSExpID citext,
    BudgetID citext,
    Use_EmpfromBudgetOnly smallint,
    Use_ACfromBudgetOnly smallint,
    Use_ECfromBudgetOnly smallint,
    AutoApproveTE smallint,
    AutoApproveEL smallint,
    PreventTEEL smallint,
    StopatCtrlExp smallint,
    StopatLimit smallint,
    SkipELEVal smallint,
    ExpPartofContract smallint,
    NoTax smallint,
    MainServiceTax numeric(19,4),
    MainExpenseTax numeric(19,4),
    MSTNoItemTax smallint,
    METNoItemTax smallint,
    UseCustomInvNum smallint,
    InvPrefix citext,
    InvNum citext,
    InvPostFix citext,
    Joint_Invoice smallint,
    AlwaysInBR smallint,
    SelectionFlag smallint,
    PercentComplete numeric(19,4),
    ProjectBillSchedFreq citext,
    ProjectBillSchedRecurrAmt numeric(19,4),
    FixedFee numeric(19,4),
    FixedFeePercentage numeric(19,4),
    RetainagePercent numeric(19,4),
    MaxRetainageAmt numeric(19,4),
    ProjectCost numeric(19,4),
    calc_TotNonReimbExpCost numeric(19,4),
    calc_TotReimbExpCost numeric(19,4),
    calc_TotalExpCostAmt numeric(19,4),
    calc_TotalExpBillAmt numeric(19,4),
    calc_TotalAmtBillable numeric(19,4),
    calc_TotalLaborBillAmtWOExtra numeric(19,4),
    ProjectOther1 citext,
    ProjectOther2 citext,
    ProjectOther3 citext,
    ProjectOther4 citext,
    ProjectOther5 citext,
    ProjectOther6 citext,
    ProjectOther7 citext,
    LastUpdated timestamp(3),
    PRIMARY KEY (ProjectID)
);

-- Time entries and expense entries.
CREATE TABLE TimeEntry (
    TEID uuid NOT NULL,
    TEDate timestamp(3),
    EmployeeID citext,
    ProjectID citext,
    ProjectName citext,
    ActivityID citext,
    TEDescription citext,
    TEHours numeric(19,4),
    aHours numeric(19,4),
    TEBillRate numeric(19,4),
    TECostRate numeric(19,4),
    WUD numeric(19,4),
    TETax1 numeric(19,4),
    TETax2 numeric(19,4),
    TETax3 numeric(19,4),
    TETaxFlag smallint,
    TEBill smallint,
    TEOT smallint,
    TEXtraWork smallint,
    TECompTime smallint,
    TEPosted smallint,
    TEBillStatus citext,
    TEMemo citext,
    TEMemoExists smallint,
    ShowMemoOnInvoice smallint,
    ShowMemoOnJournal smallint,
    TEFlag1 smallint,
    TEFlag2 smallint,
    TEFlag3 smallint,
    Other1 citext,
    Other2 citext,
    Other3 citext,
    isSub smallint,
    ApprovalStatus integer,
    ApprovedBy citext,
    VendorBillID uuid,
    TransactionID uuid,
    LineNumber integer,
    CreatedOn timestamp(3),
    LastUpdated timestamp(3),
    PRIMARY KEY (TEID)
);

CREATE TABLE ExpenseLog (
    ELID uuid NOT NULL,
    ELDate timestamp(3),
    EmployeeID citext,
    ProjectID citext,
    ExpID citext,
    ExpType integer,
    ELDescription citext,
    ELUnits numeric(19,4),
    ELCost numeric(19,4),
    ELMarkup numeric(19,4),
    ELChgAmt numeric(19,4),
    ELTax1 numeric(19,4),
    ELTax2 numeric(19,4),
    ELTax3 numeric(19,4),
    ELTaxFlag smallint,
    ELBillable smallint,
    ELPosted smallint,
    ELBilled citext,
    ELPaid smallint,
    DatePaid timestamp(3),
    Reimbursable smallint,
    ELXtra smallint,
    ELMemo citext,
    ELMemoFlag smallint,
    ShowMemoOnInvoice smallint,
    ShowMemoOnJournal smallint,
    ELFlag1 smallint,
    ELFlag2 smallint,
    ELFlag3 smallint,
    Other1 citext,
    Other2 citext,
    Other3 citext,
    IsProduct smallint,
    isSub smallint,
    WUD numeric(19,4),
    ApprovalStatus integer,
    ApprovedBy citext,
    VendorBillID uuid,
    TransactionID uuid,
    TransNumOld citext,
    LineNumber integer,
    CreatedOn timestamp(3),
    LastUpdated timestamp(3),
    PRIMARY KEY (ELID)
);

-- The hours (activities) and units (expenses) an employee may record on a project.
CREATE TABLE EmployeeProjectControl (
    LineID uuid NOT NULL,
    EmployeeID citext NOT NULL,
    ProjectID citext NOT NULL,
    ActivityID citext,
    ExpID citext,
    ControlHours numeric(19,4),
    ControlUnits numeric(19,4),
    PRIMARY KEY (LineID)
);

-- The reports: their names and template files (under Reports); system reports are the standard ones.
CREATE TABLE ReportList (
    ReportName citext NOT NULL,
    ReportFileName citext NOT NULL,
    IsSystemReport smallint,
    PRIMARY KEY (ReportFileName, ReportName)
);
INSERT INTO ReportList (ReportName, ReportFileName, IsSystemReport) VALUES
    ('Terms', 'Terms.rpt', -1),
    ('Project Master File (List)', 'Project Master File (List).rpt', -1),
    ('Service Fee Schedule Report', 'Service Fee Schedule.rpt', -1),
    ('Expense Fee Schedule Report', 'Expense Fee Schedule.rpt', -1),
    ('Staff Performance by Project', 'Staff Performance by Project.rpt', -1),
    ('Billing Schedule', 'Billing Schedule.rpt', -1),
    ('Manual Invoice', 'Manual Invoice.rpt', -1),
    ('VendorBills', 'Vendor Bills.rpt', -1),
    ('Purchase Order List', 'Purchase Order List.rpt', -1),
    ('Open Purchase Orders', 'Open Purchase Orders.rpt', -1),
    ('Purchase Orders Received Details', 'Purchase Orders Received Details.rpt', -1),
    ('Bill Review Details', 'Bill Review Details(sql).rpl', -1);

-- Mail settings: reports are e-mailed through the SMTP server on this machine that the scripts start.
INSERT INTO BQSTable (ParamName, ParamValue, UserID) VALUES
    ('SMTPOUTGOINGMAILSERVER', 'localhost', ''),
    ('SMTPPORTNO', '2525', ''),
    ('SMTPOUTGOINGEMAILADD', 'websuite@localhost', ''),
    ('SMTPUSESSL', 'False', ''),
    ('CUST_EMAIL_BODY', 'Please find the report attached.', '');
