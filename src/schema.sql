-- The program's own database schema: the tables it reads and writes and the stored procedures
-- it calls. The same file makes the local database and the online database; both SQL stand-ins
-- (stubs/sqlserver) run it into each new database file, split at the lines that are just GO.
--
-- The `internet` column protocol used by all sync steps:
--   local : 'update' or NULL = waiting to go up; <ucn> = claimed by this terminal for the
--           running upload; 'done' = sent; 'downloaded' = fetched from the online database.
--   online: the terminal codes that already took the row (the uploader's code first, then
--           ' ' + <ucn> for every terminal that downloaded it); `forload` = <ucn> while a
--           terminal's download batch is claimed, 'done' after.
-- Text columns are nvarchar; numbers the code computes with or compares are float
-- (an empty string sent for a float becomes 0).

-- Settings, company details, period, users (kept by delete_all / delete_all_online)
CREATE TABLE account_usersettings (
    homepage nvarchar(255),
    location nvarchar(255),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255)
)
GO
CREATE TABLE payroll_companyinfo2 (
    sn int IDENTITY(1,1),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    companyname nvarchar(255),
    address nvarchar(255),
    phone nvarchar(255),
    email nvarchar(255),
    mailfrom nvarchar(255),
    type nvarchar(255),
    password nvarchar(255),
    filelocation nvarchar(255),
    service_description nvarchar(255),
    company_website nvarchar(255),
    thanks_note nvarchar(255),
    internet nvarchar(255)
)
GO
CREATE TABLE payroll_companyinfo (
    sn int IDENTITY(1,1),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    companyname nvarchar(255),
    address nvarchar(255),
    phone nvarchar(255),
    email nvarchar(255),
    mailfrom nvarchar(255),
    type nvarchar(255),
    password nvarchar(255),
    filelocation nvarchar(255),
    service_description nvarchar(255),
    company_website nvarchar(255),
    thanks_note nvarchar(255),
    internet nvarchar(255)
)
GO
CREATE TABLE accountingperiod (
    companyxid nvarchar(255),
    currentperiod nvarchar(255),
    currentyear nvarchar(255),
    periodname nvarchar(255),
    periodof nvarchar(255)
)
GO
CREATE TABLE password (
    sn int IDENTITY(1,1),
    sn2 nvarchar(255),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    access nvarchar(255),
    access_type nvarchar(255),
    transaction_description nvarchar(255),
    transaction_page nvarchar(255),
    sub_module nvarchar(255),
    last_module nvarchar(255),
    select_company nvarchar(255),
    fileno nvarchar(255),
    username nvarchar(255),
    password nvarchar(255),
    Type nvarchar(255),
    moudle nvarchar(255),
    keyid nvarchar(255),
    keyname nvarchar(255),
    logintime nvarchar(255),
    logouttime nvarchar(255),
    ddate nvarchar(255),
    Action nvarchar(255),
    access_code nvarchar(255),
    module_name nvarchar(255),
    module_description nvarchar(255),
    access_level nvarchar(255),
    internet nvarchar(255)
)
GO
CREATE TABLE access_control_review (
    sn int IDENTITY(1,1),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    access nvarchar(255),
    select_company nvarchar(255),
    select_user nvarchar(255),
    username nvarchar(255),
    access_type nvarchar(255),
    access_level nvarchar(255),
    access_code nvarchar(255),
    module_name nvarchar(255),
    transaction_description nvarchar(255),
    transaction_page nvarchar(255),
    sub_module nvarchar(255),
    internet nvarchar(255)
)
GO
CREATE TABLE arcadiaclient (
    sn int IDENTITY(1,1),
    fornational nvarchar(255),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    business_type nvarchar(255),
    cfileno nvarchar(255),
    companyname nvarchar(255),
    sex nvarchar(255),
    caccount nvarchar(255),
    caccountno nvarchar(255),
    caddress nvarchar(255),
    cperson nvarchar(255),
    cphone nvarchar(255),
    camountpaid nvarchar(255),
    ccode nvarchar(255),
    creferredby nvarchar(255),
    payment nvarchar(255),
    service nvarchar(255),
    type nvarchar(255),
    dmonth nvarchar(255),
    monthno nvarchar(255),
    forddate nvarchar(255),
    paymentfor nvarchar(255),
    balance nvarchar(255),
    status nvarchar(255),
    status2 nvarchar(255),
    reference nvarchar(255),
    referenceno nvarchar(255),
    status3 nvarchar(255),
    oname nvarchar(255),
    oposition nvarchar(255),
    oemail nvarchar(255),
    ophone nvarchar(255),
    oaddress nvarchar(255),
    ddate nvarchar(255),
    dposition nvarchar(255),
    email nvarchar(255),
    internet nvarchar(255)
)
GO
CREATE TABLE account_attachment (
    imid nvarchar(255),
    companyxid nvarchar(255),
    imagename nvarchar(255),
    type nvarchar(255),
    itemcode nvarchar(255),
    img2 nvarchar(255)
)
GO
CREATE TABLE tblProfile (
    type nvarchar(255),
    firstname nvarchar(255),
    address nvarchar(255),
    amountpaid nvarchar(255),
    photos nvarchar(max),
    category nvarchar(255)
)
GO
CREATE TABLE code_accountchart (
    companyxid nvarchar(255),
    code int
)
GO
CREATE TABLE account_glcode (
    companyxid nvarchar(255),
    glcode int
)
GO
CREATE TABLE account_glcode2 (
    companyxid nvarchar(255),
    glcode nvarchar(255)
)
GO
-- Synced tables (emptied by delete_all / delete_all_online). A table of the same name has
-- the same columns in the same order on both servers: the bulk copies pair columns by position.
-- Inventory. pricechange: local 'update' = price changed here, waiting for Price Upload
-- (GetUpdatedPrices); local <ucn> = sent. Online: the terminal codes that took the price
-- UpdatePrice last set (UpdatePrice resets it to the sender's code; NULL = no price change).
CREATE TABLE payroll_accountchart_accountid (
    sn int IDENTITY(1,1),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    accountid nvarchar(255),
    description nvarchar(255),
    description2 nvarchar(255),
    price float,
    costprice float,
    inventory_qty float,
    inventory_warning_qty float,
    status nvarchar(255),
    email_status nvarchar(255),
    email_date nvarchar(255),
    fileupload1 nvarchar(255),
    forload nvarchar(255),
    internet nvarchar(255),
    pricechange nvarchar(255)
)
GO
-- Staging for the (unreached) first_download_bulk; merge_inventory folds it into the inventory.
CREATE TABLE payroll_accountchart_accountid_merge2 (
    sn int IDENTITY(1,1),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    accountid nvarchar(255),
    description nvarchar(255),
    description2 nvarchar(255),
    price float,
    costprice float,
    inventory_qty float,
    inventory_warning_qty float,
    status nvarchar(255),
    email_status nvarchar(255),
    email_date nvarchar(255),
    fileupload1 nvarchar(255),
    forload nvarchar(255),
    internet nvarchar(255),
    pricechange nvarchar(255)
)
GO
-- Sales lines, reprint lines and deleted sales lines share one column list.
CREATE TABLE arcadia_acct_invoice3 (
    sn int IDENTITY(1,1),
    printer_status nvarchar(255),
    printer nvarchar(255),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    expensenumber nvarchar(255),
    inventory nvarchar(255),
    forload nvarchar(255),
    mainsn2 nvarchar(255),
    mainsn nvarchar(255),
    withholding nvarchar(255),
    contactperson nvarchar(255),
    picturecode nvarchar(255),
    otherinvoicenumber nvarchar(255),
    incomedescription nvarchar(255),
    dmonth nvarchar(255),
    dyear nvarchar(255),
    incomeaccount nvarchar(255),
    account_type nvarchar(255),
    account_description nvarchar(255),
    account_no nvarchar(255),
    status nvarchar(255),
    last_item nvarchar(255),
    last_title nvarchar(255),
    last_dgroup nvarchar(255),
    clientcode nvarchar(255),
    expatriates nvarchar(255),
    nationality nvarchar(255),
    subfileno nvarchar(255),
    users nvarchar(255),
    title nvarchar(255),
    dgroup nvarchar(255),
    item nvarchar(255),
    unitqty float,
    description nvarchar(255),
    unitprice nvarchar(255),
    tax nvarchar(255),
    incometype nvarchar(255),
    groupname nvarchar(255),
    amount float,
    officer nvarchar(255),
    subtotal nvarchar(255),
    totalvat nvarchar(255),
    amountinwords nvarchar(255),
    invoicenote nvarchar(255),
    previousbalance nvarchar(255),
    invoiceno nvarchar(255),
    companyname nvarchar(255),
    companyaddress nvarchar(255),
    clientname nvarchar(255),
    clientaddress nvarchar(255),
    unittotal nvarchar(255),
    vat nvarchar(255),
    name nvarchar(255),
    type nvarchar(255),
    picture nvarchar(255),
    othernote nvarchar(255),
    tin nvarchar(255),
    bankinfo nvarchar(255),
    type2 nvarchar(255),
    ddate nvarchar(255),
    end_sales nvarchar(255),
    description2 nvarchar(255),
    sales_expenses nvarchar(255),
    expenseid nvarchar(255),
    expense_amount nvarchar(255),
    total_qty nvarchar(255),
    totalpayable nvarchar(255),
    totalpaid nvarchar(255),
    balance nvarchar(255),
    expiry_date nvarchar(255),
    note nvarchar(255),
    start_date nvarchar(255),
    client_name nvarchar(255),
    time_in nvarchar(255),
    time_out nvarchar(255),
    time_out_date nvarchar(255),
    internet nvarchar(255)
)
GO
CREATE TABLE arcadia_acct_invoice3_reprint (
    sn int IDENTITY(1,1),
    printer_status nvarchar(255),
    printer nvarchar(255),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    expensenumber nvarchar(255),
    inventory nvarchar(255),
    forload nvarchar(255),
    mainsn2 nvarchar(255),
    mainsn nvarchar(255),
    withholding nvarchar(255),
    contactperson nvarchar(255),
    picturecode nvarchar(255),
    otherinvoicenumber nvarchar(255),
    incomedescription nvarchar(255),
    dmonth nvarchar(255),
    dyear nvarchar(255),
    incomeaccount nvarchar(255),
    account_type nvarchar(255),
    account_description nvarchar(255),
    account_no nvarchar(255),
    status nvarchar(255),
    last_item nvarchar(255),
    last_title nvarchar(255),
    last_dgroup nvarchar(255),
    clientcode nvarchar(255),
    expatriates nvarchar(255),
    nationality nvarchar(255),
    subfileno nvarchar(255),
    users nvarchar(255),
    title nvarchar(255),
    dgroup nvarchar(255),
    item nvarchar(255),
    unitqty float,
    description nvarchar(255),
    unitprice nvarchar(255),
    tax nvarchar(255),
    incometype nvarchar(255),
    groupname nvarchar(255),
    amount float,
    officer nvarchar(255),
    subtotal nvarchar(255),
    totalvat nvarchar(255),
    amountinwords nvarchar(255),
    invoicenote nvarchar(255),
    previousbalance nvarchar(255),
    invoiceno nvarchar(255),
    companyname nvarchar(255),
    companyaddress nvarchar(255),
    clientname nvarchar(255),
    clientaddress nvarchar(255),
    unittotal nvarchar(255),
    vat nvarchar(255),
    name nvarchar(255),
    type nvarchar(255),
    picture nvarchar(255),
    othernote nvarchar(255),
    tin nvarchar(255),
    bankinfo nvarchar(255),
    type2 nvarchar(255),
    ddate nvarchar(255),
    end_sales nvarchar(255),
    description2 nvarchar(255),
    sales_expenses nvarchar(255),
    expenseid nvarchar(255),
    expense_amount nvarchar(255),
    total_qty nvarchar(255),
    totalpayable nvarchar(255),
    totalpaid nvarchar(255),
    balance nvarchar(255),
    expiry_date nvarchar(255),
    note nvarchar(255),
    start_date nvarchar(255),
    client_name nvarchar(255),
    time_in nvarchar(255),
    time_out nvarchar(255),
    time_out_date nvarchar(255),
    internet nvarchar(255)
)
GO
CREATE TABLE arcadia_acct_invoice3_deleted (
    sn int IDENTITY(1,1),
    printer_status nvarchar(255),
    printer nvarchar(255),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    expensenumber nvarchar(255),
    inventory nvarchar(255),
    forload nvarchar(255),
    mainsn2 nvarchar(255),
    mainsn nvarchar(255),
    withholding nvarchar(255),
    contactperson nvarchar(255),
    picturecode nvarchar(255),
    otherinvoicenumber nvarchar(255),
    incomedescription nvarchar(255),
    dmonth nvarchar(255),
    dyear nvarchar(255),
    incomeaccount nvarchar(255),
    account_type nvarchar(255),
    account_description nvarchar(255),
    account_no nvarchar(255),
    status nvarchar(255),
    last_item nvarchar(255),
    last_title nvarchar(255),
    last_dgroup nvarchar(255),
    clientcode nvarchar(255),
    expatriates nvarchar(255),
    nationality nvarchar(255),
    subfileno nvarchar(255),
    users nvarchar(255),
    title nvarchar(255),
    dgroup nvarchar(255),
    item nvarchar(255),
    unitqty float,
    description nvarchar(255),
    unitprice nvarchar(255),
    tax nvarchar(255),
    incometype nvarchar(255),
    groupname nvarchar(255),
    amount float,
    officer nvarchar(255),
    subtotal nvarchar(255),
    totalvat nvarchar(255),
    amountinwords nvarchar(255),
    invoicenote nvarchar(255),
    previousbalance nvarchar(255),
    invoiceno nvarchar(255),
    companyname nvarchar(255),
    companyaddress nvarchar(255),
    clientname nvarchar(255),
    clientaddress nvarchar(255),
    unittotal nvarchar(255),
    vat nvarchar(255),
    name nvarchar(255),
    type nvarchar(255),
    picture nvarchar(255),
    othernote nvarchar(255),
    tin nvarchar(255),
    bankinfo nvarchar(255),
    type2 nvarchar(255),
    ddate nvarchar(255),
    end_sales nvarchar(255),
    description2 nvarchar(255),
    sales_expenses nvarchar(255),
    expenseid nvarchar(255),
    expense_amount nvarchar(255),
    total_qty nvarchar(255),
    totalpayable nvarchar(255),
    totalpaid nvarchar(255),
    balance nvarchar(255),
    expiry_date nvarchar(255),
    note nvarchar(255),
    start_date nvarchar(255),
    client_name nvarchar(255),
    time_in nvarchar(255),
    time_out nvarchar(255),
    time_out_date nvarchar(255),
    internet nvarchar(255)
)
GO
-- Stock lines and deleted stock lines share one column list.
CREATE TABLE arcadia_acct_invoice3_stock (
    sn int IDENTITY(1,1),
    companyx nvarchar(255),
    companyxid nvarchar(255),
    companyxgroup nvarchar(255),
    costing nvarchar(255),
    expensenumber nvarchar(255),
    inventory nvarchar(255),
    forload nvarchar(255),
    mainsn2 nvarchar(255),
    mainsn nvarchar(255),
    withholding nvarchar(255),
    contactperson nvarchar(255),
    picturecode nvarchar(255),
    otherinvoicenumber nvarchar(255),
    incomedescription nvarchar(255),
    dmonth nvarchar(255),
    dyear nvarchar(255),
    incomeaccount nvarchar(255),
    account_type nvarchar(255),
    account_description nvarchar(255),
    account_no nvarchar(255),
    status nvarchar(255),
    last_item nvarchar(255),
    last_title nvarchar(255),
    last_dgroup nvarchar(255),
    clientcode nvarchar(255),
    expatriates nvarchar(255),
    nationality nvarchar(255),
    subfileno nvarchar(255),
    users nvarchar(255),
    title nvarchar(255),
    dgroup nvarchar(255),
    item nvarchar(255),
    unitqty float,
    description nvarchar(255),
    unitprice nvarchar(255),
    tax nvarchar(255),
    incometype nvarchar(255),
    groupname nvarchar(255),
    amount float,
    officer nvarchar(255),
    subtotal nvarchar(255),
    totalvat nvarchar(255),
    amountinwords nvarchar(255),
    invoicenote nvarchar(255),
    previousbalance nvarchar(255),
    invoiceno nvarchar(255),
    CompanyName nvarchar(255),
    companyaddress nvarchar(255),
    clientname nvarchar(255),
    clientaddress nvarchar(255),
    unittotal nvarchar(255),
    vat nvarchar(255),
    Name nvarchar(255),
    Type nvarchar(255),
    picture nvarchar(255),
    othernote nvarchar(255),
    tin nvarchar(255),
    bankinfo nvarchar(255),
    type2 nvarchar(255),
    ddate nvarchar(255),
    description2 nvarchar(255),
    expense_number nvarchar(255),
    expense_amount nvarchar(255),
    total_qty nvarchar(255),
    expiry_date nvarchar(255),
    expiry nvarchar(255),
    totalpayable nvarchar(255),
    totalpaid nvarchar(255),
    balance nvarchar(255),
    barcode nvarchar(255),
    internet nvarchar(255)
)
GO
CREATE TABLE arcadia_acct_invoice3_stock_deleted (
    sn int IDENTITY(1,1),
    companyx nvarchar(255),
    companyxid nvarchar(255),
    companyxgroup nvarchar(255),
    costing nvarchar(255),
    expensenumber nvarchar(255),
    inventory nvarchar(255),
    forload nvarchar(255),
    mainsn2 nvarchar(255),
    mainsn nvarchar(255),
    withholding nvarchar(255),
    contactperson nvarchar(255),
    picturecode nvarchar(255),
    otherinvoicenumber nvarchar(255),
    incomedescription nvarchar(255),
    dmonth nvarchar(255),
    dyear nvarchar(255),
    incomeaccount nvarchar(255),
    account_type nvarchar(255),
    account_description nvarchar(255),
    account_no nvarchar(255),
    status nvarchar(255),
    last_item nvarchar(255),
    last_title nvarchar(255),
    last_dgroup nvarchar(255),
    clientcode nvarchar(255),
    expatriates nvarchar(255),
    nationality nvarchar(255),
    subfileno nvarchar(255),
    users nvarchar(255),
    title nvarchar(255),
    dgroup nvarchar(255),
    item nvarchar(255),
    unitqty float,
    description nvarchar(255),
    unitprice nvarchar(255),
    tax nvarchar(255),
    incometype nvarchar(255),
    groupname nvarchar(255),
    amount float,
    officer nvarchar(255),
    subtotal nvarchar(255),
    totalvat nvarchar(255),
    amountinwords nvarchar(255),
    invoicenote nvarchar(255),
    previousbalance nvarchar(255),
    invoiceno nvarchar(255),
    CompanyName nvarchar(255),
    companyaddress nvarchar(255),
    clientname nvarchar(255),
    clientaddress nvarchar(255),
    unittotal nvarchar(255),
    vat nvarchar(255),
    Name nvarchar(255),
    Type nvarchar(255),
    picture nvarchar(255),
    othernote nvarchar(255),
    tin nvarchar(255),
    bankinfo nvarchar(255),
    type2 nvarchar(255),
    ddate nvarchar(255),
    description2 nvarchar(255),
    expense_number nvarchar(255),
    expense_amount nvarchar(255),
    total_qty nvarchar(255),
    expiry_date nvarchar(255),
    expiry nvarchar(255),
    totalpayable nvarchar(255),
    totalpaid nvarchar(255),
    balance nvarchar(255),
    barcode nvarchar(255),
    internet nvarchar(255)
)
GO
-- Print staging table read by the report pos_invoice_main_80.
CREATE TABLE arcadia_acct_invoice1 (
    ddate nvarchar(255),
    cal1 float,
    cal2 float,
    total_qty nvarchar(255),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    inventory nvarchar(255),
    mainsn2 nvarchar(255),
    mainsn nvarchar(255),
    contactperson nvarchar(255),
    incomedescription nvarchar(255),
    description2 nvarchar(255),
    otherinvoicenumber nvarchar(255),
    incomeaccount nvarchar(255),
    account_type nvarchar(255),
    account_description nvarchar(255),
    account_no nvarchar(255),
    balance nvarchar(255),
    expatriates nvarchar(255),
    subfileno nvarchar(255),
    last_item nvarchar(255),
    last_title nvarchar(255),
    last_dgroup nvarchar(255),
    clientcode nvarchar(255),
    users nvarchar(255),
    dgroup nvarchar(255),
    title nvarchar(255),
    type2 nvarchar(255),
    item nvarchar(255),
    unitqty float,
    description nvarchar(255),
    unitprice nvarchar(255),
    tax nvarchar(255),
    incometype nvarchar(255),
    groupname nvarchar(255),
    amount float,
    end_sales nvarchar(255),
    officer nvarchar(255),
    subtotal nvarchar(255),
    totalvat nvarchar(255),
    totalpayable nvarchar(255),
    amountinwords nvarchar(255),
    invoicenote nvarchar(255),
    previousbalance nvarchar(255),
    invoiceno nvarchar(255),
    companyname nvarchar(255),
    companyaddress nvarchar(255),
    clientname nvarchar(255),
    clientaddress nvarchar(255),
    unittotal nvarchar(255),
    vat nvarchar(255),
    type nvarchar(255),
    picture nvarchar(255),
    othernote nvarchar(255),
    tin nvarchar(255),
    bankinfo nvarchar(255),
    company_telephone nvarchar(255)
)
GO
CREATE TABLE arcadia_acct_invoice3_mailer (
    sn int IDENTITY(1,1),
    companyxid nvarchar(255),
    description2 nvarchar(max),
    email_status nvarchar(255),
    printer_status nvarchar(255)
)
GO
CREATE TABLE account_generaljournal (
    sn int IDENTITY(1,1),
    download_sn nvarchar(255),
    companyxid nvarchar(255),
    companyx nvarchar(255),
    companyxgroup nvarchar(255),
    what nvarchar(255),
    companyname nvarchar(255),
    codetype2 nvarchar(255),
    journaldescription nvarchar(255),
    reverse nvarchar(255),
    debit float,
    credit float,
    amount float,
    glcode nvarchar(255),
    glcode2 nvarchar(255),
    accountid nvarchar(255),
    accounttype nvarchar(255),
    description nvarchar(255),
    type nvarchar(255),
    type2 nvarchar(255),
    codetype nvarchar(255),
    code nvarchar(255),
    monthno nvarchar(255),
    dyear nvarchar(255),
    ddate nvarchar(255),
    internet nvarchar(255)
)
GO
-- =====================================================================================
-- Local stored procedures
-- =====================================================================================

-- Upload Transactions (deleted sales): claim, select, mark.
CREATE PROCEDURE fileupload_UpdateArcadiaAcctInvoice3DeletedInternet @ucn nvarchar(255), @companyxid nvarchar(255) AS
update arcadia_acct_invoice3_deleted set internet = @ucn where companyxid = @companyxid and (internet = 'update' or internet is null);
GO
CREATE PROCEDURE fileupload_SelectArcadiaAcctInvoice3Deleted @companyxid nvarchar(255), @ucn nvarchar(255) AS
select * from arcadia_acct_invoice3_deleted where companyxid = @companyxid and internet = @ucn order by sn;
GO
CREATE PROCEDURE fileupload_second_UpdateArcadiaAcctInvoice3DeletedInternet @companyxid nvarchar(255), @ucn nvarchar(255) AS
update arcadia_acct_invoice3_deleted set internet = 'done' where companyxid = @companyxid and internet = @ucn;
GO

-- Price Upload: the company's items whose price changed here and has not been sent yet.
CREATE PROCEDURE GetUpdatedPrices @companyxid nvarchar(255) AS
select sn, description2, price, costprice from payroll_accountchart_accountid where companyxid = @companyxid and pricechange = 'update' order by sn;
GO
-- Price Upload: the item's price change is sent (stamped with this terminal's code).
CREATE PROCEDURE fileupload_UpdatePrice_inhouse @ucn nvarchar(255), @companyxid nvarchar(255), @description2 nvarchar(255) AS
update payroll_accountchart_accountid set pricechange = @ucn where companyxid = @companyxid and description2 = @description2 and pricechange = 'update';
GO

-- Upload Inventory: claim the company's waiting items.
CREATE PROCEDURE fileupload_UpdatePayrollAccount @ucn nvarchar(255), @companyxid nvarchar(255) AS
update payroll_accountchart_accountid set internet = @ucn where companyxid = @companyxid and (internet = 'update' or internet is null);
GO
-- Upload Inventory: the claimed items, in the column order of the online table.
CREATE PROCEDURE fileupload_SelectPayrollAccount @companyxid nvarchar(255), @ucn nvarchar(255) AS
select * from payroll_accountchart_accountid where companyxid = @companyxid and internet = @ucn order by sn;
GO
-- Upload Inventory: the claimed items are sent.
CREATE PROCEDURE fileupload_UpdateInternetStatus @companyxid nvarchar(255), @ucn nvarchar(255) AS
update payroll_accountchart_accountid set internet = 'done' where companyxid = @companyxid and internet = @ucn;
GO
-- Upload Inventory, last step: fold the staging table into the inventory (a staged item
-- replaces the item of the same company and description2), then keep only the newest row
-- (highest sn) of each item.
CREATE PROCEDURE merge_inventory AS
delete from payroll_accountchart_accountid where exists (select 1 from payroll_accountchart_accountid_merge2 m where m.companyxid = payroll_accountchart_accountid.companyxid and m.description2 = payroll_accountchart_accountid.description2);
insert into payroll_accountchart_accountid (companyxid, companyx, companyxgroup, accountid, description, description2, price, costprice, inventory_qty, inventory_warning_qty, status, email_status, email_date, fileupload1, forload, internet, pricechange) select companyxid, companyx, companyxgroup, accountid, description, description2, price, costprice, inventory_qty, inventory_warning_qty, status, email_status, email_date, fileupload1, forload, internet, pricechange from payroll_accountchart_accountid_merge2 order by sn;
delete from payroll_accountchart_accountid_merge2;
delete from payroll_accountchart_accountid where exists (select 1 from payroll_accountchart_accountid n where n.companyxid = payroll_accountchart_accountid.companyxid and n.description2 = payroll_accountchart_accountid.description2 and n.sn > payroll_accountchart_accountid.sn);
GO

-- First Upload Stock: claim, select (column order of the online table), mark.
CREATE PROCEDURE fileupload_uploadstock @ucn nvarchar(255), @companyxid2 nvarchar(255) AS
update arcadia_acct_invoice3_stock set internet = @ucn where companyxid = @companyxid2 and (internet = 'update' or internet is null);
GO
CREATE PROCEDURE fileupload_select_uploadstock @companyxid nvarchar(255), @ucn nvarchar(255) AS
select * from arcadia_acct_invoice3_stock where companyxid = @companyxid and internet = @ucn order by sn;
GO
CREATE PROCEDURE fileupload_updatestatus_stock @companyxid nvarchar(255), @ucn nvarchar(255) AS
update arcadia_acct_invoice3_stock set internet = 'done' where companyxid = @companyxid and internet = @ucn;
GO

-- First Download Stocks, last step: the stock lines just copied down (their internet holds
-- ' ' + @UCN) add their quantities to the items (as the inline stock download does), then
-- are marked downloaded.
CREATE PROCEDURE fileupload_StockInternet @CompanyXID nvarchar(255), @UCN nvarchar(255) AS
update payroll_accountchart_accountid set inventory_qty = ISNULL(inventory_qty, 0) + (select ISNULL(sum(s.unitqty), 0) from arcadia_acct_invoice3_stock s where s.companyxid = @CompanyXID and s.description2 = payroll_accountchart_accountid.description2 and s.internet LIKE '% ' + @UCN + '%') where companyxid = @CompanyXID and description2 in (select s.description2 from arcadia_acct_invoice3_stock s where s.companyxid = @CompanyXID and s.internet LIKE '% ' + @UCN + '%');
update arcadia_acct_invoice3_stock set internet = 'downloaded' where companyxid = @CompanyXID and internet LIKE '% ' + @UCN + '%';
GO

-- Download Bulk Inventory, last step: the items just copied down (internet holds ' ' + @UCN)
-- replace the older rows of the same items, then are marked downloaded.
CREATE PROCEDURE fileupload_inventoryInternet @CompanyXID nvarchar(255), @UCN nvarchar(255) AS
delete from payroll_accountchart_accountid where companyxid = @CompanyXID and exists (select 1 from payroll_accountchart_accountid n where n.companyxid = @CompanyXID and n.description2 = payroll_accountchart_accountid.description2 and n.sn > payroll_accountchart_accountid.sn and n.internet LIKE '% ' + @UCN + '%');
update payroll_accountchart_accountid set internet = 'downloaded', forload = 'done' where companyxid = @CompanyXID and internet LIKE '% ' + @UCN + '%';
GO

-- Delete Reversed Stock: one downloaded stock deletion of the company.
CREATE PROCEDURE select_delete_stock @companyxidx nvarchar(255) AS
select top 1 * from arcadia_acct_invoice3_stock_deleted where companyxid = @companyxidx and internet = 'downloaded' and mainsn is not null and invoiceno is not null order by sn;
GO
-- Delete Reversed Stock: take the deleted stock lines' quantities back off the items, then
-- remove the lines.
CREATE PROCEDURE delete_stock @companyxidx nvarchar(255), @del_varsn nvarchar(255), @del_varinvoiceno nvarchar(255) AS
update payroll_accountchart_accountid set inventory_qty = ISNULL(inventory_qty, 0) - (select ISNULL(sum(s.unitqty), 0) from arcadia_acct_invoice3_stock s where s.companyxid = @companyxidx and s.mainsn = @del_varsn and s.invoiceno = @del_varinvoiceno and s.description2 = payroll_accountchart_accountid.description2) where companyxid = @companyxidx and description2 in (select s.description2 from arcadia_acct_invoice3_stock s where s.companyxid = @companyxidx and s.mainsn = @del_varsn and s.invoiceno = @del_varinvoiceno);
delete from arcadia_acct_invoice3_stock where companyxid = @companyxidx and mainsn = @del_varsn and invoiceno = @del_varinvoiceno;
GO

-- Delete all records on this system: the synced tables; settings, company details and users stay.
CREATE PROCEDURE delete_all AS
delete from arcadia_acct_invoice3;
delete from arcadia_acct_invoice3_reprint;
delete from arcadia_acct_invoice3_stock;
delete from arcadia_acct_invoice3_deleted;
delete from arcadia_acct_invoice3_stock_deleted;
delete from arcadia_acct_invoice3_mailer;
delete from arcadia_acct_invoice1;
delete from account_generaljournal;
delete from payroll_accountchart_accountid;
delete from payroll_accountchart_accountid_merge2;
GO

-- =====================================================================================
-- Online stored procedures
-- =====================================================================================

-- Upload Inventory, after the bulk copy: @ucn is the uploader's code + 'que_record'; the rows
-- just copied carry internet = the uploader's code. Older rows of the same items go, and the
-- new rows start with no download claim and no price-change mark.
CREATE PROCEDURE proc_updateweb_from_windows_upload @ucn nvarchar(255), @companyxid2 nvarchar(255) AS
delete from payroll_accountchart_accountid where companyxid = @companyxid2 and exists (select 1 from payroll_accountchart_accountid n where n.companyxid = @companyxid2 and n.description2 = payroll_accountchart_accountid.description2 and n.sn > payroll_accountchart_accountid.sn and n.internet + 'que_record' = @ucn);
update payroll_accountchart_accountid set forload = NULL, pricechange = NULL where companyxid = @companyxid2 and internet + 'que_record' = @ucn;
GO

-- Price Upload: set the item's price; pricechange = the sender's code, so every other
-- terminal's Price Download takes it (ucn not yet a word of pricechange).
CREATE PROCEDURE UpdatePrice @Description2 nvarchar(255), @Price nvarchar(255), @Companyxid nvarchar(255), @ucn nvarchar(255) AS
update payroll_accountchart_accountid set price = @Price, pricechange = @ucn where companyxid = @Companyxid and description2 = @Description2;
GO

-- First Download Stocks: find, claim (rows with no internet / rows with internet
-- = @ForGlobalUCN), return the claimed batch, release the claim.
CREATE PROCEDURE fileupload_checkstock @CompanyXID nvarchar(255), @InternetSearch nvarchar(255) AS
select top 1 internet from arcadia_acct_invoice3_stock where companyxid = @CompanyXID and ((' ' + internet + ' ' NOT LIKE '% ' + @InternetSearch + ' %' AND @InternetSearch <> '') OR internet IS NULL) order by sn;
GO
CREATE PROCEDURE fileupload_updatestock @UCN nvarchar(255), @CompanyXID nvarchar(255), @ForGlobalUCN nvarchar(255) AS
update arcadia_acct_invoice3_stock set forload = @UCN, internet = ISNULL(@ForGlobalUCN, '') + ' ' + @UCN where companyxid = @CompanyXID and internet IS NULL;
GO
CREATE PROCEDURE fileupload_updatestock2 @UCN nvarchar(255), @CompanyXID nvarchar(255), @ForGlobalUCN nvarchar(255) AS
update arcadia_acct_invoice3_stock set forload = @UCN, internet = @ForGlobalUCN + ' ' + @UCN where companyxid = @CompanyXID and internet = @ForGlobalUCN;
GO
CREATE PROCEDURE fileupload_Stock_search @CompanyXID nvarchar(255), @UCN nvarchar(255) AS
select * from arcadia_acct_invoice3_stock where companyxid = @CompanyXID and forload = @UCN order by sn;
GO
CREATE PROCEDURE fileupload_StockForLoad @CompanyXID nvarchar(255), @ForLoad nvarchar(255) AS
update arcadia_acct_invoice3_stock set forload = 'done' where companyxid = @CompanyXID and forload = @ForLoad;
GO

-- Download Bulk Inventory: the same four steps on the inventory.
CREATE PROCEDURE fileupload_checkinventory @CompanyXID nvarchar(255), @InternetSearch nvarchar(255) AS
select top 1 internet from payroll_accountchart_accountid where companyxid = @CompanyXID and ((' ' + internet + ' ' NOT LIKE '% ' + @InternetSearch + ' %' AND @InternetSearch <> '') OR internet IS NULL) order by sn;
GO
CREATE PROCEDURE fileupload_updateinventory @UCN nvarchar(255), @CompanyXID nvarchar(255), @ForGlobalUCN nvarchar(255) AS
update payroll_accountchart_accountid set forload = @UCN, internet = ISNULL(@ForGlobalUCN, '') + ' ' + @UCN where companyxid = @CompanyXID and internet IS NULL;
GO
CREATE PROCEDURE fileupload_updateinventory2 @UCN nvarchar(255), @CompanyXID nvarchar(255), @ForGlobalUCN nvarchar(255) AS
update payroll_accountchart_accountid set forload = @UCN, internet = @ForGlobalUCN + ' ' + @UCN where companyxid = @CompanyXID and internet = @ForGlobalUCN;
GO
CREATE PROCEDURE fileupload_inventory_search @CompanyXID nvarchar(255), @UCN nvarchar(255) AS
select * from payroll_accountchart_accountid where companyxid = @CompanyXID and forload = @UCN order by sn;
GO
CREATE PROCEDURE fileupload_inventoryForLoad @CompanyXID nvarchar(255), @ForLoad nvarchar(255) AS
update payroll_accountchart_accountid set forload = 'done' where companyxid = @CompanyXID and forload = @ForLoad;
GO

-- Delete all records on the cloud: the synced tables; settings, company details and users stay.
CREATE PROCEDURE delete_all_online AS
delete from arcadia_acct_invoice3;
delete from arcadia_acct_invoice3_reprint;
delete from arcadia_acct_invoice3_stock;
delete from arcadia_acct_invoice3_deleted;
delete from arcadia_acct_invoice3_stock_deleted;
delete from arcadia_acct_invoice3_mailer;
delete from arcadia_acct_invoice1;
delete from account_generaljournal;
delete from payroll_accountchart_accountid;
delete from payroll_accountchart_accountid_merge2;
GO
