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
