' Declares the per-form state of a Windows Forms form: a large set of private fields, nearly all
' String, with a few Double, Integer, Decimal and Object fields, SQL Server lookup objects, report
' and list view references, and Friend WithEvents controls and BackgroundWorker components. No
' logic runs here; every member is instance storage that any code in the class can share, and
' reference-typed fields stay Nothing until something assigns them. BackgroundWorker raises DoWork
' on a thread-pool thread, while ProgressChanged and RunWorkerCompleted return to the UI thread.
' Any field touched from both sides is therefore shared across threads, and no locking is declared
' for it.
Imports System
Imports System.Net.Mail
Imports System.data
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These two quantities are Double, so they start at 0 rather than Nothing and can hold
    ''' fractions. Equality tests against computed Doubles can miss through rounding: for example,
    ''' 0.1 + 0.2 gives 0.30000000000000004, not 0.3.
    ''' </summary>
    Private _varquantity As Double
    Private _varwarning_qty As Double
    Private _vardescription2 As String
    Private _varemailcontent As String
    Private _sn As String
    Private varemail As String
    Private mail_sn As String
    ''' <summary>
    ''' Each suffixed copy is its own String. Assigning one does not change the others or
    ''' varcompanyxid2, and several suffixes match names of the BackgroundWorker fields below, such
    ''' as change_price and first_stock_upload_bw.
    ''' </summary>
    Private varcompanyxid2_user As String
    Private varcompanyxid2_changeprice1 As String
    Private varcompanyxid2_changeprice2 As String
    Private varcompanyxid2_first_stock_upload As String
    Private varcompanyxid2_first_upload_sales As String
    Private varcompanyxid2_first_download_sales_sub As String
    Private varcompanyxid2_upload_transaction As String
    Private varcompanyxid2_reverse_deleted_stock As String
    Private varcompanyxid2_first_upload_inventory_method As String
    Private varcompanyxid2_bulk_inventory_download_sub As String
    Private varcompanyxid2_first_download_bulk As String
    Private varcompanyxid2_upload_deleted_sales As String
    Private varcompanyxid2_first_stock As String
    Private specificDescription2 As String
    Private specificDescription2x As String
    Private varmail As String
    Private varsnend As String
    Private varpassword As String
    Private varfile As String
    Private varcompanyxid4 As String
    ''' <summary>
    ''' These counters are Double, not Integer. Whole numbers stay exact up to 2^53, but using one
    ''' as a collection index or loop bound of Integer type needs CInt or CLng.
    ''' </summary>
    Private forrecordcount As Double
    Private varsn As String
    Private forloopthrough As Double
    Private x1description2 As String
    Private x2sn2 As String
    Private x1inventory_qty As String
    Private sn2 As String
    Private sn2c As String
    Private cmsnluser As String
    Private cmsnluser2 As String
    Private varinvoiceno2 As String
    Private forbackgroundcheck As String
    Private forcount1 As Double
    Private forcount2 As Double
    Private forpsn As String
    Private pinternet As String
    ''' <summary>
    ''' VB names are case-insensitive, so inside this class the field rnd hides the Visual Basic Rnd
    ''' function. It is Nothing until an instance is assigned, and calling Next before that throws
    ''' NullReferenceException.
    ''' </summary>
    Private rnd As System.Random
    Private varglcode1 As String
    Private snluser As String
    Private varglcode As String
    Private forchecksingleupload As String
    Private ac_sn As String
    Private ac_companyxid As String
    Private ac_companyx As String
    Private ac_companyxgroup As String
    Private ac_access As String
    Private ac_select_company As String
    Private ac_select_user As String
    Private ac_access_type As String
    Private ac_access_level As String
    Private ac_access_code As String
    Private ac_module_name As String
    Private ac_transaction_description As String
    Private ac_transaction_page As String
    Private ac_sub_module As String
    Private forglobalucn As String
    Private local_price As String
    Private local_costprice As String
    Private local_description2 As String
    Private online_price As String
    Private online_costprice As String
    Private cpsn2 As String
    Private internetc As String
    ''' <summary>
    ''' A ListViewItem can belong to one ListView at a time, so adding this same instance to a
    ''' second list throws ArgumentException unless it is removed or cloned first.
    ''' </summary>
    Private rec1 As ListViewItem
    Private varinvoiceno As String
    Private varinternet As String
    Private rr91 As Double
    Private totalpayable As String
    ''' <summary>
    ''' Dim at class level declares a Private field, the same as the Private lines around it; the
    ''' report reference is Nothing until assigned.
    ''' </summary>
    Dim crpt2 As pos_invoice_main_80
    Private invoiceno As String
    Private mytable As Table
    Private account_no As String
    Private varCompanyName As String
    Private firstglobalcount As Double
    Private varaddressb As String
    Private varcompanyxb As String
    Private totalvat As String
    Private companyaddress As String
    Private varphoneb As String
    Private contactperson As String
    Private incomeaccount As String
    Private unittotal As String
    Private othernote As String
    Private total_qty As String
    Private bankinfo As String
    Private companyxid As String
    Private fax As String
    Private mailfrom As String
    Private last_sales_date As String
    Private account_type As String
    Private account_description As String
    Private subtotal As String

    'searchrecord_lookup variable declaration
    Dim connection_lookup As SqlConnection
    ''' <summary>
    ''' The command and reader share connection_lookup. While a SqlDataReader is open, that
    ''' connection is busy, so running another command on it before the reader is closed fails
    ''' unless the connection string enables multiple active result sets.
    ''' </summary>
    Dim recordinsert_lookup As SqlCommand
    Dim searchrecord_lookup As SqlDataReader
    Dim strquery_lookup As String

    ''' <summary>
    ''' In VB a comma list with one trailing As clause gives every name that type, so all of these
    ''' are String and start as Nothing. A new name added anywhere in the class must differ from
    ''' existing ones ignoring case.
    ''' </summary>
    Private otherinvoicenumber, companyx, companyxgroup, accountid,
    glcode, forexpense, accounttype, description,
    accountid2, type3, type4, last_runningbalance_dr,
    last_runningbalance_cr, runningbalance, price,
    lastupdate, inventory_qty, inventory_warning_qty,
    description2, Type, picturecode, raw_name, cooked_qty,
    raw_type, button_id, costprice,
    barcode, expiry_date, start_date, status, users, note, client_name,
    time_in, time_out, time_out_date, fileupload1, internet As String

    'upload_phase2
    Private sn2x As String
    ''' <summary>
    ''' costingx is the only Object field in this group, so it can hold any value, including a boxed
    ''' number, and must be converted before being used as a String. Most of the other x-suffixed
    ''' names match an unsuffixed field declared elsewhere in the class, so the two sets keep
    ''' separate values that must not be mixed up when editing.
    ''' </summary>
    Private costingx As Object
    Private expensenumberx As String
    Private inventoryx As String
    Private forloadx As String
    Private mainsn2x As String
    Private mainsnx As String
    Private withholdingx As String
    Private picturecodex As String
    Private otherinvoicenumberx As String
    Private incomedescriptionx As String
    Private dmonthx As String
    Private dyearx As String
    Private incomeaccountx As String
    Private account_typex As String
    Private account_descriptionx As String
    Private account_nox As String
    Private statusx As String
    Private last_itemx As String
    Private last_titlex As String
    Private last_dgroupx As String
    Private clientcodex As String
    Private expatriatesx As String
    Private nationalityx As String
    Private subfilenox As String
    Private usersx As String
    Private titlex As String
    Private dgroupx As String
    Private itemx As String
    Private unitqtyx As String
    Private descriptionx As String
    Private unitpricex As String
    Private taxx As String
    Private incometypex As String
    Private groupnamex As String
    Private amountx As String
    Private officerx As String
    Private subtotalx As String
    Private totalvatx As String
    Private amountinwordsx As String
    Private invoicenotex As String
    Private previousbalancex As String
    Private invoicenox As String
    Private CompanyNamex As String
    Private companyaddressx As String
    Private clientnamex As String
    Private clientaddressx As String
    Private unittotalx As String
    Private vatx As String
    Private Namex As String
    Private Typex As String
    Private picturex As String
    Private othernotex As String
    Private tinx As String
    Private bankinfox As String
    Private type2x As String
    Private ddatex As String
    Private description2x As String
    Private expense_numberx As String
    Private expense_amountx As String
    Private total_qtyx As String
    Private expiry_datex As String
    Private expiryx As String
    Private totalpayablex As String
    Private totalpaidx As String
    Private balancex As String
    Private barcodex As String
    Private contactpersonx As String
    Private inventory_snl As String
    Private address As String
    Private phone As String
    Private email As String
    Private filelocation As String
    Private service_description As String
    Private company_website As String
    Private thanks_note As String
    Private x As Integer
    'sub_user
    Private access, access_type, transaction_description, transaction_page, sub_module As String
    Private last_module As String
    Private select_company As String
    Private fileno As String
    Private username As String
    Private moudle As String
    Private keyid As String
    Private keyname As String
    Private logintime As String
    Private logouttime As String
    Private ddate As String
    Private Action As String
    'access_module
    Private access_code As String
    ''' <summary>
    ''' Access levels are held as text. If they are ever compared without conversion, ordinal string
    ''' order puts "10" before "9", so numeric comparison needs a parse first.
    ''' </summary>
    Private module_name As String
    Private module_description As String
    Private access_level As String


    Private expensenumber As String
    Private inventory As String
    Private forload As String
    Private mainsn2 As String
    Private mainsn As String
    Private withholding As String
    Private incomedescription As String
    Private dmonth As String
    Private dyear As String
    Private last_item As String
    Private last_title As String
    Private last_dgroup As String
    Private clientcode As String
    Private expatriates As String
    Private nationality As String
    Private subfileno As String
    Private title As String
    Private dgroup As String
    Private item As String
    Private unitqty As String
    Private unitprice As String
    Private tax As String
    Private incometype As String
    Private groupname As String
    Private amount As String
    Private officer As String

    Private amountinwords As String
    Private invoicenote As String
    Private previousbalance As String

    Private clientname As String
    Private clientaddress As String
    Private vat As String

    Private picture As String
    Private tin As String
    Private type2 As String
    Private end_sales As String
    Private sales_expenses As String
    Private expenseid As String
    Private expense_amount As String
    Private totalpaid As String
    Private balance As String
    ''' <summary>
    ''' Decimal keeps base-10 values exact, so 0.1 + 0.2 is exactly 0.3 here, unlike the Double
    ''' fields. Combining this total with a Double field needs an explicit conversion in one
    ''' direction or the other.
    ''' </summary>
    Private totalqtyy As Decimal

    Private varprinter_status As String
    Private varprinter As String
    Private varucn As String
    Private varcompanyxid2 As String
    Private varcompanyxid3 As String

    'Changeprice: Declare variable for the changeprice's parimeter
    Private upinv_sn2, upinv_companyx, upinv_companyxgroup As String
    ''' <summary>
    ''' These upinv_ names mostly repeat the comma list of String fields above with a prefix, so the
    ''' two sets can carry different values for the same column-like name at the same time.
    ''' </summary>
    Private upinv_accountid, upinv_glcode, upinv_forexpense, upinv_accounttype As String
    Private upinv_description, upinv_accountid2, upinv_type3, upinv_type4 As String
    Private upinv_last_runningbalance_dr, upinv_last_runningbalance_cr, upinv_runningbalance As String
    Private upinv_price, upinv_lastupdate, upinv_x1inventory_qty, upinv_inventory_warning_qty As String
    Private upinv_x1description2, upinv_Type, upinv_raw_name, upinv_cooked_qty, upinv_raw_type, upinv_button_id As String
    Private upinv_costprice, upinv_barcode, upinv_expiry_date, upinv_start_date, upinv_status As String
    Private upinv_users, upinv_note, upinv_client_name, upinv_time_in, upinv_time_out, upinv_time_out_date, upinv_fileupload1 As String
    Private upinv_picturecode, upinv_companyxid2, upinv_internet As String

    Private inventorycount As Double
    ''' <summary>
    ''' snlclient is an Integer, limited to ±2,147,483,647. VB checks integer overflow by default,
    ''' so incrementing past the maximum throws OverflowException instead of wrapping.
    ''' </summary>
    Private snlclient As Integer
    Private stockcount As Double
    Private reverse As String
    Private reversetype As String
    Private glcode_reverse As String
    Private forcountx As Double
    Private forcountx2 As Double
    Private totalreturned As String
    Private invoiceno_reverse As String
    Private txtredebit As String
    Private txtrecredit As String
    Private reverse_companyx As String
    Private tf As String
    Private forvarcredit As String
    Private forvardebit As String
    Private ddate_reverse As String
    Private forcheckupload As String
    ''' <summary>
    ''' Every trans_ field is a String, including debit, credit, amount and date-like names. Any
    ''' numeric or date value stored here is text and has to be converted before arithmetic or
    ''' comparison.
    ''' </summary>
    Private trans_sn As String
    Private trans_companyxid As String
    Private trans_companyx As String
    Private trans_companyxgroup As String
    Private trans_what As String
    Private trans_companyname As String
    Private trans_codetype2 As String
    Private trans_journaldescription As String
    Private trans_reverse As String
    Private trans_debit As String
    Private trans_credit As String
    Private trans_amount As String
    Private trans_glcode As String
    Private trans_glcode2 As String
    Private trans_accountid As String
    Private trans_accounttype As String
    Private trans_description As String
    Private trans_type As String
    Private trans_type2 As String
    Private trans_codetype As String
    Private trans_code As String
    Private trans_monthno As String
    Private trans_dyear As String
    Private trans_ddate As String
    Private trans_internet As String

    ''' <summary>
    ''' The container holds components created with the form so they can be released together; it is
    ''' Nothing until an instance is assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods in the class attach with Handles clauses. Assigning a new instance
    ''' to one of these fields detaches those handlers from the old object and attaches them to the
    ''' new one.
    ''' </summary>
    Friend WithEvents Button8 As System.Windows.Forms.Button
    ''' <summary>
    ''' A BackgroundWorker runs DoWork off the UI thread. Calling RunWorkerAsync while IsBusy is
    ''' True throws InvalidOperationException, so a worker cannot be started again until its
    ''' RunWorkerCompleted has fired.
    ''' </summary>
    Friend WithEvents change_price As System.ComponentModel.BackgroundWorker
    Friend WithEvents first_upload_inventory_bw As System.ComponentModel.BackgroundWorker
    Friend WithEvents first_download_inventory_bw As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker3 As System.ComponentModel.BackgroundWorker
    Friend WithEvents first_stock_upload_bw As System.ComponentModel.BackgroundWorker
    Friend WithEvents first_stock_download_bw As System.ComponentModel.BackgroundWorker
    Friend WithEvents first_upload_sales_bw As System.ComponentModel.BackgroundWorker
    Friend WithEvents first_download_sales_bw As System.ComponentModel.BackgroundWorker
    Friend WithEvents Button9 As System.Windows.Forms.Button
    ''' <summary>
    ''' Hiding this panel hides every control inside it. Their own Visible settings are kept but
    ''' read as False while the panel is hidden.
    ''' </summary>
    Friend WithEvents advanced_settings_panel As System.Windows.Forms.Panel
    Friend WithEvents Label23 As System.Windows.Forms.Label
    ''' <summary>
    ''' CheckedChanged fires when Checked is set in code as well as when a user clicks. Each box
    ''' starts unchecked unless something sets it.
    ''' </summary>
    Friend WithEvents Check_download_sales As System.Windows.Forms.CheckBox
    Friend WithEvents Check_upload_sales As System.Windows.Forms.CheckBox
    Friend WithEvents check_download_stock As System.Windows.Forms.CheckBox
    Friend WithEvents Check_upload_stock As System.Windows.Forms.CheckBox
    Friend WithEvents reverse_transaction As System.Windows.Forms.CheckBox
    Friend WithEvents transactions As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' CancelAsync throws InvalidOperationException unless WorkerSupportsCancellation is True. Even
    ''' then, it only sets CancellationPending, which DoWork has to poll itself.
    ''' </summary>
    Friend WithEvents bgw_upload_transactions As System.ComponentModel.BackgroundWorker
    Friend WithEvents reversed_transaction_chk As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' ReportProgress throws InvalidOperationException unless WorkerReportsProgress is True on the
    ''' worker that calls it.
    ''' </summary>
    Friend WithEvents bgw_reverse As System.ComponentModel.BackgroundWorker
    Friend WithEvents first_download_inventory_2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents main_reverse_deleted_transaction As System.ComponentModel.BackgroundWorker
    Friend WithEvents first_inventory_upload As System.ComponentModel.BackgroundWorker
    Friend WithEvents stock_reverse As System.ComponentModel.BackgroundWorker
    Friend WithEvents bg_download_deleted_sales As System.ComponentModel.BackgroundWorker
    Friend WithEvents bg_upload_deleted_stock As System.ComponentModel.BackgroundWorker
    Friend WithEvents bg_download_deleted_stock As System.ComponentModel.BackgroundWorker
    Friend WithEvents upload_inventory_new As System.ComponentModel.BackgroundWorker
    Friend WithEvents bgw_download_transaction As System.ComponentModel.BackgroundWorker
    Friend WithEvents reverse_sales As System.Windows.Forms.CheckBox
    Friend WithEvents delete_stock As System.ComponentModel.BackgroundWorker
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents bg_low_stock As System.ComponentModel.BackgroundWorker
    Friend WithEvents check_low_stock As System.Windows.Forms.CheckBox
    Friend WithEvents download_inventory_new As System.ComponentModel.BackgroundWorker
    Friend WithEvents chprice As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Radio buttons that share a parent container are mutually exclusive, so checking one of these
    ''' two unchecks the other and fires CheckedChanged on both.
    ''' </summary>
    Friend WithEvents btn_bulk_download_inventory As System.Windows.Forms.RadioButton
    Friend WithEvents btn_download_inventory As System.Windows.Forms.RadioButton
    Friend WithEvents bgw_bulk_inventory_download_sub As System.ComponentModel.BackgroundWorker
    Friend WithEvents chprice2 As System.Windows.Forms.CheckBox
    Friend WithEvents change_price2 As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' The companyxid3 TextBox is a different member from the String field varcompanyxid3 and from
    ''' companyxid. Reading its Text from a worker's DoWork is a cross-thread control access, which
    ''' raises InvalidOperationException when running under the debugger.
    ''' </summary>
    Friend WithEvents companyxid3 As System.Windows.Forms.TextBox

End Class
