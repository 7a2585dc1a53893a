-- NewDataFile.sql: T-SQL that creates a new data file's tables, views and first rows (run by gf_CreateSQLDatabase; batches end with GO).

CREATE TABLE AccountList (
    AccountID nvarchar(50) NOT NULL,
    AccountTypeID int,
    AccountName nvarchar(255),
    ParentAccountID nvarchar(50),
    AccountDesc nvarchar(255),
    OpenBalance decimal(18,4),
    OpenBalanceDate datetime,
    AccountLevel int,
    ExcludeFromBalanceSheet smallint,
    IsInActive smallint,
    IsSystemType smallint,
    LastUpdated datetime,
    PRIMARY KEY (AccountID)
)
GO

CREATE TABLE AccountTypeList (
    AccountTypeID int NOT NULL,
    AccountTypeName nvarchar(255),
    ExcludeFromBalanceSheet smallint,
    LastUpdated datetime,
    PRIMARY KEY (AccountTypeID)
)
GO

CREATE TABLE Activity (
    ActivityID nvarchar(50) NOT NULL,
    AC_BillRate decimal(18,4),
    AC_CostRate decimal(18,4),
    AC_Memo ntext,
    AC_MinHours decimal(18,4),
    ActivityBillable smallint,
    ActivityCode nvarchar(255),
    ActivityDescription nvarchar(255),
    ActivitySub nvarchar(255),
    DefaultGroupID nvarchar(50),
    ExpenseAccountID nvarchar(50),
    HasLinkedFiles smallint,
    IncomeAccountID nvarchar(50),
    IsInActive smallint,
    LastUpdated datetime,
    MYOBLinkID nvarchar(50),
    OTBR decimal(18,4),
    Other1 nvarchar(255),
    Other2 nvarchar(255),
    Other3 nvarchar(255),
    ptlinkid nvarchar(50),
    QBLinkID nvarchar(50),
    SBAlinkID nvarchar(50),
    Tax1_Rate decimal(18,4),
    Tax2_Rate decimal(18,4),
    Tax3_Rate decimal(18,4),
    PRIMARY KEY (ActivityID)
)
GO

CREATE TABLE ActivityGroup (
    AGID nvarchar(50) NOT NULL,
    AGDesc nvarchar(255),
    IncludesAll smallint,
    IsInActive smallint,
    LastUpdated datetime,
    PRIMARY KEY (AGID)
)
GO

CREATE TABLE ActivityGroupDetail (
    AGDetailID uniqueidentifier NOT NULL,
    ActivityID nvarchar(50),
    AGID nvarchar(50),
    LastUpdated datetime,
    PRIMARY KEY (AGDetailID)
)
GO

CREATE TABLE APTransactionTable (
    PayeeID nvarchar(50),
    PayeeType int,
    TransactionType int
)
GO

CREATE TABLE AutoComplete (
    EmployeeID nvarchar(50) NOT NULL,
    ACompID nvarchar(50) NOT NULL,
    ACompText ntext,
    isShared smallint,
    LastUpdated datetime,
    PRIMARY KEY (EmployeeID, ACompID)
)
GO

CREATE TABLE BillingScheduleDetail (
    BSDCounter uniqueidentifier NOT NULL,
    BSDAmount decimal(18,4),
    BSDBillNum nvarchar(255),
    BSDBillSchedAmtPerc decimal(18,4),
    BSDDate datetime,
    BSDInclExp smallint,
    BSDInclExtra smallint,
    BSDNotes ntext,
    BSDPercent decimal(18,4),
    BSDRetainerAppliedAmt decimal(18,4),
    BSDRetainerAppliedPerc decimal(18,4),
    BSDStatus nvarchar(50),
    BSShowNotesonInv smallint,
    calc_BSDNetBill decimal(18,4),
    LastUpdated datetime,
    ProjectID nvarchar(50),
    TransactionID uniqueidentifier,
    TransNumOld nvarchar(255),
    PRIMARY KEY (BSDCounter)
)
GO

CREATE TABLE BQLicense (
    ProductCode nvarchar(255) NOT NULL,
    LastUpdated datetime,
    LicKey nvarchar(255),
    NumofUsers int,
    PRIMARY KEY (ProductCode)
)
GO

CREATE TABLE BQSTable (
    ParamName nvarchar(255) NOT NULL,
    ParamValue ntext,
    PRIMARY KEY (ParamName)
)
GO

CREATE TABLE BQUsers (
    UserID uniqueidentifier NOT NULL,
    EmployeeID nvarchar(50),
    LoginTime datetime,
    Misc1 nvarchar(50),
    Misc2 nvarchar(255),
    PRIMARY KEY (UserID)
)
GO

CREATE TABLE Budget (
    BudgetID nvarchar(50) NOT NULL,
    BudgetGroupDesc nvarchar(255),
    BudgetMiscAmt decimal(18,4),
    EmployeeID nvarchar(50),
    FSExpID nvarchar(50),
    FSID nvarchar(50),
    HasLinkedFiles smallint,
    IsEstimate smallint DEFAULT 0,
    IsLocked smallint DEFAULT 0,
    LastUpdated datetime,
    Status nvarchar(50),
    PRIMARY KEY (BudgetID)
)
GO

CREATE TABLE BudgetActivity (
    BAID uniqueidentifier NOT NULL,
    ActivityID nvarchar(50),
    AGID nvarchar(50),
    BACostRate decimal(18,4),
    BADescription nvarchar(255),
    BAHours decimal(18,4),
    BAMemo ntext,
    BARate decimal(18,4),
    BATax1_Rate decimal(18,4),
    BATax2_Rate decimal(18,4),
    BATax3_Rate decimal(18,4),
    BudgetID nvarchar(50),
    EGID nvarchar(50),
    EmployeeID nvarchar(50),
    LastUpdated datetime,
    Other1 nvarchar(255),
    Other2 nvarchar(255),
    Other3 nvarchar(255),
    PercentComplete decimal(18,4),
    PRIMARY KEY (BAID)
)
GO

CREATE TABLE BudgetExpense (
    BEID uniqueidentifier NOT NULL,
    BEAmt decimal(18,4),
    BEDescription nvarchar(255),
    BEMarkup decimal(18,4),
    BEMemo ntext,
    BETax1_Rate decimal(18,4),
    BETax2_Rate decimal(18,4),
    BETax3_Rate decimal(18,4),
    BEUnits decimal(18,4),
    BudgetID nvarchar(50),
    EGID nvarchar(50),
    EmployeeID nvarchar(50),
    ExpID nvarchar(50),
    LastUpdated datetime,
    Other1 nvarchar(255),
    Other2 nvarchar(255),
    Other3 nvarchar(255),
    PercentComplete decimal(18,4),
    XGID nvarchar(50),
    PRIMARY KEY (BEID)
)
GO

CREATE TABLE ChangeIDHistory (
    BQTableName nvarchar(255),
    LastUpdated datetime,
    LastUpdatedBy nvarchar(50),
    NewID nvarchar(50),
    OperationID nvarchar(50),
    OriginalID nvarchar(50)
)
GO

CREATE TABLE CheckDetails (
    CheckNumber nvarchar(255),
    PrintStatus smallint
)
GO

CREATE TABLE Client (
    ClientID nvarchar(50) NOT NULL,
    ClientCity nvarchar(255),
    ClientCompany nvarchar(255),
    ClientCountry nvarchar(255),
    ClientEmail nvarchar(255),
    ClientFax nvarchar(255),
    ClientFedID nvarchar(50),
    ClientFName nvarchar(255),
    ClientLName nvarchar(255),
    ClientMainExt nvarchar(255),
    ClientMainFax nvarchar(255),
    ClientMainPhone nvarchar(255),
    ClientMainSalt nvarchar(255),
    ClientMemo ntext,
    ClientMI nvarchar(255),
    ClientOther1 nvarchar(255),
    ClientOther2 nvarchar(255),
    ClientOther3 nvarchar(255),
    ClientOther4 nvarchar(255),
    ClientOther5 nvarchar(255),
    ClientPhone nvarchar(255),
    ClientSince datetime,
    ClientState nvarchar(255),
    ClientStreet nvarchar(255),
    ClientStreet2 nvarchar(255),
    ClientURL nvarchar(255),
    ClientZip nvarchar(255),
    ClieSortField nvarchar(255),
    CurrencyID uniqueidentifier,
    DefaultGroupID nvarchar(50),
    Email_Invoice smallint,
    EmployeeID nvarchar(50),
    FSExpID nvarchar(50),
    FSID nvarchar(50),
    HasLinkedFiles smallint,
    Joint_Invoice smallint,
    LastUpdated datetime,
    MainExpenseTax decimal(18,4),
    MainServiceTax decimal(18,4),
    MessageOnInvoice nvarchar(4000),
    METNoItemTax decimal(18,4),
    MobileNumber nvarchar(255),
    MSTNoItemTax decimal(18,4),
    MYOBLinkID nvarchar(50),
    NoTax smallint DEFAULT 0,
    ptlinkid nvarchar(50),
    QBLinkID nvarchar(50),
    SBAlinkID nvarchar(50),
    Status nvarchar(50),
    TermID uniqueidentifier,
    PRIMARY KEY (ClientID)
)
GO

CREATE TABLE ClientContact (
    CliConID nvarchar(50) NOT NULL,
    CliConCity nvarchar(255),
    CliConCompany nvarchar(255),
    CliConCountry nvarchar(255),
    CliConDept nvarchar(255),
    CliConEmail nvarchar(255),
    CliConExt nvarchar(255),
    CliConFName nvarchar(255),
    CliConHFax nvarchar(255),
    CliConHPhone nvarchar(255),
    CliConLName nvarchar(255),
    CliConMain smallint,
    CliConMemo ntext,
    CliConMI nvarchar(255),
    CliConMobile nvarchar(255),
    CliConPager nvarchar(255),
    CliConSalt nvarchar(255),
    CliConState nvarchar(255),
    CliConStreet nvarchar(255),
    CliConStreet2 nvarchar(255),
    CliConTitle nvarchar(255),
    CliConWFax nvarchar(255),
    CliConWPhone nvarchar(255),
    CliConZip nvarchar(255),
    ClientID nvarchar(50),
    HasLinkedFiles smallint,
    LastUpdated datetime,
    Other1 nvarchar(255),
    Other2 nvarchar(255),
    Other3 nvarchar(255),
    PRIMARY KEY (CliConID)
)
GO

CREATE TABLE ClientGroup (
    CGID nvarchar(50) NOT NULL,
    CGName nvarchar(255),
    IncludesAll smallint,
    IsInActive smallint,
    LastUpdated datetime,
    PRIMARY KEY (CGID)
)
GO

CREATE TABLE ClientGroupDetail (
    CGDetailID uniqueidentifier NOT NULL,
    CGID nvarchar(50),
    ClientID nvarchar(50),
    LastUpdated datetime,
    PRIMARY KEY (CGDetailID)
)
GO

CREATE TABLE Company (
    CoName nvarchar(255) NOT NULL,
    ClosingDate datetime,
    CoAddress nvarchar(255),
    CoAddress2 nvarchar(255),
    CoCity nvarchar(255),
    CoCountry nvarchar(255),
    CoEmail nvarchar(255),
    CoEmployerID nvarchar(50),
    CoFax nvarchar(255),
    CoFYBeginDate datetime,
    CoFYEndDate datetime,
    CompanyLogo image,
    CoPhone nvarchar(255),
    CoState nvarchar(255),
    CoTaxID nvarchar(50),
    CoURL nvarchar(255),
    CoZip nvarchar(255),
    CurrencyID uniqueidentifier DEFAULT '{E42D0267-01F1-472B-9945-B24B9E20C437}',
    LastUpdated datetime,
    MainExpenseTax decimal(18,4),
    MainServiceTax decimal(18,4),
    MessageOnInvoice nvarchar(4000),
    Other1 nvarchar(255),
    Other2 nvarchar(255),
    Other3 nvarchar(255),
    Other4 nvarchar(255),
    Other5 nvarchar(255),
    PRIMARY KEY (CoName)
)
GO

CREATE TABLE CurrencyMultiplier (
    CurrencyID uniqueidentifier NOT NULL,
    Country nvarchar(255),
    CountryCode nvarchar(255),
    CurrencySymbol nvarchar(255),
    CurrentMultiplier float,
    DecimalChar nvarchar(255),
    LastUpdated datetime,
    SeparatorChar nvarchar(255),
    PRIMARY KEY (CurrencyID)
)
GO

CREATE TABLE CustomddList (
    ListID uniqueidentifier NOT NULL,
    LastUpdated datetime,
    ListName nvarchar(255),
    PRIMARY KEY (ListID)
)
GO

CREATE TABLE CustomddListDetail (
    ListDetailID uniqueidentifier NOT NULL,
    Description nvarchar(255),
    LastUpdated datetime,
    ListID uniqueidentifier,
    PRIMARY KEY (ListDetailID)
)
GO

CREATE TABLE CustomLabel (
    CustomLabelID uniqueidentifier NOT NULL,
    cFieldCaption nvarchar(255),
    cFieldMask nvarchar(255),
    cFieldName nvarchar(255),
    cFieldType nvarchar(255),
    cTableName nvarchar(255),
    FieldSize int,
    ListID uniqueidentifier,
    Other1 nvarchar(255),
    Other2 nvarchar(255),
    LastUpdated datetime,
    Other3 nvarchar(255),
    UIType nvarchar(255),
    PRIMARY KEY (CustomLabelID)
)
GO

CREATE TABLE DepositDetails (
    DepositorID nvarchar(50),
    DepositorType int
)
GO

CREATE TABLE Employee (
    EmployeeID nvarchar(50) NOT NULL,
    AutoApproveExpense smallint,
    AutoApproveTime smallint,
    AutoOTCheck smallint,
    BQUser smallint,
    CompTimeFreq int,
    CompTimeHours decimal(18,4),
    CostRatewithOHF decimal(18,4),
    CurrencyID uniqueidentifier,
    DefaultGroupID nvarchar(50),
    EmpAutoDeposit smallint,
    EmpBankAcct nvarchar(255),
    EmpBankRtng nvarchar(255),
    EmpBillRate decimal(18,4),
    EmpCafeteriaAmt decimal(18,4),
    EmpCafeteriaPerc decimal(18,4),
    EmpCity nvarchar(255),
    EmpCompany nvarchar(255),
    EmpContact nvarchar(255),
    EmpContactPhone nvarchar(255),
    EmpContactRelation nvarchar(255),
    EmpCostRate decimal(18,4),
    EmpCountry nvarchar(255),
    EmpDateHired datetime,
    EmpDateReleased datetime,
    EmpDefPymt decimal(18,4),
    EmpDefPymtPerc decimal(18,4),
    EmpDentAmt decimal(18,4),
    EmpDentPerc decimal(18,4),
    EmpDepartment nvarchar(255),
    EmpEmail nvarchar(255),
    EmpExtension nvarchar(255),
    EmpFName nvarchar(255),
    EmpHFax nvarchar(255),
    EmpHol decimal(18,4),
    EmpHPhone nvarchar(255),
    EmpLName nvarchar(255),
    EmpLoadReminder smallint,
    EmpManager nvarchar(50),
    EmpMedAmt decimal(18,4),
    EmpMedPerc decimal(18,4),
    EmpMemo ntext,
    EmpMI nvarchar(255),
    EmpNextImpDate datetime,
    EmpNSS nvarchar(255),
    EmpOTBillRate decimal(18,4),
    EmpOTCostRate decimal(18,4),
    EmpOther1 nvarchar(255),
    EmpOther2 nvarchar(255),
    EmpOther3 nvarchar(255),
    EmpOther4 nvarchar(255),
    EmpOther5 nvarchar(255),
    EmpOtherDeduct1Amt decimal(18,4),
    EmpOtherDeduct1Perc decimal(18,4),
    EmpOtherDeduct2Amt decimal(18,4),
    EmpOtherDeduct2Perc decimal(18,4),
    EmpOtherHrs1 decimal(18,4),
    EmpOtherHrs2 decimal(18,4),
    EmpPensionAmt decimal(18,4),
    EmpPensionPerc decimal(18,4),
    EmpReminderDate datetime,
    EmpReminderMessage ntext,
    EmpReminderOnOff smallint,
    EmpRole nvarchar(255),
    EmpSalt nvarchar(255),
    EmpSick decimal(18,4),
    EmpSSN nvarchar(255),
    EmpState nvarchar(255),
    EmpStreet nvarchar(255),
    EmpStreet2 nvarchar(255),
    EmpTitle nvarchar(255),
    EmpVac decimal(18,4),
    EmpVisAmt decimal(18,4),
    EmpVisPerc decimal(18,4),
    EmpZip nvarchar(255),
    EPDateLastRaise datetime,
    EPDeferred decimal(18,4),
    EPFedAllow nvarchar(255),
    EPFedExtra decimal(18,4),
    EPFedStatus nvarchar(255),
    EPFedTax decimal(18,4),
    EPFuta decimal(18,4),
    EPLocalAllow nvarchar(255),
    EPLocalStatus nvarchar(255),
    EPLocalW2ID nvarchar(50),
    EPMCare decimal(18,4),
    EPPayItemsStateDI nvarchar(255),
    EPPayItemsSUI nvarchar(255),
    EPPayItemsWH nvarchar(255),
    EPPayPeriod nvarchar(255),
    EPPension decimal(18,4),
    EPSalary decimal(18,4),
    EPSSec decimal(18,4),
    EPStateAllow nvarchar(255),
    EPStateDI nvarchar(255),
    EPStateExtra decimal(18,4),
    EPStateMisc nvarchar(255),
    EPStateStatus nvarchar(255),
    EPStatesUI nvarchar(255),
    EPStatesWH nvarchar(255),
    EPStateW2ID nvarchar(50),
    HasLinkedFiles smallint,
    IsSub smallint,
    LastUpdated datetime,
    LoginID nvarchar(50),
    MobileNumber nvarchar(255),
    MYOBLinkID nvarchar(50),
    OverheadFactor decimal(18,4),
    ptlinkid nvarchar(50),
    QBLinkID nvarchar(50),
    ReminderFor nvarchar(255),
    SBAlinkID nvarchar(50),
    StandardDayHours decimal(18,4),
    StandardHours decimal(18,4),
    Status nvarchar(50),
    SubmitTo nvarchar(50),
    SubmitTowhome nvarchar(255),
    PRIMARY KEY (EmployeeID)
)
GO

CREATE TABLE EmployeeControl (
    EmployeeControlID uniqueidentifier NOT NULL,
    Billable smallint,
    ControlID nvarchar(50),
    ControlType int,
    EmployeeID nvarchar(50),
    LastUpdated datetime,
    PRIMARY KEY (EmployeeControlID)
)
GO

CREATE TABLE EmployeeGroup (
    EGID nvarchar(50) NOT NULL,
    EGName nvarchar(255),
    IncludesAll smallint,
    IsInActive smallint,
    LastUpdated datetime,
    IsVendorGroup smallint,
    PRIMARY KEY (EGID)
)
GO

CREATE TABLE EmployeeGroupDetail (
    EGDetailID uniqueidentifier NOT NULL,
    EGID nvarchar(50),
    EmployeeID nvarchar(50),
    LastUpdated datetime,
    PRIMARY KEY (EGDetailID)
)
GO

CREATE TABLE EmployeeProjectData (
    LineID uniqueidentifier NOT NULL,
    EmployeeID nvarchar(50),
    EndDate datetime,
    ID nvarchar(50),
    IsEmployeeGroup smallint,
    IsExpense smallint,
    IsItemGroup smallint,
    LastUpdated datetime,
    ProjectID nvarchar(50),
    StartDate datetime,
    Units decimal(18,4),
    PRIMARY KEY (LineID)
)
GO

CREATE TABLE EmpSecurityTemplate (
    ModuleID int NOT NULL,
    SettingName nvarchar(255) NOT NULL,
    Settings ntext,
    LastUpdated datetime,
    PRIMARY KEY (SettingName, ModuleID)
)
GO

CREATE TABLE Expense (
    ExpID nvarchar(50) NOT NULL,
    DefaultGroupID nvarchar(50),
    Exp_Memo ntext,
    ExpBillable smallint,
    ExpCode nvarchar(255),
    ExpCost decimal(18,4),
    ExpDescription nvarchar(255),
    ExpenseAccountID nvarchar(50),
    ExpMarkup decimal(18,4),
    ExpSub nvarchar(255),
    ExpType nvarchar(50),
    HasLinkedFiles smallint,
    IncomeAccountID nvarchar(50),
    IsInActive smallint,
    IsProduct smallint,
    LastUpdated datetime,
    MYOBLinkID nvarchar(50),
    Other1 nvarchar(255),
    Other2 nvarchar(255),
    Other3 nvarchar(255),
    ptlinkid nvarchar(50),
    PurchaseTaxRate decimal(18,4),
    QBLinkID nvarchar(50),
    Reimbursable smallint,
    SBAlinkID nvarchar(50),
    Tax1_Rate decimal(18,4),
    Tax2_Rate decimal(18,4),
    Tax3_Rate decimal(18,4),
    PRIMARY KEY (ExpID)
)
GO

CREATE TABLE ExpenseGroup (
    XGID nvarchar(50) NOT NULL,
    XGName nvarchar(255),
    IncludesAll smallint,
    IsInActive smallint,
    LastUpdated datetime,
    PRIMARY KEY (XGID)
)
GO

CREATE TABLE ExpenseGroupDetail (
    XGDetailID uniqueidentifier NOT NULL,
    ExpID nvarchar(50),
    LastUpdated datetime,
    XGID nvarchar(50),
    PRIMARY KEY (XGDetailID)
)
GO

CREATE TABLE ExpenseLog (
    ELID uniqueidentifier NOT NULL,
    EmployeeID nvarchar(50),
    ProjectID nvarchar(50),
    ExpID nvarchar(50),
    ELDescription nvarchar(255),
    ELCost decimal(18,4),
    ELUnits float,
    ELMarkup float,
    ELTax1 decimal(18,4),
    ELTax2 decimal(18,4),
    ELTax3 decimal(18,4),
    ELDate datetime,
    ApprovalStatus int,
    ApprovedBy nvarchar(50),
    BRID uniqueidentifier,
    Classification nvarchar(255),
    CreatedOn datetime,
    CurrencyID uniqueidentifier,
    CurrencyMultiplier float DEFAULT 1,
    ELBillable smallint,
    ELBilled nvarchar(10),
    ELChgAmt decimal(18,4),
    ELCostForeign decimal(18,4),
    ELFlag1 smallint,
    ELFlag2 smallint,
    ELFlag3 smallint,
    ELMemo ntext,
    ELMemoFlag smallint,
    ELPaid smallint,
    ELPosted smallint,
    ELTaxFlag smallint,
    ELXtra smallint,
    ExpenseAccountID nvarchar(50),
    ExpType nvarchar(50),
    HasLinkedFiles smallint,
    IncomeAccountID nvarchar(50),
    DatePaid datetime,
    IsProduct smallint,
    IsSub smallint,
    LastUpdated datetime,
    LineNumber int,
    Other1 nvarchar(255),
    Other2 nvarchar(255),
    Other3 nvarchar(255),
    PurchaseTaxRate float,
    Reimbursable smallint,
    ShowMemoOnInvoice smallint,
    ShowMemoOnJournal smallint,
    TransactionID uniqueidentifier,
    TransNumOld nvarchar(255),
    VendorBillID uniqueidentifier,
    WUD float DEFAULT 1,
    PRIMARY KEY (ELID)
)
GO

CREATE TABLE FeeSchedule (
    FSID nvarchar(50) NOT NULL,
    FSName nvarchar(255),
    HasLinkedFiles smallint,
    LastUpdated datetime,
    Status nvarchar(50),
    PRIMARY KEY (FSID)
)
GO

CREATE TABLE FeeScheduleDetail (
    FSCounter uniqueidentifier NOT NULL,
    ActivityID nvarchar(50),
    AGID nvarchar(50),
    Classification nvarchar(255),
    EGID nvarchar(50),
    EmployeeID nvarchar(50),
    FSBillRate decimal(18,4),
    FSBRMarkup decimal(18,4),
    FSCostRate decimal(18,4),
    FSDirectMulti decimal(18,4),
    FSID nvarchar(50),
    FSMemo ntext,
    FSMinHours decimal(18,4),
    FSOTMulti decimal(18,4),
    LastUpdated datetime,
    PriorityNumber int,
    PRIMARY KEY (FSCounter)
)
GO

CREATE TABLE FeeScheduleDetailExp (
    FSCounter uniqueidentifier NOT NULL,
    Amount decimal(18,4),
    Classification nvarchar(255),
    EGID nvarchar(50),
    EmployeeID nvarchar(50),
    ExpCost decimal(18,4),
    ExpID nvarchar(50),
    FSExpID nvarchar(50),
    FSExpMarkup decimal(18,4),
    LastUpdated datetime,
    PriorityNumber int,
    Reimbursable smallint,
    Tax1_Rate decimal(18,4),
    Tax2_Rate decimal(18,4),
    Tax3_Rate decimal(18,4),
    XGID nvarchar(50),
    PRIMARY KEY (FSCounter)
)
GO

CREATE TABLE FeeScheduleExp (
    FSExpID nvarchar(50) NOT NULL,
    FSName nvarchar(255),
    HasLinkedFiles smallint,
    LastUpdated datetime,
    Status nvarchar(50),
    PRIMARY KEY (FSExpID)
)
GO

CREATE TABLE LinkedFiles (
    LinkedFileID uniqueidentifier NOT NULL,
    Description nvarchar(255),
    EmployeeID nvarchar(50),
    EntryType int,
    FileURL nvarchar(255),
    LastUpdated datetime,
    LinkedRecordID nvarchar(255),
    PRIMARY KEY (LinkedFileID)
)
GO

CREATE TABLE ManInvDetail (
    ManInvDetailID uniqueidentifier NOT NULL,
    ExpenseAccountID nvarchar(50),
    ExpFlag smallint,
    IncomeAccountID nvarchar(50),
    IsVoid smallint,
    ItemRate decimal(18,4),
    ItemUnits decimal(18,4),
    LastUpdated datetime,
    ManInvDetailAmt decimal(18,4),
    ManInvDetailDesc nvarchar(255),
    ManInvDetailTaxAmt decimal(18,4),
    ManInvDetailTaxPerc decimal(18,4),
    ManInvDetailTot decimal(18,4),
    ManInvItemID nvarchar(50),
    ManInvItemType int,
    ManInvLineNum int,
    PercentComplete decimal(18,4),
    TransactionID uniqueidentifier,
    PRIMARY KEY (ManInvDetailID)
)
GO

CREATE TABLE MessageTable (
    MessageID uniqueidentifier NOT NULL,
    DeleteStatus smallint,
    HasLinkedFiles smallint,
    LastUpdated datetime,
    Message ntext,
    MessageAction int,
    MessageDate datetime,
    MessageFrom nvarchar(255),
    MessageReaded smallint,
    MessageTo nvarchar(255),
    PRIMARY KEY (MessageID)
)
GO

CREATE TABLE Miscellaneous (
    LastInvNum nvarchar(50),
    VersionNum nvarchar(10)
)
GO

CREATE TABLE MyReports (
    ReportID uniqueidentifier NOT NULL,
    EmployeeID nvarchar(50) NOT NULL,
    PRIMARY KEY (ReportID, EmployeeID)
)
GO

CREATE TABLE Payment (
    PayID uniqueidentifier NOT NULL,
    ClientID nvarchar(50),
    HasLinkedFiles smallint,
    IsBBF smallint,
    LastUpdated datetime,
    PayAmt decimal(18,4),
    PayDate datetime,
    PayEnteredBy nvarchar(50),
    PayLastModifiedOn datetime,
    PayMemo nvarchar(255),
    PayMethod nvarchar(50),
    PayModifiedBy nvarchar(50),
    PayNotes ntext,
    PayRef nvarchar(255),
    PayRetainer decimal(18,4),
    ProjectID nvarchar(50),
    PRIMARY KEY (PayID)
)
GO

-- PaymentArchive keeps Payment's removed rows, column for column.
SELECT * INTO PaymentArchive FROM Payment WHERE 1 = 0
GO

ALTER TABLE PaymentArchive ADD PRIMARY KEY (PayID)
GO

CREATE TABLE Project (
    ProjectID nvarchar(50) NOT NULL,
    ACRateSwitch smallint,
    AlwaysInBR smallint,
    ApprovedBy nvarchar(50),
    AutoApproveEL smallint,
    AutoApproveTE smallint,
    BillSchedID nvarchar(50),
    BudgetID nvarchar(50),
    calc_RetainerPaid decimal(18,4),
    Calc_Total_AHours decimal(18,4),
    Calc_Total_BHours decimal(18,4),
    calc_TotalAmtBillable decimal(18,4),
    calc_TotalAmtBilled decimal(18,4),
    calc_TotalAmtOwed decimal(18,4),
    calc_TotalAmtPaid decimal(18,4),
    calc_TotalExpBillAmt decimal(18,4),
    calc_TotalExpCostAmt decimal(18,4),
    calc_TotalExtraLaborBillAmt decimal(18,4),
    calc_TotalLaborBillAmt decimal(18,4),
    calc_TotalLaborBillAmtWOExtra decimal(18,4),
    calc_TotalLaborCostAmt decimal(18,4),
    calc_TotLaborCostExtra decimal(18,4),
    calc_TotLaborCostWOExtra decimal(18,4),
    calc_TotNonReimbExpCost decimal(18,4),
    calc_TotReimbExpCost decimal(18,4),
    CliConID nvarchar(50),
    ClientID nvarchar(50),
    ContractExpAmount decimal(18,4),
    ContractLaborAmount decimal(18,4),
    CreatedOn datetime,
    CurrencyID uniqueidentifier,
    DefaultGroupID nvarchar(50),
    DelayFSTriggerType int,
    DelayFSTriggerValue int,
    DueDate datetime,
    ELMemoRequired smallint,
    Email_Invoice smallint,
    EmployeeID nvarchar(50),
    EstimateID nvarchar(50),
    ExpPartofContract smallint,
    FixedFee decimal(18,4),
    FixedFeePercentage decimal(18,4),
    FSExpID nvarchar(50),
    FSID nvarchar(50),
    FSID2 nvarchar(50),
    HasLinkedFiles smallint,
    InvNum nvarchar(255),
    InvPostFix nvarchar(255),
    InvPrefix nvarchar(255),
    IsPeachtreeProject smallint,
    Joint_Invoice smallint,
    LastUpdated datetime,
    MainExpenseTax decimal(18,4),
    MainServiceTax decimal(18,4),
    MaxRetainageAmt decimal(18,4),
    MessageOnInvoice nvarchar(4000),
    METNoItemTax decimal(18,4),
    MinimumRetainer decimal(18,4),
    MSTNoItemTax decimal(18,4),
    MYOBLinkID nvarchar(50),
    NoTax smallint,
    ParentProjectID nvarchar(50),
    PercentComplete decimal(18,4),
    PhaseDescription nvarchar(255),
    PhasePercent decimal(18,4),
    PreventEL smallint,
    PreventTEEL smallint,
    ProfileCode nvarchar(255),
    ProjectBillSchedFreq nvarchar(255),
    ProjectBillSchedRecurrAmt decimal(18,4),
    ProjectCity nvarchar(255),
    ProjectCode nvarchar(255),
    ProjectConAmt decimal(18,4),
    ProjectConRetainer decimal(18,4),
    ProjectConSettlementPercent decimal(18,4),
    ProjectControlOff smallint,
    ProjectConType nvarchar(255),
    ProjectCost decimal(18,4),
    ProjectCountry nvarchar(255),
    ProjectExpAmt decimal(18,4),
    ProjectInvoiceFile nvarchar(255),
    ProjectInvoiceType nvarchar(255),
    ProjectIRate decimal(18,4),
    ProjectIRateDays int,
    ProjectIsPhase smallint,
    ProjectJointInvFile nvarchar(255),
    ProjectJointInvType nvarchar(255),
    ProjectMemo ntext,
    ProjectMIFile nvarchar(255),
    ProjectMIType nvarchar(255),
    ProjectName nvarchar(255),
    ProjectOther1 nvarchar(255),
    ProjectOther2 nvarchar(255),
    ProjectOther3 nvarchar(255),
    ProjectOther4 nvarchar(255),
    ProjectOther5 nvarchar(255),
    ProjectOther6 nvarchar(255),
    ProjectOther7 nvarchar(255),
    ProjectPhase nvarchar(255),
    ProjectPONum nvarchar(255),
    ProjectRecurrExpFlag smallint,
    ProjectRetainApply decimal(18,4),
    ProjectServAmt decimal(18,4),
    ProjectStartDate datetime,
    ProjectState nvarchar(255),
    ProjectStatementFile nvarchar(255),
    ProjectStatementType nvarchar(255),
    ProjectStatus nvarchar(50),
    ProjectStreet nvarchar(255),
    ProjectStreet2 nvarchar(255),
    ProjectZip nvarchar(255),
    ptlinkid nvarchar(50),
    QBLinkID nvarchar(50),
    RetainagePercent decimal(18,4),
    SBAlinkID nvarchar(50),
    SelectionFlag smallint,
    SendInvToContact smallint,
    SeparatePhaseInvoice smallint,
    ShowACTSummary smallint,
    ShowGST smallint,
    SkipELEval smallint,
    skipTEEval smallint,
    StopatCtrlExp smallint,
    StopatCtrlHrs smallint,
    StopatLimit smallint,
    TEMemoRequired smallint,
    TermID uniqueidentifier,
    Use_ACfromBudgetOnly smallint,
    Use_ECfromBudgetOnly smallint,
    Use_EmpfromBudgetOnly smallint,
    UseBudgetComparison smallint,
    UseCustomInvNum smallint,
    UseProjectMemoOnInv smallint,
    PRIMARY KEY (ProjectID)
)
GO

CREATE TABLE ProjectControl (
    ProjectControlID uniqueidentifier NOT NULL,
    Billable smallint,
    Classification nvarchar(255),
    ControlID nvarchar(50),
    ControlType int,
    LastUpdated datetime,
    ProjectID nvarchar(50),
    PRIMARY KEY (ProjectControlID)
)
GO

CREATE TABLE ProjectGroup (
    PGID nvarchar(50) NOT NULL,
    PGName nvarchar(255),
    IncludesAll smallint,
    IsInActive smallint,
    LastUpdated datetime,
    PRIMARY KEY (PGID)
)
GO

CREATE TABLE ProjectGroupDetail (
    PGDetailID uniqueidentifier NOT NULL,
    LastUpdated datetime,
    PGID nvarchar(50),
    ProjectID nvarchar(50),
    PRIMARY KEY (PGDetailID)
)
GO

CREATE TABLE ProjectJournal (
    JournalID uniqueidentifier NOT NULL,
    EmployeeID nvarchar(50),
    HasLinkedFiles smallint,
    JDate datetime,
    JType int,
    LastUpdated datetime,
    LinkID nvarchar(255),
    Notes ntext,
    ProjectID nvarchar(50),
    Status smallint,
    PRIMARY KEY (JournalID)
)
GO

CREATE TABLE ProjectJournaltype (
    JTypeID uniqueidentifier NOT NULL,
    Description nvarchar(255),
    IsInActive smallint,
    IsSystemType smallint,
    JType int,
    LastUpdated datetime,
    PRIMARY KEY (JTypeID)
)
GO

CREATE TABLE PTORequests (
    PTOID uniqueidentifier NOT NULL,
    AdminMemo ntext,
    ApprovalStatus int,
    ApprovedBy nvarchar(50),
    CompTimeHours decimal(18,4),
    DateRequested datetime,
    EmployeeID nvarchar(50),
    EndDate datetime,
    HasLinkedFiles smallint,
    LastUpdated datetime,
    LinkedRecordID nvarchar(255),
    PaidHours decimal(18,4),
    RequestMemo ntext,
    StartDate datetime,
    TotalHours decimal(18,4),
    UnPaidHours decimal(18,4),
    PRIMARY KEY (PTOID)
)
GO

CREATE TABLE PTPayroll (
    EmployeeID nvarchar(50)
)
GO

CREATE TABLE PurchaseOrder (
    POID uniqueidentifier NOT NULL,
    ApprovalStatus int,
    ApprovedBy nvarchar(50),
    CliConID nvarchar(50),
    ClientID nvarchar(50),
    CreatedBy nvarchar(50),
    CreatedOn datetime,
    HasLinkedFiles smallint,
    IsInActive smallint,
    LastUpdated datetime,
    PODate datetime,
    POMemo ntext,
    PONumber nvarchar(255),
    ProjectID nvarchar(50),
    ShipToAddress nvarchar(255),
    ShipToType int,
    SubmittedBy nvarchar(50),
    TermID uniqueidentifier,
    VendorID nvarchar(50),
    PRIMARY KEY (POID)
)
GO

CREATE TABLE PurchaseOrderDetail (
    PODetailID uniqueidentifier NOT NULL,
    ClientID nvarchar(50),
    CreatedOn datetime,
    Description nvarchar(255),
    ItemID nvarchar(50),
    ItemType int,
    LastUpdated datetime,
    PODMemo ntext,
    POID uniqueidentifier,
    ProjectID nvarchar(50),
    Rate decimal(18,4),
    Units decimal(18,4),
    PRIMARY KEY (PODetailID)
)
GO

CREATE TABLE PurchaseOrderReceived (
    POReceiveID uniqueidentifier NOT NULL,
    DateReceived datetime,
    LastUpdated datetime,
    PODetailID uniqueidentifier,
    PORMemo ntext,
    UnitsReceived decimal(18,4),
    VendorBillID uniqueidentifier,
    PRIMARY KEY (POReceiveID)
)
GO

CREATE TABLE QBPayroll (
    EmployeeID nvarchar(50)
)
GO

CREATE TABLE QBProjectAccounts (
    ProjectID nvarchar(50)
)
GO

CREATE TABLE Query (
    QueryID uniqueidentifier NOT NULL,
    CreatedOn datetime,
    EmployeeID nvarchar(50),
    IsLegacy smallint,
    IsSystemFilter smallint,
    LastUpdated datetime,
    MemorizedGroup nvarchar(255),
    Q1And smallint,
    Q1DateRange nvarchar(255),
    Q1Field nvarchar(255),
    Q1From nvarchar(255),
    Q1Not smallint,
    Q1On smallint,
    Q1To nvarchar(255),
    Q2And smallint,
    Q2DateRange nvarchar(255),
    Q2Field nvarchar(255),
    Q2From nvarchar(255),
    Q2Not smallint,
    Q2On smallint,
    Q2To nvarchar(255),
    Q3And smallint,
    Q3Field nvarchar(255),
    Q3From nvarchar(255),
    Q3Not smallint,
    Q3On smallint,
    Q3To nvarchar(255),
    Q4And smallint,
    Q4Field nvarchar(255),
    Q4From nvarchar(255),
    Q4Not smallint,
    Q4On smallint,
    Q4To nvarchar(255),
    Q5And smallint,
    Q5Field nvarchar(255),
    Q5From nvarchar(255),
    Q5Not smallint,
    Q5On smallint,
    Q5To nvarchar(255),
    Q6And smallint,
    Q6Field nvarchar(255),
    Q6From nvarchar(255),
    Q6Not smallint,
    Q6On smallint,
    Q6To nvarchar(255),
    Q7And smallint,
    Q7Field nvarchar(255),
    Q7From nvarchar(255),
    Q7Not smallint,
    Q7On smallint,
    Q7To nvarchar(255),
    Q8And smallint,
    Q8Field nvarchar(255),
    Q8From nvarchar(255),
    Q8Not smallint,
    Q8On smallint,
    Q8To nvarchar(255),
    QSand smallint,
    QSOn smallint,
    QueryAppend ntext,
    QueryName nvarchar(255),
    QueryReport nvarchar(255),
    QueryString ntext,
    ReportID uniqueidentifier,
    PRIMARY KEY (QueryID)
)
GO

CREATE TABLE RecurringSchedules (
    RecurringID uniqueidentifier NOT NULL,
    AlertType int,
    BQTableID int,
    CreatedBy nvarchar(50),
    Description nvarchar(255),
    EmployeeID nvarchar(50),
    Frequency nvarchar(50),
    IsInActive smallint,
    LastUpdated datetime,
    NextInvNo nvarchar(255),
    ProcessAsDraft smallint DEFAULT 0,
    ProcessCounter int,
    ProjectID nvarchar(50),
    RecMemo ntext,
    RecurOption int,
    RecurringName nvarchar(255),
    RecurValue int,
    StartDate datetime,
    TransactionID uniqueidentifier,
    TransactionOption int,
    UseMemoOnInvoice smallint,
    PRIMARY KEY (RecurringID)
)
GO

CREATE TABLE ReportControl (
    ReportControlID uniqueidentifier NOT NULL,
    EmployeeID nvarchar(50),
    LastUpdated datetime,
    ReportID uniqueidentifier,
    PRIMARY KEY (ReportControlID)
)
GO

CREATE TABLE ReportList (
    ReportID uniqueidentifier NOT NULL,
    Description nvarchar(255),
    Industry nvarchar(255),
    isSystemReport smallint,
    LastUpdated datetime,
    ReportFileName nvarchar(255),
    ReportGroup nvarchar(255),
    ReportName nvarchar(255),
    PRIMARY KEY (ReportID)
)
GO

CREATE TABLE RetainerHistory (
    ClientID nvarchar(50),
    EmployeeID nvarchar(50),
    InvoiceDate datetime,
    LastUpdated datetime,
    ProjectID nvarchar(50),
    TransactionDate datetime,
    TransactionID uniqueidentifier,
    TransactionInvBillAmt decimal(18,4),
    TransactionInvNum nvarchar(50),
    TransactionMemo ntext
)
GO

CREATE TABLE SecurityTable (
    ModuleID int NOT NULL,
    EmployeeID nvarchar(50) NOT NULL,
    Settings ntext,
    LastUpdated datetime,
    PRIMARY KEY (EmployeeID, ModuleID)
)
GO

CREATE TABLE TermsTable (
    TermID uniqueidentifier NOT NULL,
    GraceDays int,
    LastUpdated datetime,
    Name nvarchar(255),
    PRIMARY KEY (TermID)
)
GO

CREATE TABLE TimeEntry (
    TEID uniqueidentifier NOT NULL,
    ActivityID nvarchar(50),
    aHours decimal(18,4),
    ApprovalStatus int,
    ApprovedBy nvarchar(50),
    BRID uniqueidentifier,
    Classification nvarchar(255),
    CreatedOn datetime,
    EmployeeID nvarchar(50),
    ExpenseAccountID nvarchar(50),
    HasLinkedFiles smallint,
    IncomeAccountID nvarchar(50),
    IsSub smallint,
    LastUpdated datetime,
    LineNumber int,
    Other1 nvarchar(255),
    Other2 nvarchar(255),
    Other3 nvarchar(255),
    ProjectID nvarchar(50),
    ProjectName nvarchar(255),
    MYOBLinkID nvarchar(50),
    ptlinkid nvarchar(50),
    QBLinkID nvarchar(50),
    SBAlinkID nvarchar(50),
    ShowMemoOnInvoice smallint,
    ShowMemoOnJournal smallint,
    StartTime int,
    StopTime int,
    TEBill smallint,
    TEBillRate decimal(18,4),
    TEBillStatus nvarchar(10),
    TECompTime smallint,
    TECostRate decimal(18,4),
    TEDate datetime,
    TEDescription nvarchar(255),
    TEFlag1 smallint,
    TEFlag2 smallint,
    TEFlag3 smallint,
    TEHours decimal(18,4),
    TEMemo ntext,
    TEMemoExists smallint,
    TEOT smallint,
    TEPosted smallint,
    tetax1 decimal(18,4),
    tetax2 decimal(18,4),
    tetax3 decimal(18,4),
    TETaxFlag smallint,
    TEXtraWork smallint,
    TransactionID uniqueidentifier,
    TransNumOld int,
    VendorBillID uniqueidentifier,
    WUD float DEFAULT 1,
    PRIMARY KEY (TEID)
)
GO

CREATE TABLE ToDoTable (
    ToDoID uniqueidentifier NOT NULL,
    AssignedTo nvarchar(50),
    DateCompleted datetime,
    EndDate datetime,
    EntryType int,
    LastUpdated datetime,
    LinkedRecordID nvarchar(255),
    Notes ntext,
    OwnerID nvarchar(50),
    PercentComplete float,
    Priority int,
    RemindOn datetime,
    StartDate datetime,
    Status nvarchar(50),
    Subject nvarchar(255),
    PRIMARY KEY (ToDoID)
)
GO

CREATE TABLE TransactionDisbursement (
    DisbursementID uniqueidentifier NOT NULL,
    PayID uniqueidentifier,
    LineID uniqueidentifier,
    LineType nvarchar(10),
    ProjectID nvarchar(50),
    TransactionInvNum nvarchar(50),
    AmountApplied decimal(18,4),
    LastUpdated datetime,
    PRIMARY KEY (DisbursementID)
)
GO

CREATE TABLE TransactionTable (
    TransactionID uniqueidentifier NOT NULL,
    ApprovalStatus int,
    ApprovedBy nvarchar(50),
    calcAmtBilledtoDate decimal(18,4),
    calcAmtPaidtoDate decimal(18,4),
    CalcRetainageAmtToDate decimal(18,4),
    CliConID nvarchar(50),
    ClientID nvarchar(50),
    CRA decimal(18,4),
    CurrencyDataFormat nvarchar(50),
    CurrentMultiplier float,
    EmployeeID nvarchar(50),
    ExpAmt decimal(18,4),
    ExpTaxAmt decimal(18,4),
    ExtraAmount decimal(18,4),
    ExtraExpAmount decimal(18,4),
    ExtraExpTaxAmount decimal(18,4),
    ExtraTaxAmount decimal(18,4),
    FixedFee decimal(18,4),
    HasLinkedFiles smallint,
    InvoiceDate datetime,
    InvRetainerAmtApplied decimal(18,4),
    InvSendStatementFlag nvarchar(1),
    IsBBF smallint,
    IsDraft smallint,
    IsLateFeeInvoice smallint,
    LastEmailedOn datetime,
    LastPrintedOn datetime,
    LateFeeAmt decimal(18,4),
    LastUpdated datetime,
    LinkedTransactionID uniqueidentifier,
    MainExpenseTaxAmt decimal(18,4),
    MainServiceTaxAmt decimal(18,4),
    MYOBLinkID nvarchar(50),
    PayID uniqueidentifier,
    PRA decimal(18,4),
    ProjectID nvarchar(50),
    ProjectPO nvarchar(255),
    ptlinkid nvarchar(50),
    QBLinkID nvarchar(50),
    ReferenceNum nvarchar(255),
    RetainageAmount decimal(18,4),
    RetainagePayAmt decimal(18,4),
    RFNumber nvarchar(255),
    SBAlinkID nvarchar(50),
    ServiceAmt decimal(18,4),
    ServiceTaxAmt decimal(18,4),
    SubmittedBy nvarchar(50),
    TransactionDate datetime,
    TransactionInvBillAmt decimal(18,4),
    TransactionInvDateFrom datetime,
    TransactionInvDateTo datetime,
    TransactionInvDiscount decimal(18,4),
    TransactionInvNum nvarchar(50),
    TransactionInvSendBillFlag nvarchar(1),
    TransactionInvStatus nvarchar(255),
    TransactionJointInv smallint,
    TransactionManInv smallint,
    TransactionManInvMiscAmt decimal(18,4),
    TransactionManInvPaidToday decimal(18,4),
    TransactionMemo ntext,
    TransactionMemo2 ntext,
    TransactionPayAmtApplied decimal(18,4),
    TransactionPayLateFeeRecd decimal(18,4),
    UsedWUD float,
    calcAmtBillabletoDate decimal(18,4),
    calcAmtCreditedtoDate decimal(18,4),
    calcAmtOwedToDate decimal(18,4),
    calcAmtWriteOfftoDate decimal(18,4),
    calcExpAmtBilledtoDate decimal(18,4),
    calcExpTaxAmtBilledToDate decimal(18,4),
    calcExtraAmountBilledtoDate decimal(18,4),
    calcExtraExpAmountBilledToDate decimal(18,4),
    calcExtraExpTaxAmtBilledToDate decimal(18,4),
    calcExtraTaxAmtBilledToDate decimal(18,4),
    calcLastBillAmt decimal(18,4),
    calcLastBillPayAmt decimal(18,4),
    calcMETBilledtoDate decimal(18,4),
    calcMSTBilledtoDate decimal(18,4),
    calcServiceAmtBilledtoDate decimal(18,4),
    calcServiceTaxAmtBilledtoDate decimal(18,4),
    calcTotRetAmtApplied decimal(18,4),
    CalcRetainagePayAmtToDate decimal(18,4),
    VendorExpenseAmt decimal(18,4),
    VendorExpenseTaxAmt decimal(18,4),
    VendorServiceAmt decimal(18,4),
    VendorServiceTaxAmt decimal(18,4),
    calcHoursWorked float,
    calcLastBillDate datetime,
    calcLastBillInvNum nvarchar(50),
    MessageOnInvoice ntext,
    PercentComplete float,
    TermID uniqueidentifier,
    TransactionInvPPNum smallint,
    PRIMARY KEY (TransactionID)
)
GO

-- TransactionArchive keeps TransactionTable's removed rows, column for column.
SELECT * INTO TransactionArchive FROM TransactionTable WHERE 1 = 0
GO

ALTER TABLE TransactionArchive ADD PRIMARY KEY (TransactionID)
GO

CREATE TABLE UserRegistry (
    EmployeeID nvarchar(50)
)
GO

CREATE TABLE VendorBill (
    VendorBillID uniqueidentifier NOT NULL,
    ApprovalStatus int,
    ApprovedBy nvarchar(50),
    BillDate datetime,
    BillDueDate datetime,
    BillMemo ntext,
    BillNumber nvarchar(255),
    BillRef nvarchar(255),
    HasLinkedFiles smallint,
    LastUpdated datetime,
    MYOBLinkID nvarchar(50),
    ptlinkid nvarchar(50),
    QBLinkID nvarchar(50),
    SBAlinkID nvarchar(50),
    SubmittedBy nvarchar(50),
    VendorID nvarchar(50),
    PRIMARY KEY (VendorBillID)
)
GO

CREATE TABLE WebUsers (
    EmployeeID nvarchar(50) NOT NULL,
    ProductID nvarchar(50) NOT NULL,
    Misc1 nvarchar(50),
    PRIMARY KEY (EmployeeID, ProductID)
)
GO

CREATE TABLE WorkFlow (
    WorkFlowId uniqueidentifier NOT NULL,
    ActionBy nvarchar(50),
    EntryType int,
    EventDate datetime,
    LastUpdated datetime,
    LinkedRecordID nvarchar(255),
    Notes ntext,
    SentTo nvarchar(255),
    WorkFlowAction int,
    WorkFlowType nvarchar(50),
    PRIMARY KEY (WorkFlowId)
)
GO

CREATE VIEW TimeExpense AS
SELECT 'TE' AS DataTbl, TEID, TEDate, ProjectID, EmployeeID, ActivityID, TEHours, TEBillRate, TECostRate,
    TEHours * TEBillRate AS Amount, TEBill, TEBillStatus, TEPosted, TEXtraWork, TEOT, TEFlag1, TEFlag2, TEFlag3,
    TEMemoExists, TEMemo AS TEELMemo, ApprovalStatus, VendorBillID, TransactionID, BRID, IsSub, CreatedOn
    , aHours, WUD, 0 AS ELMarkUp
FROM TimeEntry
UNION ALL
SELECT 'EL', ELID, ELDate, ProjectID, EmployeeID, ExpID, ELUnits,
    CASE WHEN ELUnits <> 0 THEN ELChgAmt / ELUnits ELSE 0 END, ELCost,
    ELChgAmt, ELBillable, ELBilled, ELPosted, ELXtra, 0, ELFlag1, ELFlag2, ELFlag3,
    ELMemoFlag, ELMemo, ApprovalStatus, VendorBillID, TransactionID, BRID, IsSub, CreatedOn
    , ELUnits, WUD, ELMarkUp
FROM ExpenseLog
GO

CREATE VIEW BudgetComparisonByActivity AS
SELECT Project.ProjectID, BudgetActivity.BAHours * BudgetActivity.BARate AS BudgetedAmount, 0 AS SpentAmount
FROM Project INNER JOIN BudgetActivity ON Project.BudgetID = BudgetActivity.BudgetID
UNION ALL
SELECT ProjectID, 0, TEHours * TEBillRate FROM TimeEntry
GO

CREATE VIEW BudgetComparisonByExpense AS
SELECT Project.ProjectID, BudgetExpense.BEUnits * BudgetExpense.BEAmt * (1 + BudgetExpense.BEMarkup / 100) AS BudgetedAmount, 0 AS SpentAmount
FROM Project INNER JOIN BudgetExpense ON Project.BudgetID = BudgetExpense.BudgetID
UNION ALL
SELECT ProjectID, 0, ELChgAmt FROM ExpenseLog
GO

INSERT INTO Miscellaneous (VersionNum, LastInvNum) VALUES ('13.00', '1000')
GO
INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('BQWS2009_MAX_RECORDS', '1000')
GO
INSERT INTO CurrencyMultiplier (CurrencyID, Country, CountryCode, CurrencySymbol, CurrentMultiplier, DecimalChar, SeparatorChar, LastUpdated)
VALUES ('{E42D0267-01F1-472B-9945-B24B9E20C437}', 'United States', 'US', '$', 1, '.', ',', GETDATE())
GO
INSERT INTO Employee (EmployeeID, LoginID, EmpFName, EmpLName, Status, IsSub, DefaultGroupID, LastUpdated, EmpBillRate, EmpCostRate, EmpOTBillRate, EmpOTCostRate, OverheadFactor, AutoApproveTime, AutoApproveExpense)
VALUES ('SUPERVISOR', 'SUPERVISOR', 'Supervisor', '', 'Active', 0, 'ALL', GETDATE(), 0, 0, 0, 0, 1, 0, 0)
GO
INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings, LastUpdated) VALUES ('SUPERVISOR', 0, '', GETDATE())
GO
INSERT INTO ActivityGroup (AGID, AGDesc, IncludesAll, IsInActive) VALUES ('ALL', 'All Activities', -1, 0)
GO
INSERT INTO ExpenseGroup (XGID, XGName, IncludesAll, IsInActive) VALUES ('ALL', 'All Expenses', -1, 0)
GO
INSERT INTO EmployeeGroup (EGID, EGName, IncludesAll, IsInActive, IsVendorGroup) VALUES ('ALL', 'All Employees', -1, 0, 0)
GO
INSERT INTO ProjectGroup (PGID, PGName, IncludesAll, IsInActive) VALUES ('ALL', 'All Projects', -1, 0)
GO
INSERT INTO ProjectJournaltype (JTypeID, JType, Description, IsInActive, IsSystemType, LastUpdated) VALUES
    ('{9429883A-4A77-49C5-9466-A0F8FD781FF7}', 1, 'Billing Review', 0, -1, GETDATE()),
    ('{68B29A80-3A84-4D67-BC43-5F0D1B041A6C}', 2, 'Invoice', 0, -1, GETDATE()),
    ('{B626E708-83D8-4F40-8ACE-395BF619FF83}', 3, 'Payment', 0, -1, GETDATE()),
    ('{C0240FA0-637A-4043-A1EF-6B32EC242A09}', 4, 'General', 0, -1, GETDATE()),
    ('{B23BB2D2-871D-4F36-9CF3-197471012DDD}', 5, 'Manual Invoice', 0, -1, GETDATE()),
    ('{F942E2A9-A94C-4617-8E85-1641BDB6D89D}', 6, 'Other', 0, -1, GETDATE()),
    ('{B24A758E-9420-4D83-95CD-F56B97D04F40}', 7, 'Time Entry', 0, -1, GETDATE()),
    ('{FEAA1A11-AE34-4B3D-842C-589FC18F209C}', 8, 'Expense Log', 0, -1, GETDATE()),
    ('{673A7A14-FE0E-433D-818E-770C5A13A637}', 9, 'Vendor Bill', 0, -1, GETDATE()),
    ('{9AD264E0-366F-409B-AE74-9D5AF6438CB7}', 10, 'Purchase Order', 0, -1, GETDATE())
GO
INSERT INTO ClientGroup (CGID, CGName, IncludesAll, IsInActive) VALUES ('ALL', 'All Clients', -1, 0)
GO
INSERT INTO EmployeeGroupDetail (EGDetailID, EGID, EmployeeID, LastUpdated) VALUES ('{96A57DB0-7CDC-4DD5-8B47-B5D913F1B451}', 'ALL', 'SUPERVISOR', GETDATE())
GO
INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, ActivityBillable, IsInActive, DefaultGroupID, AC_BillRate, AC_CostRate, AC_MinHours, Tax1_Rate, Tax2_Rate, Tax3_Rate, LastUpdated) VALUES ('GEN:COMP', 'GEN', 'COMP', 'Comp Time', 0, 0, 'ALL', 0, 0, 0, 0, 0, 0, GETDATE())
GO
INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, ActivityBillable, IsInActive, DefaultGroupID, AC_BillRate, AC_CostRate, AC_MinHours, Tax1_Rate, Tax2_Rate, Tax3_Rate, LastUpdated) VALUES ('GEN:HOL', 'GEN', 'HOL', 'Holiday', 0, 0, 'ALL', 0, 0, 0, 0, 0, 0, GETDATE())
GO
INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, ActivityBillable, IsInActive, DefaultGroupID, AC_BillRate, AC_CostRate, AC_MinHours, Tax1_Rate, Tax2_Rate, Tax3_Rate, LastUpdated) VALUES ('GEN:SICK', 'GEN', 'SICK', 'Sick Leave', 0, 0, 'ALL', 0, 0, 0, 0, 0, 0, GETDATE())
GO
INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, ActivityBillable, IsInActive, DefaultGroupID, AC_BillRate, AC_CostRate, AC_MinHours, Tax1_Rate, Tax2_Rate, Tax3_Rate, LastUpdated) VALUES ('GEN:VAC', 'GEN', 'VAC', 'Vacation', 0, 0, 'ALL', 0, 0, 0, 0, 0, 0, GETDATE())
GO
INSERT INTO ActivityGroupDetail (AGDetailID, AGID, ActivityID, LastUpdated) VALUES ('{3D561B2A-FFEC-463F-A8E6-E419B86BD865}', 'ALL', 'GEN:COMP', GETDATE())
GO
INSERT INTO ActivityGroupDetail (AGDetailID, AGID, ActivityID, LastUpdated) VALUES ('{01DE6B22-8C8B-4396-B2A3-3FAC8DC124DC}', 'ALL', 'GEN:HOL', GETDATE())
GO
INSERT INTO ActivityGroupDetail (AGDetailID, AGID, ActivityID, LastUpdated) VALUES ('{0981268C-B92F-465B-8AC1-948B4FE0D101}', 'ALL', 'GEN:SICK', GETDATE())
GO
INSERT INTO ActivityGroupDetail (AGDetailID, AGID, ActivityID, LastUpdated) VALUES ('{A3D308C7-82D8-4F89-A3B7-AC4EA04160AD}', 'ALL', 'GEN:VAC', GETDATE())
GO
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, ExcludeFromBalanceSheet, LastUpdated) VALUES (0, 'Bank', 0, GETDATE())
GO
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, ExcludeFromBalanceSheet, LastUpdated) VALUES (1, 'Accounts Receivable', 0, GETDATE())
GO
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, ExcludeFromBalanceSheet, LastUpdated) VALUES (2, 'Accounts Payable', 0, GETDATE())
GO
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, ExcludeFromBalanceSheet, LastUpdated) VALUES (3, 'Income', -1, GETDATE())
GO
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, ExcludeFromBalanceSheet, LastUpdated) VALUES (4, 'Cost of Goods Sold', -1, GETDATE())
GO
INSERT INTO AccountTypeList (AccountTypeID, AccountTypeName, ExcludeFromBalanceSheet, LastUpdated) VALUES (5, 'Expense', -1, GETDATE())
GO
INSERT INTO TermsTable (TermID, Name, GraceDays, LastUpdated) VALUES ('{1B51B75E-478B-4FC3-B4DA-FA78F934366A}', 'Due on receipt', 0, GETDATE())
GO
INSERT INTO TermsTable (TermID, Name, GraceDays, LastUpdated) VALUES ('{B9D57614-848F-43E5-842F-A81F5668ADF7}', 'Net 15', 15, GETDATE())
GO
INSERT INTO TermsTable (TermID, Name, GraceDays, LastUpdated) VALUES ('{499A5654-6F2C-407E-946D-5E07E999978E}', 'Net 30', 30, GETDATE())
GO
INSERT INTO ReportList (ReportID, ReportName, ReportGroup, ReportFileName, isSystemReport, LastUpdated) VALUES
    ('{0F7808F8-6EDD-4BD4-9CA8-F99D50823D45}', 'Open Purchase Orders', 'Accounts Payable', 'Open Purchase Orders.rpt', -1, GETDATE()),
    ('{7617E834-B7A0-4D51-9B62-3D1752D7C54B}', 'Purchase Orders History', 'Accounts Payable', 'Purchase Orders History.rpt', -1, GETDATE()),
    ('{9F407415-9216-446B-9C1C-05351E1466CA}', 'Purchase Orders Received Details', 'Accounts Payable', 'Purchase Orders Received Details.rpt', -1, GETDATE()),
    ('{DAC40DE7-3CAC-4536-AA25-0818408CFCA1}', 'VendorBills', 'Accounts Payable', 'VendorBills.rpt', -1, GETDATE()),
    ('{4D0D8D8C-6C5B-4760-A0B4-DBF863F3AA73}', 'VendorReport', 'Accounts Payable', 'VendorReport.rpt', -1, GETDATE()),
    ('{99C4CB2E-C991-4050-9C6E-5D4F3F1B919A}', 'Account Transaction', 'Billing', 'Account Transaction.rpt', -1, GETDATE()),
    ('{C28BC958-7625-435A-9212-EA26BCA86028}', 'Billing Schedule', 'Billing', 'Billing Schedule.rpt', -1, GETDATE()),
    ('{46D1C52D-DEBD-4AA4-8A27-F932DC823938}', 'Statement(by Client)', 'Billing', 'Statement(by Client).rpt', -1, GETDATE()),
    ('{77A57E78-0A27-4EB8-8D11-944A327F6D32}', 'Statement(by client) Complete', 'Billing', 'Statement(by client) Complete.rpt', -1, GETDATE()),
    ('{6FBACB41-74D0-4E78-9B9A-7103D4B5193A}', 'Statement(by project)', 'Billing', 'Statement(by project).rpt', -1, GETDATE()),
    ('{0151E3C5-F018-4ED4-8976-2899E8D555E2}', 'Statement(by project) Complete', 'Billing', 'Statement(by project) Complete.rpt', -1, GETDATE()),
    ('{2F8614E3-1ADF-46AB-B9B4-A9CDE5B025DF}', 'Statement(detail)', 'Billing', 'Statement(detail).rpt', -1, GETDATE()),
    ('{CC0D163E-FF9D-4A5D-8528-8CFCA702562F}', 'Write Up Write Down by Employee (Details)', 'Billing', 'Write Up Write Down by Employee (Details).rpt', -1, GETDATE()),
    ('{5C689246-77C2-4FFA-935C-EA2428B63D59}', 'Write Up Write Down by Employee (Summary)', 'Billing', 'Write Up Write Down by Employee (Summary).rpt', -1, GETDATE()),
    ('{1C759092-A751-498C-AE74-93CD9F54AE13}', 'Write Up Write Down by Project', 'Billing', 'Write Up Write Down by Project.rpt', -1, GETDATE()),
    ('{066685E5-86AE-4EAF-9A02-3DAD9241C8CF}', 'Budget Details', 'Budget', 'Budget Details.rpt', -1, GETDATE()),
    ('{A0EBD0BD-9700-498A-A3AD-16F5DE23671F}', 'Budget_Comparison', 'Budget', 'Budget_Comparison.rpt', -1, GETDATE()),
    ('{F72C7A52-5DAA-484D-B9CB-0251181B4FFF}', 'Contract Comparison Report', 'Budget', 'Contract Comparison Report.rpt', -1, GETDATE()),
    ('{8858C022-52E7-4C73-A7FC-69F39C1E910E}', 'Estimate Details', 'Budget', 'Estimate Details.rpt', -1, GETDATE()),
    ('{EA21E23D-6BEB-423B-BBC2-55C03152C853}', 'Client Account Tab', 'Client', 'Client Account Tab.rpt', -1, GETDATE()),
    ('{7E4AAEFC-0224-4BD3-A742-094BF69725CC}', 'Client Contact List', 'Client', 'Client Contact List.rpt', -1, GETDATE()),
    ('{40E07F83-A793-4D3E-BF85-1B30A10ECEC2}', 'Client Master File(Details)', 'Client', 'Client Master File(Details).rpt', -1, GETDATE()),
    ('{AF90C24B-2EA8-46AA-8CDD-34E3C7A8DA43}', 'Activity Codes Master File', 'Company', 'Activity Codes Master File.rpt', -1, GETDATE()),
    ('{306DFD0D-C189-4A55-BF12-5B891416974E}', 'Chart Of Accounts File(List)', 'Company', 'Chart Of Accounts File(List).rpt', -1, GETDATE()),
    ('{45EBC0FE-3296-464F-BAD2-A270CEA970B7}', 'Currency', 'Company', 'Currency.rpt', -1, GETDATE()),
    ('{37257E9E-365C-404A-BB3C-77474AF5B166}', 'Custom Labels File(List)', 'Company', 'Custom Labels File(List).rpt', -1, GETDATE()),
    ('{EBE7D973-A5F1-4A97-AA3B-F2B2DEA3F559}', 'Expense Codes', 'Company', 'Expense Codes.rpt', -1, GETDATE()),
    ('{24F8B035-0997-4112-B94F-674422469996}', 'Expense Fee Schedule Report', 'Company', 'Expense Fee Schedule Report.rpt', -1, GETDATE()),
    ('{718C3E4D-16A9-4E5C-B4CD-3A4EA67C8DDD}', 'Service Fee Schedule Report', 'Company', 'Service Fee Schedule Report.rpt', -1, GETDATE()),
    ('{15532CCA-382F-43A8-84CD-E9D77174AAA5}', 'Service Fee Schedule with cost', 'Company', 'Service Fee Schedule with cost.rpt', -1, GETDATE()),
    ('{95521F38-A18D-4D00-BE1E-2453B779D58B}', 'Terms', 'Company', 'Terms.rpt', -1, GETDATE()),
    ('{683D660C-CB43-4153-88B2-70C188ED93A6}', 'To-Do Tasks By Entry Type', 'Company', 'To-Do Tasks By Entry Type.rpt', -1, GETDATE()),
    ('{A4629C30-793A-4FAA-BEBD-BAD22BBA6B74}', 'To-Do Tasks By Priority', 'Company', 'To-Do Tasks By Priority.rpt', -1, GETDATE()),
    ('{3D750E42-7B26-449E-9330-66000886C273}', 'Employee Control', 'Employee', 'Employee Control.rpt', -1, GETDATE()),
    ('{DFB55F68-4788-4F10-9E9D-51C04253C290}', 'Employee Expenses', 'Employee', 'Employee Expenses.rpt', -1, GETDATE()),
    ('{A1C1720E-0575-4E91-816D-C078CF9A094E}', 'Employee Master File(Details)', 'Employee', 'Employee Master File(Details).rpt', -1, GETDATE()),
    ('{E9B20D3A-8DA6-4602-B7FA-7FE8BC66DE0F}', 'Employee Time Card(bi-weekly)', 'Employee', 'Employee Time Card(bi-weekly).rpt', -1, GETDATE()),
    ('{2886B0B1-3F02-443F-81F2-2EF7D6BDEA71}', 'Employee Time Card(daily)', 'Employee', 'Employee Time Card(daily).rpt', -1, GETDATE()),
    ('{4608B316-8F95-4EBF-B5B3-889E66C23ED5}', 'Employee Time Records with Start and Stop Time', 'Employee', 'Employee Time Records with Start and Stop Time.rpt', -1, GETDATE()),
    ('{2228D5C5-C7E0-406C-B191-5179D0355C97}', 'Personal Time Off - Hours Taken', 'Employee', 'Personal Time Off - Hours Taken.rpt', -1, GETDATE()),
    ('{D1F611A5-92E0-42F7-8EA1-6D203A9FA39F}', 'Personal Time Off - Hours Taken (PTOReview)', 'Employee', 'Personal Time Off - Hours Taken (PTOReview).rpt', -1, GETDATE()),
    ('{4F5662F0-BF26-4992-9AA0-45810D1E68D2}', 'Personal Time Off - Permitted, Taken & Remaining', 'Employee', 'Personal Time Off - Permitted, Taken & Remaining.rpt', -1, GETDATE()),
    ('{F8B89F14-B851-483C-BB17-2A6DAA363D76}', 'Personal Time Off By Employee', 'Employee', 'Personal Time Off By Employee.rpt', -1, GETDATE()),
    ('{6812C8AD-7C3A-4C98-A4B3-D24ADBE3629E}', 'Personal Time Off By Employee (PTOReview)', 'Employee', 'Personal Time Off By Employee (PTOReview).rpt', -1, GETDATE()),
    ('{BBCB7F4E-10E1-4673-A7C8-02626D37BD8C}', 'Vendor Account Tab', 'Employee', 'Vendor Account Tab.rpt', -1, GETDATE()),
    ('{D71899CA-FB9A-4903-9626-D1A028646742}', 'Cash Receipt Journal', 'Payment', 'Cash Receipt Journal.rpt', -1, GETDATE()),
    ('{40B3453C-0590-45F7-838A-224D7E477387}', 'Client Payment Details', 'Payment', 'Client Payment Details.rpt', -1, GETDATE()),
    ('{4FD8CEBA-455A-4020-9F87-65DF45596B74}', 'Credit Memo with pay desc', 'Payment', 'Credit Memo with pay desc.rpt', -1, GETDATE()),
    ('{CED1E128-C083-4956-8BEE-B214222B7A63}', 'Retainer Invoice', 'Payment', 'Retainer Invoice.rpt', -1, GETDATE()),
    ('{A3091E1C-3647-4FD0-99A7-11D8B576F89C}', 'Retainer Invoice (Template-2)', 'Payment', 'Retainer Invoice (Template-2).rpt', -1, GETDATE()),
    ('{8820ECF0-8246-4AE2-B5C4-F698EAB55A05}', 'Retainer Invoice with memo', 'Payment', 'Retainer Invoice with memo.rpt', -1, GETDATE()),
    ('{4BEAB024-D430-455A-95AD-B68CB392E8AB}', 'Void Client Payment Details', 'Payment', 'Void Client Payment Details.rpt', -1, GETDATE()),
    ('{92E2DB5D-4A71-4ED8-8CA1-78761CBE246A}', 'Void Payment Details', 'Payment', 'Void Payment Details.rpt', -1, GETDATE()),
    ('{0A4BA03F-F643-473E-84C6-FD3F8CA5E915}', 'AllocateEmployee', 'Project', 'AllocateEmployee.rpt', -1, GETDATE()),
    ('{5A1C42CD-6EC6-4137-A3E4-F7FE7652C1A3}', 'AllocateProject', 'Project', 'AllocateProject.rpt', -1, GETDATE()),
    ('{70A1C4D0-1E73-49B1-9790-33206AE8E69F}', 'Project Account Tab', 'Project', 'Project Account Tab.rpt', -1, GETDATE()),
    ('{507DD267-BED4-4963-94D1-8210713E9C11}', 'Project Control Hours Comparison', 'Project', 'Project Control Hours Comparison.rpt', -1, GETDATE()),
    ('{D7D4C434-F448-45C4-9DF5-C3C92EEB6A1C}', 'Project Control1', 'Project', 'Project Control1.rpt', -1, GETDATE()),
    ('{A46EC77A-051D-4051-A474-A2218209A52D}', 'Project Expense', 'Project', 'Project Expense.rpt', -1, GETDATE()),
    ('{72BE850A-533C-4D81-A94C-D6FA6AC26EDE}', 'Project Expense by Expense Code', 'Project', 'Project Expense by Expense Code.rpt', -1, GETDATE()),
    ('{241CFCA2-1973-4D73-A4E1-2EA7CDDFB302}', 'Project Expense(with memo)', 'Project', 'Project Expense(with memo).rpt', -1, GETDATE()),
    ('{E662108B-BB32-48C0-A8C5-8EB1DE4AE835}', 'Project Journal Category', 'Project', 'Project Journal Category.rpt', -1, GETDATE()),
    ('{42499F63-FA36-45A2-857F-04D65BBBF418}', 'Project Master File (Details)', 'Project', 'Project Master File (Details).rpt', -1, GETDATE()),
    ('{C7328885-1B4F-4743-81AD-16B444127E0B}', 'project time records', 'Project', 'project time records.rpt', -1, GETDATE()),
    ('{0001F6B3-51B0-4060-AE7F-186C7B83C58E}', 'Project Time Records(by emp-activity)', 'Project', 'Project Time Records(by emp-activity).rpt', -1, GETDATE()),
    ('{8FAA36C1-1B57-4962-A0D5-8DF5796336C1}', 'Approved TimeExpense', 'TimeExpense', 'Approved TimeExpense.rpt', -1, GETDATE()),
    ('{1156866C-A439-49F8-83CD-7A05495248A2}', 'Time & Expense details', 'TimeExpense', 'Time & Expense details.rpt', -1, GETDATE()),
    ('{C1F027C2-3C3B-4114-91B9-F36D93F39E9C}', 'Time Verification', 'TimeExpense', 'Time Verification.rpt', -1, GETDATE()),
    ('{0A5E4346-D2C6-46F9-AF5B-AE006E1952B0}', 'Time Verification(with memo)', 'TimeExpense', 'Time Verification(with memo).rpt', -1, GETDATE()),
    ('{900E645D-AF2A-4797-970B-026C3268A6AB}', 'Weekview Timecard', 'TimeExpense', 'Weekview Timecard.rpt', -1, GETDATE()),
    ('{608231F3-EBFE-433D-9B01-68C08694EE4E}', 'WorkFlow', 'WorkFlow', 'WorkFlow.rpt', -1, GETDATE()),
    ('{E5CDD1AF-631D-4F56-BBCD-A69BBB123644}', 'WorkFlow History', 'WorkFlow', 'WorkFlow History.rpt', -1, GETDATE())
GO
INSERT INTO EmpSecurityTemplate (ModuleID, SettingName, Settings, LastUpdated) VALUES
    (0, 'Default', '|1|1|1|0|1|1|1|0|1|1|1|1|1|1|1|1|1|1|0|0|0|1|0|1|0|0|0|1|1|1|0|0|0|1|1|1|1|1|1|1|1|1|1|1|', GETDATE()),
    (1, 'Default', '1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (2, 'Default', '1|1|1|1|1|0|', GETDATE()),
    (3, 'Default', '1|1|1|', GETDATE()),
    (4, 'Default', '1|1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (5, 'Default', '1|1|1|1|1|1|1|1|0|', GETDATE()),
    (6, 'Default', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (7, 'Default', '1|1|', GETDATE()),
    (8, 'Default', '1|1|1|1|1|1|1|1|1|1|1|1|1|0|1|1|1|1|1|1|1|0|', GETDATE()),
    (9, 'Default', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|', GETDATE()),
    (10, 'Default', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|1|1|1|1|1|1|0|', GETDATE()),
    (11, 'Default', '1|1|1|1|1|1|0|', GETDATE()),
    (12, 'Default', '1|1|1|1|1|1|0|', GETDATE()),
    (13, 'Default', '1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (14, 'Default', '1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (15, 'Default', '1|1|', GETDATE()),
    (16, 'Default', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|', GETDATE()),
    (17, 'Default', '1|1|1|1|1|1|1|1|1|1|1|1|', GETDATE()),
    (18, 'Default', '1|1|1|1|', GETDATE()),
    (19, 'Default', '1|1|1|1|', GETDATE()),
    (20, 'Default', '1|1|1|1|', GETDATE()),
    (21, 'Default', '1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (22, 'Default', '1|1|1|1|1|1|1|1|', GETDATE()),
    (23, 'Default', '1|1|1|1|1|1|1|0|', GETDATE()),
    (24, 'Default', '1|0|', GETDATE()),
    (25, 'Default', '1|0|', GETDATE()),
    (26, 'Default', '1|1|', GETDATE()),
    (27, 'Default', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|', GETDATE()),
    (28, 'Default', '0|1|1|1|1|1|', GETDATE()),
    (29, 'Default', '1|1|1|1|1|', GETDATE()),
    (30, 'Default', '1|1|', GETDATE()),
    (31, 'Default', '1|1|1|1|1|', GETDATE()),
    (32, 'Default', '1|1|1|1|1|1|', GETDATE()),
    (33, 'Default', '1|1|1|1|1|1|1|1|0|', GETDATE()),
    (34, 'Default', '1|1|1|1|0|', GETDATE()),
    (35, 'Default', '1|1|1|', GETDATE()),
    (36, 'Default', '1|1|1|1|1|', GETDATE()),
    (37, 'Default', '1|1', GETDATE()),
    (38, 'Default', '1|1|1|1|1|', GETDATE()),
    (39, 'Default', '1|0|', GETDATE()),
    (40, 'Default', '1|', GETDATE()),
    (41, 'Default', '1|1|1|1|1|0|', GETDATE()),
    (42, 'Default', '1|1|1|1|1|', GETDATE()),
    (43, 'Default', '1|1|1|1|1|1|1|1|', GETDATE()),
    (44, 'Default', '1|1|1|1|1|1|0|', GETDATE()),
    (45, 'Default', '1|1|1|1|1|', GETDATE()),
    (46, 'Default', '1|1|1|1|1|0|', GETDATE()),
    (0, 'Full Access', '|0|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|', GETDATE()),
    (1, 'Full Access', '1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (2, 'Full Access', '1|1|1|1|1|0|', GETDATE()),
    (3, 'Full Access', '1|1|1|', GETDATE()),
    (4, 'Full Access', '1|1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (5, 'Full Access', '1|1|1|1|1|1|1|1|0|', GETDATE()),
    (6, 'Full Access', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (7, 'Full Access', '1|1|', GETDATE()),
    (8, 'Full Access', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (9, 'Full Access', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|', GETDATE()),
    (10, 'Full Access', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (11, 'Full Access', '1|1|1|1|1|1|0|', GETDATE()),
    (12, 'Full Access', '1|1|1|1|1|1|0|', GETDATE()),
    (13, 'Full Access', '1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (14, 'Full Access', '1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (15, 'Full Access', '1|1|', GETDATE()),
    (16, 'Full Access', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|', GETDATE()),
    (17, 'Full Access', '1|1|1|1|1|1|1|1|1|1|1|1|', GETDATE()),
    (18, 'Full Access', '1|1|1|1|', GETDATE()),
    (19, 'Full Access', '1|1|1|1|', GETDATE()),
    (20, 'Full Access', '1|1|1|1|', GETDATE()),
    (21, 'Full Access', '1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (22, 'Full Access', '1|1|1|1|1|1|1|0|', GETDATE()),
    (23, 'Full Access', '1|1|1|1|1|1|1|0|', GETDATE()),
    (24, 'Full Access', '1|0|', GETDATE()),
    (25, 'Full Access', '1|0|', GETDATE()),
    (26, 'Full Access', '1|1|', GETDATE()),
    (27, 'Full Access', '1|1|1|1|1|1|1|1|1|1|1|1|1|1|0|', GETDATE()),
    (28, 'Full Access', '1|1|1|1|1|1|', GETDATE()),
    (29, 'Full Access', '1|1|1|1|1|', GETDATE()),
    (30, 'Full Access', '1|1|', GETDATE()),
    (31, 'Full Access', '1|1|1|1|1|', GETDATE()),
    (32, 'Full Access', '1|1|1|1|1|1|', GETDATE()),
    (33, 'Full Access', '1|1|1|1|1|1|1|1|0|', GETDATE()),
    (34, 'Full Access', '1|1|1|1|0|', GETDATE()),
    (35, 'Full Access', '1|1|1|', GETDATE()),
    (36, 'Full Access', '1|1|1|1|1|', GETDATE()),
    (37, 'Full Access', '1|1', GETDATE()),
    (38, 'Full Access', '1|1|1|1|1|', GETDATE()),
    (39, 'Full Access', '1|0|', GETDATE()),
    (40, 'Full Access', '1|', GETDATE()),
    (41, 'Full Access', '1|1|1|1|1|0|', GETDATE()),
    (42, 'Full Access', '1|1|1|1|1|', GETDATE()),
    (43, 'Full Access', '1|1|1|1|1|1|1|1|', GETDATE()),
    (44, 'Full Access', '1|1|1|1|1|1|0|', GETDATE()),
    (45, 'Full Access', '1|1|1|1|1|', GETDATE()),
    (46, 'Full Access', '1|1|1|1|1|0|', GETDATE())
GO
