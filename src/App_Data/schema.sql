-- The application's own tables (PostgreSQL 15, loaded after stubs/tsql-compat.sql).
-- Names are unquoted, so the code's mixed-case names resolve. Text is citext (compared without
-- regard to case), Yes/No flags are smallint (-1, 0 or 1; No by default), GUID keys uuid, dates timestamp(3).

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
    IsSub smallint DEFAULT 0,
    BQUser smallint DEFAULT 0,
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
    EmpReminderOnOff smallint DEFAULT 0,
    EmpReminderMessage citext,
    EmpReminderDate timestamp(3),
    EmpNextImpDate timestamp(3),
    EmpLoadReminder smallint DEFAULT 0,
    StandardHours numeric(19,4),
    StandardDayHours numeric(19,4),
    AutoOTCheck smallint DEFAULT 0,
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
    ProjectIsPhase smallint DEFAULT 0,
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
    UseProjectMemoOnInv smallint DEFAULT 0,
    MessageOnInvoice citext,
    ProjectMIType citext,
    ProjectMIFile citext,
    TermID uuid,
    CurrencyID uuid,
    DueDate timestamp(3),
    FSID citext,
    FSExpID citext,
    BudgetID citext,
    Use_EmpfromBudgetOnly smallint DEFAULT 0,
    Use_ACfromBudgetOnly smallint DEFAULT 0,
    Use_ECfromBudgetOnly smallint DEFAULT 0,
    AutoApproveTE smallint DEFAULT 0,
    AutoApproveEL smallint DEFAULT 0,
    PreventTEEL smallint DEFAULT 0,
    StopatCtrlExp smallint DEFAULT 0,
    StopatLimit smallint DEFAULT 0,
    SkipELEVal smallint DEFAULT 0,
    ExpPartofContract smallint DEFAULT 0,
    NoTax smallint DEFAULT 0,
    MainServiceTax numeric(19,4),
    MainExpenseTax numeric(19,4),
    MSTNoItemTax smallint DEFAULT 0,
    METNoItemTax smallint DEFAULT 0,
    UseCustomInvNum smallint DEFAULT 0,
    InvPrefix citext,
    InvNum citext,
    InvPostFix citext,
    Joint_Invoice smallint DEFAULT 0,
    AlwaysInBR smallint DEFAULT 0,
    SelectionFlag smallint DEFAULT 0,
    PercentComplete numeric(19,4),
    ProjectBillSchedFreq citext,
    ProjectBillSchedRecurrAmt numeric(19,4),
    FixedFee numeric(19,4),
    FixedFeePercentage numeric(19,4),
    RetainagePercent numeric(19,4) DEFAULT 0,
    MaxRetainageAmt numeric(19,4) DEFAULT 0,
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
    TETax1 numeric(19,4) DEFAULT 0,
    TETax2 numeric(19,4) DEFAULT 0,
    TETax3 numeric(19,4) DEFAULT 0,
    TETaxFlag smallint DEFAULT 0,
    TEBill smallint DEFAULT 0,
    TEOT smallint DEFAULT 0,
    TEXtraWork smallint DEFAULT 0,
    TECompTime smallint DEFAULT 0,
    TEPosted smallint DEFAULT 0,
    TEBillStatus citext,
    TEMemo citext,
    TEOther1 citext,
    StartTime timestamp(3),
    StopTime timestamp(3),
    TEMemoExists smallint DEFAULT 0,
    ShowMemoOnInvoice smallint DEFAULT 0,
    ShowMemoOnJournal smallint DEFAULT 0,
    TEFlag1 smallint DEFAULT 0,
    TEFlag2 smallint DEFAULT 0,
    TEFlag3 smallint DEFAULT 0,
    Other1 citext,
    Other2 citext,
    Other3 citext,
    isSub smallint DEFAULT 0,
    ApprovalStatus integer,
    ApprovedBy citext,
    VendorBillID uuid,
    TransactionID uuid,
    LineNumber integer,
    CreatedOn timestamp(3),
    LastUpdated timestamp(3),
    PRIMARY KEY (TEID)
);

-- Column order matters: the expense log reads an entry joined to its project by position.
CREATE TABLE ExpenseLog (
    ELID uuid NOT NULL,
    EmployeeID citext,
    ProjectID citext,
    ExpID citext,
    ELDescription citext,
    ELCost numeric(19,4),
    ELUnits numeric(19,4),
    ELMarkup numeric(19,4),
    ELChgAmt numeric(19,4),
    ELTax1 numeric(19,4) DEFAULT 0,
    ELTax2 numeric(19,4) DEFAULT 0,
    ELDate timestamp(3),
    ExpType integer,
    ELTax3 numeric(19,4) DEFAULT 0,
    ELTaxFlag smallint DEFAULT 0,
    ELBillable smallint DEFAULT 0,
    ELPosted smallint DEFAULT 0,
    ELBilled citext,
    ELPaid smallint DEFAULT 0,
    Reimbursable smallint DEFAULT 0,
    ELXtra smallint DEFAULT 0,
    ELMemo citext,
    ELMemoFlag smallint DEFAULT 0,
    ShowMemoOnInvoice smallint DEFAULT 0,
    ShowMemoOnJournal smallint DEFAULT 0,
    ELFlag1 smallint DEFAULT 0,
    ELFlag2 smallint DEFAULT 0,
    ELFlag3 smallint DEFAULT 0,
    Other1 citext,
    Other2 citext,
    Other3 citext,
    IsProduct smallint DEFAULT 0,
    isSub smallint DEFAULT 0,
    WUD numeric(19,4),
    ApprovalStatus integer,
    ApprovedBy citext,
    DatePaid timestamp(3),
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
    IsSystemReport smallint DEFAULT 0,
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
    ('Bill Review Details', 'Bill Review Details(sql).rpl', -1),
    ('Time and Expense Review', 'Time and Expense Review.rpt', -1),
    ('Vendor List', 'Vendor List.rpt', -1);

-- Mail settings: reports are e-mailed through the SMTP server on this machine that the scripts start.
INSERT INTO BQSTable (ParamName, ParamValue, UserID) VALUES
    ('SMTPOUTGOINGMAILSERVER', 'localhost', ''),
    ('SMTPPORTNO', '2525', ''),
    ('SMTPOUTGOINGEMAILADD', 'websuite@localhost', ''),
    ('SMTPUSESSL', 'False', ''),
    ('CUST_EMAIL_BODY', 'Please find the report attached.', '');

-- Lists, groups, fees, billing, purchasing and the other records the pages read and write.
CREATE TABLE Activity (
    ActivityID citext NOT NULL,
    ActivityDescription citext,
    ActivityBillable smallint DEFAULT 0,
    AC_BillRate numeric(19,4),
    AC_CostRate numeric(19,4),
    AC_MinHours numeric(19,4) DEFAULT 0,
    IsInActive smallint DEFAULT 0,
    Tax1_Rate numeric(19,4) DEFAULT 0,
    Tax2_Rate numeric(19,4) DEFAULT 0,
    Tax3_Rate numeric(19,4) DEFAULT 0,
    Other1 citext,
    Other2 citext,
    Other3 citext,
    PRIMARY KEY (ActivityID)
);

CREATE TABLE ActivityGroup (
    AGID citext NOT NULL,
    AGDesc citext,
    IsInActive smallint DEFAULT 0,
    PRIMARY KEY (AGID)
);

CREATE TABLE ActivityGroupDetail (
    AGID citext NOT NULL,
    ActivityID citext NOT NULL,
    PRIMARY KEY (AGID, ActivityID)
);

CREATE TABLE BillingScheduleDetail (
    BSDCounter uuid NOT NULL,
    ProjectID citext,
    BSDBillNum integer,
    BSDDate timestamp(3),
    BSDAmount numeric(19,4),
    BSDPercent numeric(19,4),
    BSDBillSchedAmtPerc numeric(19,4),
    BSDRetainerAppliedAmt numeric(19,4),
    BSDRetainerAppliedPerc numeric(19,4),
    BSDInclExp smallint DEFAULT 0,
    BSDInclExtra smallint DEFAULT 0,
    BSShowNotesonInv smallint DEFAULT 0,
    BSDNotes citext,
    calc_BSDNetBill numeric(19,4),
    BSDStatus citext,
    TransactionID uuid,
    TransNumOld citext,
    LastUpdated timestamp(3),
    PRIMARY KEY (BSDCounter)
);

CREATE TABLE Budget (
    BudgetID citext NOT NULL,
    BudgetGroupDesc citext,
    BudgetMiscAmt numeric(19,4),
    IsEstimate smallint DEFAULT 0,
    Status citext,
    PRIMARY KEY (BudgetID)
);

CREATE TABLE BudgetActivity (
    BudgetID citext,
    ActivityID citext,
    AGID citext,
    EmployeeID citext,
    EGID citext,
    BADescription citext,
    BAHours numeric(19,4),
    BARate numeric(19,4),
    PercentComplete numeric(19,4)
);

CREATE TABLE BudgetExpense (
    BudgetID citext,
    ExpID citext,
    XGID citext,
    EmployeeID citext,
    EGID citext,
    BEDescription citext,
    BEUnits numeric(19,4),
    BEMarkUp numeric(19,4),
    BEAmt numeric(19,4),
    BETax1_Rate numeric(19,4),
    BETax2_Rate numeric(19,4),
    BETax3_Rate numeric(19,4),
    PercentComplete numeric(19,4)
);

CREATE TABLE Client (
    ClientID citext NOT NULL,
    ClientCompany citext,
    ClientMainSalt citext,
    ClientFName citext,
    ClientMI citext,
    ClientLName citext,
    ClientStreet citext,
    ClientStreet2 citext,
    ClientCity citext,
    ClientState citext,
    ClientZip citext,
    ClientMainPhone citext,
    ClientMainFax citext,
    ClientEmail citext,
    EmployeeID citext,
    Status citext,
    METNoItemTax smallint DEFAULT 0,
    ClientOther1 citext,
    ClientOther2 citext,
    ClientOther3 citext,
    ClientOther4 citext,
    ClientOther5 citext,
    PRIMARY KEY (ClientID)
);

CREATE TABLE ClientContact (
    CliConID citext NOT NULL,
    ClientID citext,
    CliConSalt citext,
    CliConFName citext,
    CliConMI citext,
    CliConLName citext,
    CliConCompany citext,
    CliConStreet citext,
    CliConStreet2 citext,
    CliConCity citext,
    CliConState citext,
    CliConZip citext,
    PRIMARY KEY (CliConID)
);

CREATE TABLE ClientGroup (
    CGID citext NOT NULL,
    CGName citext,
    PRIMARY KEY (CGID)
);

CREATE TABLE ClientGroupDetail (
    CGID citext NOT NULL,
    ClientID citext NOT NULL,
    PRIMARY KEY (CGID, ClientID)
);

CREATE TABLE CurrencyMultiplier (
    CurrencyID uuid NOT NULL,
    CurrentMultiplier numeric(19,6),
    CurrencySymbol citext,
    SeparatorChar citext,
    DecimalChar citext,
    PRIMARY KEY (CurrencyID)
);

CREATE TABLE EmployeeControl (
    EmployeeID citext NOT NULL,
    ControlType integer NOT NULL,
    ControlID citext NOT NULL,
    Billable smallint DEFAULT 0,
    PRIMARY KEY (EmployeeID, ControlType, ControlID)
);

CREATE TABLE EmployeeGroup (
    EGID citext NOT NULL,
    EGName citext,
    IsVendorGroup smallint DEFAULT 0,
    IsInActive smallint DEFAULT 0,
    PRIMARY KEY (EGID)
);

CREATE TABLE EmployeeGroupDetail (
    EGDetailID uuid NOT NULL,
    EGID citext,
    EmployeeID citext,
    PRIMARY KEY (EGDetailID)
);

CREATE TABLE EmpSecurityTemplate (
    ModuleID integer NOT NULL,
    SettingName citext NOT NULL,
    Settings citext,
    PRIMARY KEY (SettingName, ModuleID)
);

CREATE TABLE Expense (
    ExpID citext NOT NULL,
    ExpDescription citext,
    ExpBillable smallint DEFAULT 0,
    ExpCost numeric(19,4) DEFAULT 0,
    ExpMarkup numeric(19,4) DEFAULT 0,
    ExpType integer,
    Exp_Memo citext,
    Reimbursable smallint DEFAULT 0,
    IsInActive smallint DEFAULT 0,
    Tax1_Rate numeric(19,4),
    Tax2_Rate numeric(19,4),
    Tax3_Rate numeric(19,4),
    Other1 citext,
    Other2 citext,
    Other3 citext,
    PRIMARY KEY (ExpID)
);

CREATE TABLE ExpenseGroup (
    XGID citext NOT NULL,
    XGName citext,
    PRIMARY KEY (XGID)
);

CREATE TABLE ExpenseGroupDetail (
    XGID citext NOT NULL,
    ExpID citext NOT NULL,
    PRIMARY KEY (XGID, ExpID)
);

CREATE TABLE FeeSchedule (
    FSID citext NOT NULL,
    FSName citext,
    Status citext,
    PRIMARY KEY (FSID)
);

CREATE TABLE FeeScheduleDetail (
    FSID citext,
    ActivityID citext,
    AGID citext,
    EmployeeID citext,
    EGID citext,
    FSBillRate numeric(19,4),
    FSCostRate numeric(19,4),
    FSOTMulti numeric(19,4),
    FSDirectMulti numeric(19,4),
    FSBRMarkup numeric(19,4),
    FSMinHours numeric(19,4),
    FSMemo citext
);

CREATE TABLE FeeScheduleExp (
    FSExpID citext NOT NULL,
    FSName citext,
    Status citext,
    PRIMARY KEY (FSExpID)
);

CREATE TABLE FeeScheduleDetailExp (
    FSExpID citext,
    ExpID citext,
    XGID citext,
    EmployeeID citext,
    EGID citext,
    ExpCost numeric(19,4),
    Amount numeric(19,4),
    FSExpMarkup numeric(19,4),
    Reimbursable smallint DEFAULT 0,
    Tax1_Rate numeric(19,4),
    Tax2_Rate numeric(19,4),
    Tax3_Rate numeric(19,4)
);

CREATE TABLE LinkedFiles (
    LinkedFileID uuid NOT NULL,
    LinkedRecordID citext,
    EntryType integer,
    FileURL citext,
    Description citext,
    LastUpdated timestamp(3),
    PRIMARY KEY (LinkedFileID)
);

CREATE TABLE ManInvDetail (
    ManInvDetailID uuid NOT NULL,
    TransactionID uuid,
    ManInvLineNum integer,
    ManInvItemID citext,
    ManInvItemType citext,
    ManInvDetailDesc citext,
    ManInvDetailAmt numeric(19,4),
    PercentComplete numeric(19,4),
    ManInvDetailTaxPerc numeric(19,4),
    ManInvDetailTaxAmt numeric(19,4),
    ManInvDetailTot numeric(19,4),
    ExpFlag smallint DEFAULT 0,
    LastUpdated timestamp(3),
    PRIMARY KEY (ManInvDetailID)
);

CREATE TABLE Payment (
    PayID uuid NOT NULL,
    ClientID citext,
    PayDate timestamp(3),
    PayAmt numeric(19,4),
    PayMethod citext,
    PayRetainer smallint DEFAULT 0,
    PayMemo citext,
    PayLastModifiedOn timestamp(3),
    LastUpdated timestamp(3),
    PRIMARY KEY (PayID)
);

CREATE TABLE ProjectControl (
    ProjectID citext NOT NULL,
    ControlType integer NOT NULL,
    ControlID citext NOT NULL,
    Billable smallint DEFAULT 0,
    PRIMARY KEY (ProjectID, ControlType, ControlID)
);

CREATE TABLE ProjectGroup (
    PGID citext NOT NULL,
    PGName citext,
    IsInActive smallint DEFAULT 0,
    PRIMARY KEY (PGID)
);

CREATE TABLE ProjectGroupDetail (
    PGID citext NOT NULL,
    ProjectID citext NOT NULL,
    PRIMARY KEY (PGID, ProjectID)
);

CREATE TABLE ProjectJournal (
    JournalID uuid NOT NULL,
    ProjectID citext,
    JDate timestamp(3),
    EmployeeID citext,
    Notes citext,
    Status smallint DEFAULT 0,
    JType integer,
    LinkID citext,
    LastUpdated timestamp(3),
    PRIMARY KEY (JournalID)
);

CREATE TABLE PurchaseOrder (
    POID uuid NOT NULL,
    PONumber citext,
    PODate timestamp(3),
    VendorID citext,
    ClientID citext,
    CliConID citext,
    ProjectID citext,
    ShipToType integer,
    ShipToAddress citext,
    TermID uuid,
    POMemo citext,
    IsInActive smallint DEFAULT 0,
    LastUpdated timestamp(3),
    PRIMARY KEY (POID),
    UNIQUE (PONumber)
);

-- POClone copies a PO's lines by column position (ItemID at 2 ... Rate at 8): keep this order.
CREATE TABLE PurchaseOrderDetail (
    PODetailID uuid NOT NULL,
    POID uuid,
    ItemID citext,
    ItemType integer,
    Description citext,
    ProjectID citext,
    ClientID citext,
    Units numeric(19,4),
    Rate numeric(19,4),
    PRIMARY KEY (PODetailID)
);

CREATE TABLE PurchaseOrderReceived (
    POReceiveID uuid NOT NULL,
    PODetailID uuid,
    UnitsReceived numeric(19,4),
    DateReceived timestamp(3),
    VendorBillID uuid,
    LastUpdated timestamp(3),
    PRIMARY KEY (POReceiveID)
);

CREATE TABLE TermsTable (
    TermID uuid NOT NULL,
    Name citext,
    GraceDays integer,
    LastUpdated timestamp(3),
    PRIMARY KEY (TermID)
);

CREATE TABLE TransactionTable (
    TransactionID uuid NOT NULL,
    TransactionDate timestamp(3),
    TransactionInvNum citext,
    InvoiceDate timestamp(3),
    ProjectID citext,
    ClientID citext,
    CliConID citext,
    EmployeeID citext,
    PayID uuid,
    TermID uuid,
    TransactionInvBillAmt numeric(19,4),
    TransactionPayAmtApplied numeric(19,4),
    TransactionInvDiscount numeric(19,4),
    TransactionInvSendBillFlag citext,
    InvSendStatementFlag citext,
    IsDraft smallint DEFAULT 0,
    TransactionManInv smallint DEFAULT 0,
    TransactionManInvMiscAmt numeric(19,4),
    TransactionManInvPaidToday numeric(19,4),
    TransactionJointInv smallint DEFAULT 0,
    TransactionPayLateFeeRecd numeric(19,4),
    TransactionInvDateFrom timestamp(3),
    TransactionInvDateTo timestamp(3),
    TransactionInvPPNum integer,
    TransactionMemo citext,
    TransactionMemo2 citext,
    MessageOnInvoice citext,
    ServiceAmt numeric(19,4),
    ServiceTaxAmt numeric(19,4),
    ExpAmt numeric(19,4),
    ExpTaxAmt numeric(19,4),
    MainServiceTaxAmt numeric(19,4),
    MainExpenseTaxAmt numeric(19,4),
    ExtraAmount numeric(19,4),
    ExtraTaxAmount numeric(19,4),
    ExtraExpAmount numeric(19,4),
    ExtraExpTaxAmount numeric(19,4),
    VendorServiceAmt numeric(19,4),
    VendorServiceTaxAmt numeric(19,4),
    VendorExpenseAmt numeric(19,4),
    VendorExpenseTaxAmt numeric(19,4),
    FixedFee numeric(19,4),
    RetainageAmount numeric(19,4),
    RetainagePayAmt numeric(19,4),
    InvRetainerAmtApplied numeric(19,4),
    CRA numeric(19,4),
    PRA numeric(19,4),
    PercentComplete numeric(19,4),
    UsedWUD integer,
    CurrentMultiplier numeric(19,6),
    CurrencyDataFormat citext,
    CalcRetainageAmtToDate numeric(19,4),
    calcHoursWorked numeric(19,4),
    calcAmtBillabletoDate numeric(19,4),
    calcServiceAmtBilledtoDate numeric(19,4),
    calcExpAmtBilledtoDate numeric(19,4),
    calcServiceTaxAmtBilledtoDate numeric(19,4),
    calcMSTBilledtoDate numeric(19,4),
    calcExpTaxAmtBilledToDate numeric(19,4),
    calcMETBilledtoDate numeric(19,4),
    calcExtraAmountBilledtoDate numeric(19,4),
    calcExtraTaxAmtBilledToDate numeric(19,4),
    calcExtraExpAmountBilledToDate numeric(19,4),
    calcExtraExpTaxAmtBilledToDate numeric(19,4),
    calcAmtPaidtoDate numeric(19,4),
    calcAmtBilledtoDate numeric(19,4),
    calcAmtCreditedtoDate numeric(19,4),
    calcAmtWriteOfftoDate numeric(19,4),
    calcAmtOwedtoDate numeric(19,4),
    calcTotRetAmtApplied numeric(19,4),
    calcLastBillAmt numeric(19,4),
    calcLastBillPayAmt numeric(19,4),
    calcLastBillDate timestamp(3),
    calcLastBillInvNum citext,
    LastUpdated timestamp(3),
    PRIMARY KEY (TransactionID)
);

CREATE TABLE VendorBill (
    VendorBillID uuid NOT NULL,
    BillNumber citext,
    BillDate timestamp(3),
    BillDueDate timestamp(3),
    VendorID citext,
    BillMemo citext,
    BillRef citext,
    LastUpdated timestamp(3),
    PRIMARY KEY (VendorBillID),
    UNIQUE (BillNumber)
);

CREATE VIEW TimeExpense AS
  SELECT TEID AS ID, 'T'::varchar AS EntryKind, EmployeeID, ProjectID, ActivityID AS ItemID, TEDate AS EntryDate,
         TEBillRate, TECostRate, TEBill, TEBillStatus, TEPosted, TEOT, TEXtraWork, TEFlag1, TEFlag2, TEFlag3,
         isSub AS IsSub, ApprovalStatus, VendorBillID, TransactionID
    FROM TimeEntry
  UNION ALL
  SELECT ELID, 'E', EmployeeID, ProjectID, ExpID, ELDate,
         ELCost, ELCost, ELBillable, ELBilled, ELPosted, 0::smallint, ELXtra, ELFlag1, ELFlag2, ELFlag3,
         isSub, ApprovalStatus, VendorBillID, TransactionID
    FROM ExpenseLog;
