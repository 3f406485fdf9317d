Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.user_name = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.password = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.counter = New System.Windows.Forms.Label()
        Me.notifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.txtinventory_upload = New System.Windows.Forms.Label()
        Me.amountword = New System.Windows.Forms.TextBox()
        Me.firstname = New System.Windows.Forms.TextBox()
        Me.previousbal = New System.Windows.Forms.TextBox()
        Me.invoicebalance = New System.Windows.Forms.TextBox()
        Me.telephone = New System.Windows.Forms.TextBox()
        Me.discount = New System.Windows.Forms.TextBox()
        Me.ppayment = New System.Windows.Forms.TextBox()
        Me.account_no2 = New System.Windows.Forms.TextBox()
        Me.cusname = New System.Windows.Forms.TextBox()
        Me.total = New System.Windows.Forms.TextBox()
        Me.clientfileno = New System.Windows.Forms.TextBox()
        Me.total6 = New System.Windows.Forms.TextBox()
        Me.account_description2 = New System.Windows.Forms.TextBox()
        Me.account_type2 = New System.Windows.Forms.TextBox()
        Me.acct_no = New System.Windows.Forms.TextBox()
        Me.acct_description = New System.Windows.Forms.TextBox()
        Me.acct_type = New System.Windows.Forms.TextBox()
        Me.txtunsaved = New System.Windows.Forms.TextBox()
        Me.currentyear = New System.Windows.Forms.TextBox()
        Me.currentperiod = New System.Windows.Forms.TextBox()
        Me.generaljournal = New System.Windows.Forms.TextBox()
        Me.total4 = New System.Windows.Forms.TextBox()
        Me.forvar7 = New System.Windows.Forms.TextBox()
        Me.txtunsaved2 = New System.Windows.Forms.TextBox()
        Me.pstatus = New System.Windows.Forms.TextBox()
        Me.expdate = New System.Windows.Forms.TextBox()
        Me.total5 = New System.Windows.Forms.TextBox()
        Me.issuedate = New System.Windows.Forms.DateTimePicker()
        Me.exp = New System.Windows.Forms.TextBox()
        Me.forunittotal = New System.Windows.Forms.TextBox()
        Me.grossincome = New System.Windows.Forms.TextBox()
        Me.unsaved = New System.Windows.Forms.TextBox()
        Me.unsaved2 = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.label_sales = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.expno = New System.Windows.Forms.TextBox()
        Me.pause = New System.Windows.Forms.TextBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.errorcode = New System.Windows.Forms.TextBox()
        Me.label_delete = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.user_password = New System.Windows.Forms.TextBox()
        Me.fordate = New System.Windows.Forms.CheckBox()
        Me.date2 = New System.Windows.Forms.DateTimePicker()
        Me.date1 = New System.Windows.Forms.DateTimePicker()
        Me.periodname = New System.Windows.Forms.TextBox()
        Me.periodof = New System.Windows.Forms.TextBox()
        Me.Refreshing_Stocklist = New System.ComponentModel.BackgroundWorker()
        Me.refresh_saleslist = New System.ComponentModel.BackgroundWorker()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.download_sales = New System.ComponentModel.BackgroundWorker()
        Me.txt_download_sales = New System.Windows.Forms.Label()
        Me.download_inventory = New System.ComponentModel.BackgroundWorker()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteAllSalesRecordOnThisPCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteAllStocksOnThePCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteAllInventoryOnThisPCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetFileControlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteOtherUpdatesExceptServerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteOtherOnlineStocksUpdatesExceptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteOtherSalesUpdatesExceptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.except = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowSetFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteEntireRecordOnThisSystemToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.companyxid2 = New System.Windows.Forms.TextBox()
        Me.companyxid4 = New System.Windows.Forms.ComboBox()
        Me.new_records = New System.Windows.Forms.CheckBox()
        Me.companyxid3 = New System.Windows.Forms.TextBox()
        Me.ucn = New System.Windows.Forms.TextBox()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.password_panel = New System.Windows.Forms.Panel()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.master_password = New System.Windows.Forms.TextBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.txtpassword = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.check_upload_inventory = New System.Windows.Forms.CheckBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.set_file = New System.Windows.Forms.Panel()
        Me.chprice2 = New System.Windows.Forms.CheckBox()
        Me.chprice = New System.Windows.Forms.CheckBox()
        Me.check_low_stock = New System.Windows.Forms.CheckBox()
        Me.PrintSavedItems = New System.Windows.Forms.CheckBox()
        Me.btn_user_download = New System.Windows.Forms.CheckBox()
        Me.btn_user_upload = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Check_Ecommerce = New System.Windows.Forms.CheckBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.advanced_settings_panel = New System.Windows.Forms.Panel()
        Me.btn_bulk_download_inventory = New System.Windows.Forms.RadioButton()
        Me.btn_download_inventory = New System.Windows.Forms.RadioButton()
        Me.reverse_sales = New System.Windows.Forms.CheckBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.reverse_transaction = New System.Windows.Forms.CheckBox()
        Me.reversed_transaction_chk = New System.Windows.Forms.CheckBox()
        Me.Check_download_sales = New System.Windows.Forms.CheckBox()
        Me.transactions = New System.Windows.Forms.CheckBox()
        Me.Check_upload_sales = New System.Windows.Forms.CheckBox()
        Me.check_download_stock = New System.Windows.Forms.CheckBox()
        Me.Check_upload_stock = New System.Windows.Forms.CheckBox()
        Me.upload_company_info = New System.Windows.Forms.CheckBox()
        Me.txtcompanyinfo = New System.Windows.Forms.Label()
        Me.real_sales_download = New System.Windows.Forms.Label()
        Me.real_inventory_download = New System.Windows.Forms.Label()
        Me.txtsalesupload = New System.Windows.Forms.Label()
        Me.txtsalesdownload = New System.Windows.Forms.Label()
        Me.purchases_upload = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.purchases_download = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.real_inventory_upload = New System.Windows.Forms.Label()
        Me.txtsales_download = New System.Windows.Forms.Label()
        Me.txtinventory_download = New System.Windows.Forms.Label()
        Me.txtsales_upload = New System.Windows.Forms.Label()
        Me.warning_panel = New System.Windows.Forms.Panel()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.type4x = New System.Windows.Forms.TextBox()
        Me.type3x = New System.Windows.Forms.TextBox()
        Me.forexpensex = New System.Windows.Forms.TextBox()
        Me.foraccounttype = New System.Windows.Forms.TextBox()
        Me.stu3x = New System.Windows.Forms.TextBox()
        Me.accountidx = New System.Windows.Forms.TextBox()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.autoid = New System.Windows.Forms.CheckBox()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.upload_new_stock = New System.ComponentModel.BackgroundWorker()
        Me.download_new_stock = New System.ComponentModel.BackgroundWorker()
        Me.Upload_sales = New System.ComponentModel.BackgroundWorker()
        Me.Upload_ecommerce = New System.ComponentModel.BackgroundWorker()
        Me.upload_inventory_summary = New System.ComponentModel.BackgroundWorker()
        Me.Client_upload = New System.ComponentModel.BackgroundWorker()
        Me.Client_download = New System.ComponentModel.BackgroundWorker()
        Me.Upload_user = New System.ComponentModel.BackgroundWorker()
        Me.Download_user = New System.ComponentModel.BackgroundWorker()
        Me.glcode_update = New System.ComponentModel.BackgroundWorker()
        Me.warning_qty = New System.ComponentModel.BackgroundWorker()
        Me.company_info_upload = New System.ComponentModel.BackgroundWorker()
        Me.company_info_download = New System.ComponentModel.BackgroundWorker()
        Me.printsave_backgroundworker = New System.ComponentModel.BackgroundWorker()
        Me.printsave_reprint_backgroundworker = New System.ComponentModel.BackgroundWorker()
        Me.printer = New System.ComponentModel.BackgroundWorker()
        Me.change_price = New System.ComponentModel.BackgroundWorker()
        Me.first_upload_inventory_bw = New System.ComponentModel.BackgroundWorker()
        Me.first_download_inventory_bw = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker3 = New System.ComponentModel.BackgroundWorker()
        Me.first_stock_upload_bw = New System.ComponentModel.BackgroundWorker()
        Me.first_stock_download_bw = New System.ComponentModel.BackgroundWorker()
        Me.first_upload_sales_bw = New System.ComponentModel.BackgroundWorker()
        Me.first_download_sales_bw = New System.ComponentModel.BackgroundWorker()
        Me.bgw_upload_transactions = New System.ComponentModel.BackgroundWorker()
        Me.bgw_reverse = New System.ComponentModel.BackgroundWorker()
        Me.first_download_inventory_2 = New System.ComponentModel.BackgroundWorker()
        Me.main_reverse_deleted_transaction = New System.ComponentModel.BackgroundWorker()
        Me.first_inventory_upload = New System.ComponentModel.BackgroundWorker()
        Me.stock_reverse = New System.ComponentModel.BackgroundWorker()
        Me.bg_download_deleted_sales = New System.ComponentModel.BackgroundWorker()
        Me.bg_upload_deleted_stock = New System.ComponentModel.BackgroundWorker()
        Me.bg_download_deleted_stock = New System.ComponentModel.BackgroundWorker()
        Me.upload_inventory_new = New System.ComponentModel.BackgroundWorker()
        Me.bgw_download_transaction = New System.ComponentModel.BackgroundWorker()
        Me.delete_stock = New System.ComponentModel.BackgroundWorker()
        Me.bg_low_stock = New System.ComponentModel.BackgroundWorker()
        Me.download_inventory_new = New System.ComponentModel.BackgroundWorker()
        Me.bgw_bulk_inventory_download_sub = New System.ComponentModel.BackgroundWorker()
        Me.change_price2 = New System.ComponentModel.BackgroundWorker()
        Me.Panel1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.password_panel.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.set_file.SuspendLayout()
        Me.advanced_settings_panel.SuspendLayout()
        Me.warning_panel.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.SystemColors.Window
        Me.Button1.Location = New System.Drawing.Point(0, 0)
        Me.Button1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(358, 59)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Connect"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(11, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Company ID"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(700, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 25)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "User Name"
        Me.Label2.Visible = False
        '
        'user_name
        '
        Me.user_name.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.user_name.Location = New System.Drawing.Point(553, 129)
        Me.user_name.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.user_name.Name = "user_name"
        Me.user_name.Size = New System.Drawing.Size(35, 45)
        Me.user_name.TabIndex = 3
        Me.user_name.Text = "demo-user-003"
        Me.user_name.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(33, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(98, 25)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Password"
        '
        'password
        '
        Me.password.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.password.Location = New System.Drawing.Point(553, 69)
        Me.password.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.password.Name = "password"
        Me.password.Size = New System.Drawing.Size(40, 45)
        Me.password.TabIndex = 5
        Me.password.Text = "YOUR_PASSWORD"
        Me.password.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(296, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Company ID"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(299, 62)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(118, 17)
        Me.Label5.TabIndex = 747
        Me.Label5.Text = "Main Company ID"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(-72, 118)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(154, 25)
        Me.Label6.TabIndex = 745
        Me.Label6.Text = "Company Name"
        Me.Label6.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(784, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(213, 25)
        Me.Label7.TabIndex = 749
        Me.Label7.Text = "Company Group Name"
        Me.Label7.Visible = False
        '
        'counter
        '
        Me.counter.AutoSize = True
        Me.counter.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.counter.Location = New System.Drawing.Point(1044, 342)
        Me.counter.Name = "counter"
        Me.counter.Size = New System.Drawing.Size(0, 46)
        Me.counter.TabIndex = 750
        '
        'notifyIcon1
        '
        Me.notifyIcon1.Icon = CType(resources.GetObject("notifyIcon1.Icon"), System.Drawing.Icon)
        Me.notifyIcon1.Text = "notifyIcon1"
        Me.notifyIcon1.Visible = True
        '
        'txtinventory_upload
        '
        Me.txtinventory_upload.AutoSize = True
        Me.txtinventory_upload.Location = New System.Drawing.Point(500, 282)
        Me.txtinventory_upload.Name = "txtinventory_upload"
        Me.txtinventory_upload.Size = New System.Drawing.Size(14, 16)
        Me.txtinventory_upload.TabIndex = 751
        Me.txtinventory_upload.Text = "0"
        Me.txtinventory_upload.Visible = False
        '
        'amountword
        '
        Me.amountword.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.amountword.Location = New System.Drawing.Point(-24, 140)
        Me.amountword.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.amountword.Name = "amountword"
        Me.amountword.Size = New System.Drawing.Size(15, 45)
        Me.amountword.TabIndex = 752
        Me.amountword.Visible = False
        '
        'firstname
        '
        Me.firstname.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.firstname.Location = New System.Drawing.Point(-4, 140)
        Me.firstname.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.firstname.Name = "firstname"
        Me.firstname.Size = New System.Drawing.Size(15, 45)
        Me.firstname.TabIndex = 753
        Me.firstname.Visible = False
        '
        'previousbal
        '
        Me.previousbal.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.previousbal.Location = New System.Drawing.Point(76, 140)
        Me.previousbal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.previousbal.Name = "previousbal"
        Me.previousbal.Size = New System.Drawing.Size(15, 45)
        Me.previousbal.TabIndex = 757
        Me.previousbal.Visible = False
        '
        'invoicebalance
        '
        Me.invoicebalance.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.invoicebalance.Location = New System.Drawing.Point(56, 140)
        Me.invoicebalance.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.invoicebalance.Name = "invoicebalance"
        Me.invoicebalance.Size = New System.Drawing.Size(15, 45)
        Me.invoicebalance.TabIndex = 756
        Me.invoicebalance.Visible = False
        '
        'telephone
        '
        Me.telephone.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.telephone.Location = New System.Drawing.Point(156, 140)
        Me.telephone.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.telephone.Name = "telephone"
        Me.telephone.Size = New System.Drawing.Size(15, 45)
        Me.telephone.TabIndex = 761
        Me.telephone.Visible = False
        '
        'discount
        '
        Me.discount.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.discount.Location = New System.Drawing.Point(116, 140)
        Me.discount.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.discount.Name = "discount"
        Me.discount.Size = New System.Drawing.Size(15, 45)
        Me.discount.TabIndex = 759
        Me.discount.Visible = False
        '
        'ppayment
        '
        Me.ppayment.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ppayment.Location = New System.Drawing.Point(96, 140)
        Me.ppayment.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ppayment.Name = "ppayment"
        Me.ppayment.Size = New System.Drawing.Size(15, 45)
        Me.ppayment.TabIndex = 758
        Me.ppayment.Visible = False
        '
        'account_no2
        '
        Me.account_no2.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.account_no2.Location = New System.Drawing.Point(-204, 133)
        Me.account_no2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.account_no2.Name = "account_no2"
        Me.account_no2.Size = New System.Drawing.Size(15, 45)
        Me.account_no2.TabIndex = 774
        Me.account_no2.Visible = False
        '
        'cusname
        '
        Me.cusname.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cusname.Location = New System.Drawing.Point(220, 86)
        Me.cusname.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cusname.Name = "cusname"
        Me.cusname.Size = New System.Drawing.Size(15, 45)
        Me.cusname.TabIndex = 773
        Me.cusname.Visible = False
        '
        'total
        '
        Me.total.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.total.Location = New System.Drawing.Point(319, 140)
        Me.total.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.total.Name = "total"
        Me.total.Size = New System.Drawing.Size(15, 45)
        Me.total.TabIndex = 769
        Me.total.Visible = False
        '
        'clientfileno
        '
        Me.clientfileno.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.clientfileno.Location = New System.Drawing.Point(239, 140)
        Me.clientfileno.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.clientfileno.Name = "clientfileno"
        Me.clientfileno.Size = New System.Drawing.Size(15, 45)
        Me.clientfileno.TabIndex = 765
        Me.clientfileno.Visible = False
        '
        'total6
        '
        Me.total6.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.total6.Location = New System.Drawing.Point(-145, 133)
        Me.total6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.total6.Name = "total6"
        Me.total6.Size = New System.Drawing.Size(15, 45)
        Me.total6.TabIndex = 777
        Me.total6.Visible = False
        '
        'account_description2
        '
        Me.account_description2.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.account_description2.Location = New System.Drawing.Point(-164, 133)
        Me.account_description2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.account_description2.Name = "account_description2"
        Me.account_description2.Size = New System.Drawing.Size(15, 45)
        Me.account_description2.TabIndex = 776
        Me.account_description2.Visible = False
        '
        'account_type2
        '
        Me.account_type2.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.account_type2.Location = New System.Drawing.Point(-45, 133)
        Me.account_type2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.account_type2.Name = "account_type2"
        Me.account_type2.Size = New System.Drawing.Size(15, 45)
        Me.account_type2.TabIndex = 781
        Me.account_type2.Visible = False
        '
        'acct_no
        '
        Me.acct_no.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acct_no.Location = New System.Drawing.Point(-65, 133)
        Me.acct_no.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.acct_no.Name = "acct_no"
        Me.acct_no.Size = New System.Drawing.Size(15, 45)
        Me.acct_no.TabIndex = 780
        Me.acct_no.Visible = False
        '
        'acct_description
        '
        Me.acct_description.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acct_description.Location = New System.Drawing.Point(-84, 133)
        Me.acct_description.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.acct_description.Name = "acct_description"
        Me.acct_description.Size = New System.Drawing.Size(15, 45)
        Me.acct_description.TabIndex = 779
        Me.acct_description.Visible = False
        '
        'acct_type
        '
        Me.acct_type.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acct_type.Location = New System.Drawing.Point(-104, 133)
        Me.acct_type.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.acct_type.Name = "acct_type"
        Me.acct_type.Size = New System.Drawing.Size(15, 45)
        Me.acct_type.TabIndex = 778
        Me.acct_type.Visible = False
        '
        'txtunsaved
        '
        Me.txtunsaved.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtunsaved.Location = New System.Drawing.Point(63, 133)
        Me.txtunsaved.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtunsaved.Name = "txtunsaved"
        Me.txtunsaved.Size = New System.Drawing.Size(15, 45)
        Me.txtunsaved.TabIndex = 785
        Me.txtunsaved.Visible = False
        '
        'currentyear
        '
        Me.currentyear.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.currentyear.Location = New System.Drawing.Point(44, 133)
        Me.currentyear.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.currentyear.Name = "currentyear"
        Me.currentyear.Size = New System.Drawing.Size(15, 45)
        Me.currentyear.TabIndex = 784
        Me.currentyear.Visible = False
        '
        'currentperiod
        '
        Me.currentperiod.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.currentperiod.Location = New System.Drawing.Point(24, 133)
        Me.currentperiod.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.currentperiod.Name = "currentperiod"
        Me.currentperiod.Size = New System.Drawing.Size(15, 45)
        Me.currentperiod.TabIndex = 783
        Me.currentperiod.Visible = False
        '
        'generaljournal
        '
        Me.generaljournal.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.generaljournal.Location = New System.Drawing.Point(4, 133)
        Me.generaljournal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.generaljournal.Name = "generaljournal"
        Me.generaljournal.Size = New System.Drawing.Size(15, 45)
        Me.generaljournal.TabIndex = 782
        Me.generaljournal.Visible = False
        '
        'total4
        '
        Me.total4.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.total4.Location = New System.Drawing.Point(159, 133)
        Me.total4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.total4.Name = "total4"
        Me.total4.Size = New System.Drawing.Size(15, 45)
        Me.total4.TabIndex = 789
        Me.total4.Visible = False
        '
        'forvar7
        '
        Me.forvar7.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.forvar7.Location = New System.Drawing.Point(139, 133)
        Me.forvar7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.forvar7.Name = "forvar7"
        Me.forvar7.Size = New System.Drawing.Size(15, 45)
        Me.forvar7.TabIndex = 788
        Me.forvar7.Visible = False
        '
        'txtunsaved2
        '
        Me.txtunsaved2.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtunsaved2.Location = New System.Drawing.Point(119, 133)
        Me.txtunsaved2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtunsaved2.Name = "txtunsaved2"
        Me.txtunsaved2.Size = New System.Drawing.Size(15, 45)
        Me.txtunsaved2.TabIndex = 787
        Me.txtunsaved2.Visible = False
        '
        'pstatus
        '
        Me.pstatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pstatus.Location = New System.Drawing.Point(100, 133)
        Me.pstatus.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.pstatus.Name = "pstatus"
        Me.pstatus.Size = New System.Drawing.Size(15, 45)
        Me.pstatus.TabIndex = 786
        Me.pstatus.Visible = False
        '
        'expdate
        '
        Me.expdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.expdate.Location = New System.Drawing.Point(231, 133)
        Me.expdate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.expdate.Name = "expdate"
        Me.expdate.Size = New System.Drawing.Size(15, 45)
        Me.expdate.TabIndex = 792
        Me.expdate.Visible = False
        '
        'total5
        '
        Me.total5.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.total5.Location = New System.Drawing.Point(192, 133)
        Me.total5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.total5.Name = "total5"
        Me.total5.Size = New System.Drawing.Size(15, 45)
        Me.total5.TabIndex = 790
        Me.total5.Visible = False
        '
        'issuedate
        '
        Me.issuedate.Location = New System.Drawing.Point(873, 566)
        Me.issuedate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.issuedate.Name = "issuedate"
        Me.issuedate.Size = New System.Drawing.Size(179, 22)
        Me.issuedate.TabIndex = 794
        Me.issuedate.Visible = False
        '
        'exp
        '
        Me.exp.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.exp.Location = New System.Drawing.Point(79, 103)
        Me.exp.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.exp.Name = "exp"
        Me.exp.Size = New System.Drawing.Size(15, 45)
        Me.exp.TabIndex = 798
        Me.exp.Visible = False
        '
        'forunittotal
        '
        Me.forunittotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.forunittotal.Location = New System.Drawing.Point(60, 103)
        Me.forunittotal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.forunittotal.Name = "forunittotal"
        Me.forunittotal.Size = New System.Drawing.Size(15, 45)
        Me.forunittotal.TabIndex = 797
        Me.forunittotal.Visible = False
        '
        'grossincome
        '
        Me.grossincome.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grossincome.Location = New System.Drawing.Point(20, 103)
        Me.grossincome.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.grossincome.Name = "grossincome"
        Me.grossincome.Size = New System.Drawing.Size(15, 45)
        Me.grossincome.TabIndex = 795
        Me.grossincome.Visible = False
        '
        'unsaved
        '
        Me.unsaved.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.unsaved.Location = New System.Drawing.Point(179, 103)
        Me.unsaved.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.unsaved.Name = "unsaved"
        Me.unsaved.Size = New System.Drawing.Size(15, 45)
        Me.unsaved.TabIndex = 802
        Me.unsaved.Visible = False
        '
        'unsaved2
        '
        Me.unsaved2.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.unsaved2.Location = New System.Drawing.Point(159, 103)
        Me.unsaved2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.unsaved2.Name = "unsaved2"
        Me.unsaved2.Size = New System.Drawing.Size(15, 45)
        Me.unsaved2.TabIndex = 801
        Me.unsaved2.Visible = False
        '
        'TextBox3
        '
        Me.TextBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox3.Location = New System.Drawing.Point(140, 103)
        Me.TextBox3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(15, 45)
        Me.TextBox3.TabIndex = 800
        Me.TextBox3.Visible = False
        '
        'TextBox4
        '
        Me.TextBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox4.Location = New System.Drawing.Point(120, 103)
        Me.TextBox4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(15, 45)
        Me.TextBox4.TabIndex = 799
        Me.TextBox4.Visible = False
        '
        'label_sales
        '
        Me.label_sales.AutoSize = True
        Me.label_sales.Location = New System.Drawing.Point(135, 0)
        Me.label_sales.Name = "label_sales"
        Me.label_sales.Size = New System.Drawing.Size(14, 16)
        Me.label_sales.TabIndex = 803
        Me.label_sales.Text = "0"
        Me.label_sales.Visible = False
        '
        'Button2
        '
        Me.Button2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button2.Location = New System.Drawing.Point(0, 0)
        Me.Button2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(335, 59)
        Me.Button2.TabIndex = 804
        Me.Button2.Text = "Pause V.5"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'expno
        '
        Me.expno.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.expno.Location = New System.Drawing.Point(251, 133)
        Me.expno.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.expno.Name = "expno"
        Me.expno.Size = New System.Drawing.Size(15, 45)
        Me.expno.TabIndex = 793
        Me.expno.Visible = False
        '
        'pause
        '
        Me.pause.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pause.Location = New System.Drawing.Point(1108, 612)
        Me.pause.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.pause.Name = "pause"
        Me.pause.Size = New System.Drawing.Size(15, 45)
        Me.pause.TabIndex = 805
        Me.pause.Visible = False
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(993, 336)
        Me.Button4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(119, 66)
        Me.Button4.TabIndex = 807
        Me.Button4.Text = "Local Sales"
        Me.Button4.UseVisualStyleBackColor = True
        Me.Button4.Visible = False
        '
        'errorcode
        '
        Me.errorcode.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.errorcode.Location = New System.Drawing.Point(768, 359)
        Me.errorcode.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.errorcode.Name = "errorcode"
        Me.errorcode.Size = New System.Drawing.Size(53, 45)
        Me.errorcode.TabIndex = 808
        Me.errorcode.Visible = False
        '
        'label_delete
        '
        Me.label_delete.AutoSize = True
        Me.label_delete.Location = New System.Drawing.Point(188, 0)
        Me.label_delete.Name = "label_delete"
        Me.label_delete.Size = New System.Drawing.Size(14, 16)
        Me.label_delete.TabIndex = 810
        Me.label_delete.Text = "0"
        Me.label_delete.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(727, 162)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(210, 25)
        Me.Label8.TabIndex = 812
        Me.Label8.Text = "Enter Admin Password"
        Me.Label8.Visible = False
        '
        'user_password
        '
        Me.user_password.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.user_password.Location = New System.Drawing.Point(56, -5)
        Me.user_password.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.user_password.Name = "user_password"
        Me.user_password.Size = New System.Drawing.Size(245, 45)
        Me.user_password.TabIndex = 811
        '
        'fordate
        '
        Me.fordate.AutoSize = True
        Me.fordate.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fordate.ForeColor = System.Drawing.Color.Black
        Me.fordate.Location = New System.Drawing.Point(23, 44)
        Me.fordate.Margin = New System.Windows.Forms.Padding(4)
        Me.fordate.Name = "fordate"
        Me.fordate.Size = New System.Drawing.Size(102, 24)
        Me.fordate.TabIndex = 816
        Me.fordate.Text = "Use Date"
        Me.fordate.UseVisualStyleBackColor = True
        Me.fordate.Visible = False
        '
        'date2
        '
        Me.date2.CalendarFont = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.date2.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.date2.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.date2.Location = New System.Drawing.Point(68, 60)
        Me.date2.Margin = New System.Windows.Forms.Padding(4)
        Me.date2.Name = "date2"
        Me.date2.Size = New System.Drawing.Size(151, 30)
        Me.date2.TabIndex = 815
        Me.date2.Visible = False
        '
        'date1
        '
        Me.date1.CalendarFont = New System.Drawing.Font("Times New Roman", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.date1.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.date1.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.date1.Location = New System.Drawing.Point(23, 70)
        Me.date1.Margin = New System.Windows.Forms.Padding(4)
        Me.date1.Name = "date1"
        Me.date1.Size = New System.Drawing.Size(151, 30)
        Me.date1.TabIndex = 814
        Me.date1.Visible = False
        '
        'periodname
        '
        Me.periodname.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.periodname.Location = New System.Drawing.Point(32, 118)
        Me.periodname.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.periodname.Name = "periodname"
        Me.periodname.Size = New System.Drawing.Size(103, 45)
        Me.periodname.TabIndex = 817
        Me.periodname.Visible = False
        '
        'periodof
        '
        Me.periodof.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.periodof.Location = New System.Drawing.Point(852, 359)
        Me.periodof.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.periodof.Name = "periodof"
        Me.periodof.Size = New System.Drawing.Size(103, 45)
        Me.periodof.TabIndex = 818
        Me.periodof.Visible = False
        '
        'Refreshing_Stocklist
        '
        Me.Refreshing_Stocklist.WorkerReportsProgress = True
        Me.Refreshing_Stocklist.WorkerSupportsCancellation = True
        '
        'refresh_saleslist
        '
        Me.refresh_saleslist.WorkerReportsProgress = True
        Me.refresh_saleslist.WorkerSupportsCancellation = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(9, 62)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(126, 17)
        Me.Label9.TabIndex = 822
        Me.Label9.Text = "UCN (LA_27.3 FN)"
        '
        'download_sales
        '
        Me.download_sales.WorkerReportsProgress = True
        Me.download_sales.WorkerSupportsCancellation = True
        '
        'txt_download_sales
        '
        Me.txt_download_sales.AutoSize = True
        Me.txt_download_sales.Font = New System.Drawing.Font("Microsoft Sans Serif", 48.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_download_sales.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.txt_download_sales.Location = New System.Drawing.Point(964, 453)
        Me.txt_download_sales.Name = "txt_download_sales"
        Me.txt_download_sales.Size = New System.Drawing.Size(83, 91)
        Me.txt_download_sales.TabIndex = 823
        Me.txt_download_sales.Text = "0"
        '
        'download_inventory
        '
        Me.download_inventory.WorkerReportsProgress = True
        Me.download_inventory.WorkerSupportsCancellation = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.SplitContainer1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 540)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(697, 59)
        Me.Panel1.TabIndex = 824
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Button1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.Button2)
        Me.SplitContainer1.Size = New System.Drawing.Size(697, 59)
        Me.SplitContainer1.SplitterDistance = 358
        Me.SplitContainer1.TabIndex = 818
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ToolStrip1)
        Me.Panel2.Controls.Add(Me.MenuStrip1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(697, 80)
        Me.Panel2.TabIndex = 825
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripLabel1, Me.ToolStripSeparator1, Me.ToolStripButton2, Me.ToolStripLabel2, Me.ToolStripSeparator2, Me.ToolStripButton3, Me.ToolStripLabel3, Me.ToolStripSeparator3, Me.ToolStripButton4, Me.ToolStripLabel4, Me.ToolStripSeparator4, Me.ToolStripLabel5})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 26)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(697, 31)
        Me.ToolStrip1.TabIndex = 823
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(29, 28)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(37, 28)
        Me.ToolStripLabel1.Text = "Save"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 31)
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(29, 28)
        Me.ToolStripButton2.Text = "ToolStripButton2"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(133, 28)
        Me.ToolStripLabel2.Text = "Clear Printer History"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 31)
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(29, 28)
        Me.ToolStripButton3.Text = "ToolStripButton3"
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(163, 28)
        Me.ToolStripLabel3.Text = "Enable advanced settings"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 31)
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Size = New System.Drawing.Size(29, 28)
        Me.ToolStripButton4.Text = "ToolStripButton4"
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.ToolStripLabel4.Size = New System.Drawing.Size(34, 28)
        Me.ToolStripLabel4.Text = "WQ"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 31)
        '
        'ToolStripLabel5
        '
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        Me.ToolStripLabel5.Size = New System.Drawing.Size(70, 28)
        Me.ToolStripLabel5.Text = "Minimize"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(5, 1, 0, 1)
        Me.MenuStrip1.Size = New System.Drawing.Size(697, 26)
        Me.MenuStrip1.TabIndex = 824
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteAllSalesRecordOnThisPCToolStripMenuItem, Me.DeleteAllStocksOnThePCToolStripMenuItem, Me.DeleteAllInventoryOnThisPCToolStripMenuItem, Me.SetFileControlToolStripMenuItem, Me.DeleteOtherUpdatesExceptServerToolStripMenuItem, Me.DeleteOtherOnlineStocksUpdatesExceptToolStripMenuItem, Me.DeleteOtherSalesUpdatesExceptToolStripMenuItem, Me.except, Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.ToolStripMenuItem3, Me.ShowSetFileToolStripMenuItem, Me.ExitToolStripMenuItem, Me.DeleteEntireRecordOnThisSystemToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(46, 24)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'DeleteAllSalesRecordOnThisPCToolStripMenuItem
        '
        Me.DeleteAllSalesRecordOnThisPCToolStripMenuItem.Name = "DeleteAllSalesRecordOnThisPCToolStripMenuItem"
        Me.DeleteAllSalesRecordOnThisPCToolStripMenuItem.Size = New System.Drawing.Size(407, 26)
        Me.DeleteAllSalesRecordOnThisPCToolStripMenuItem.Text = "Delete all Sales Record on this PC"
        '
        'DeleteAllStocksOnThePCToolStripMenuItem
        '
        Me.DeleteAllStocksOnThePCToolStripMenuItem.Name = "DeleteAllStocksOnThePCToolStripMenuItem"
        Me.DeleteAllStocksOnThePCToolStripMenuItem.Size = New System.Drawing.Size(407, 26)
        Me.DeleteAllStocksOnThePCToolStripMenuItem.Text = "Delete all Stocks on the PC"
        '
        'DeleteAllInventoryOnThisPCToolStripMenuItem
        '
        Me.DeleteAllInventoryOnThisPCToolStripMenuItem.Name = "DeleteAllInventoryOnThisPCToolStripMenuItem"
        Me.DeleteAllInventoryOnThisPCToolStripMenuItem.Size = New System.Drawing.Size(407, 26)
        Me.DeleteAllInventoryOnThisPCToolStripMenuItem.Text = "Delete all Inventory on this PC"
        '
        'SetFileControlToolStripMenuItem
        '
        Me.SetFileControlToolStripMenuItem.Name = "SetFileControlToolStripMenuItem"
        Me.SetFileControlToolStripMenuItem.Size = New System.Drawing.Size(407, 26)
        Me.SetFileControlToolStripMenuItem.Text = "Set file control"
        '
        'DeleteOtherUpdatesExceptServerToolStripMenuItem
        '
        Me.DeleteOtherUpdatesExceptServerToolStripMenuItem.Name = "DeleteOtherUpdatesExceptServerToolStripMenuItem"
        Me.DeleteOtherUpdatesExceptServerToolStripMenuItem.Size = New System.Drawing.Size(407, 26)
        Me.DeleteOtherUpdatesExceptServerToolStripMenuItem.Text = "Delete other online inventory updates except ?"
        '
        'DeleteOtherOnlineStocksUpdatesExceptToolStripMenuItem
        '
        Me.DeleteOtherOnlineStocksUpdatesExceptToolStripMenuItem.Name = "DeleteOtherOnlineStocksUpdatesExceptToolStripMenuItem"
        Me.DeleteOtherOnlineStocksUpdatesExceptToolStripMenuItem.Size = New System.Drawing.Size(407, 26)
        Me.DeleteOtherOnlineStocksUpdatesExceptToolStripMenuItem.Text = "Delete other online stocks updates except?"
        '
        'DeleteOtherSalesUpdatesExceptToolStripMenuItem
        '
        Me.DeleteOtherSalesUpdatesExceptToolStripMenuItem.Name = "DeleteOtherSalesUpdatesExceptToolStripMenuItem"
        Me.DeleteOtherSalesUpdatesExceptToolStripMenuItem.Size = New System.Drawing.Size(407, 26)
        Me.DeleteOtherSalesUpdatesExceptToolStripMenuItem.Text = "Delete other online sales updates except?"
        '
        'except
        '
        Me.except.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.except.Name = "except"
        Me.except.Size = New System.Drawing.Size(100, 34)
        Me.except.Tag = ""
        Me.except.Text = "Except?"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(407, 26)
        Me.ToolStripMenuItem1.Text = "Delete All User Settings"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(407, 26)
        Me.ToolStripMenuItem2.Text = "Reupload all Company Info"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(407, 26)
        Me.ToolStripMenuItem3.Text = "Reupload all Company Username and Password"
        '
        'ShowSetFileToolStripMenuItem
        '
        Me.ShowSetFileToolStripMenuItem.Name = "ShowSetFileToolStripMenuItem"
        Me.ShowSetFileToolStripMenuItem.Size = New System.Drawing.Size(407, 26)
        Me.ShowSetFileToolStripMenuItem.Text = "Show Set File"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.ForeColor = System.Drawing.Color.Red
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(407, 26)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'DeleteEntireRecordOnThisSystemToolStripMenuItem
        '
        Me.DeleteEntireRecordOnThisSystemToolStripMenuItem.Name = "DeleteEntireRecordOnThisSystemToolStripMenuItem"
        Me.DeleteEntireRecordOnThisSystemToolStripMenuItem.Size = New System.Drawing.Size(407, 26)
        Me.DeleteEntireRecordOnThisSystemToolStripMenuItem.Text = "Delete entire record on this system"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.companyxid2)
        Me.Panel3.Controls.Add(Me.companyxid4)
        Me.Panel3.Controls.Add(Me.new_records)
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.companyxid3)
        Me.Panel3.Controls.Add(Me.ucn)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.Label9)
        Me.Panel3.Controls.Add(Me.Label5)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 80)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(697, 111)
        Me.Panel3.TabIndex = 826
        '
        'companyxid2
        '
        Me.companyxid2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.companyxid2.Location = New System.Drawing.Point(299, 80)
        Me.companyxid2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.companyxid2.Name = "companyxid2"
        Me.companyxid2.Size = New System.Drawing.Size(361, 24)
        Me.companyxid2.TabIndex = 831
        '
        'companyxid4
        '
        Me.companyxid4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.companyxid4.FormattingEnabled = True
        Me.companyxid4.Location = New System.Drawing.Point(15, 28)
        Me.companyxid4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.companyxid4.Name = "companyxid4"
        Me.companyxid4.Size = New System.Drawing.Size(280, 30)
        Me.companyxid4.TabIndex = 830
        '
        'new_records
        '
        Me.new_records.AutoSize = True
        Me.new_records.Location = New System.Drawing.Point(573, 2)
        Me.new_records.Margin = New System.Windows.Forms.Padding(4)
        Me.new_records.Name = "new_records"
        Me.new_records.Size = New System.Drawing.Size(111, 20)
        Me.new_records.TabIndex = 829
        Me.new_records.Text = "New Records"
        Me.new_records.UseVisualStyleBackColor = True
        '
        'companyxid3
        '
        Me.companyxid3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.companyxid3.Location = New System.Drawing.Point(300, 31)
        Me.companyxid3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.companyxid3.Name = "companyxid3"
        Me.companyxid3.Size = New System.Drawing.Size(360, 24)
        Me.companyxid3.TabIndex = 7
        '
        'ucn
        '
        Me.ucn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ucn.Location = New System.Drawing.Point(15, 80)
        Me.ucn.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ucn.Name = "ucn"
        Me.ucn.Size = New System.Drawing.Size(280, 24)
        Me.ucn.TabIndex = 821
        '
        'Panel12
        '
        Me.Panel12.BackColor = System.Drawing.Color.LightSkyBlue
        Me.Panel12.Controls.Add(Me.Button10)
        Me.Panel12.Controls.Add(Me.password_panel)
        Me.Panel12.Controls.Add(Me.Button8)
        Me.Panel12.Controls.Add(Me.Button7)
        Me.Panel12.Controls.Add(Me.txtpassword)
        Me.Panel12.Controls.Add(Me.Label21)
        Me.Panel12.Location = New System.Drawing.Point(4, 14)
        Me.Panel12.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(535, 108)
        Me.Panel12.TabIndex = 829
        Me.Panel12.Visible = False
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(273, 71)
        Me.Button10.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(225, 34)
        Me.Button10.TabIndex = 10
        Me.Button10.Text = "Delete all records on the cloud"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'password_panel
        '
        Me.password_panel.BackColor = System.Drawing.Color.LightSkyBlue
        Me.password_panel.Controls.Add(Me.Button9)
        Me.password_panel.Controls.Add(Me.master_password)
        Me.password_panel.Controls.Add(Me.Label3)
        Me.password_panel.Location = New System.Drawing.Point(141, 4)
        Me.password_panel.Margin = New System.Windows.Forms.Padding(4)
        Me.password_panel.Name = "password_panel"
        Me.password_panel.Size = New System.Drawing.Size(355, 98)
        Me.password_panel.TabIndex = 828
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(251, 54)
        Me.Button9.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(75, 32)
        Me.Button9.TabIndex = 8
        Me.Button9.Text = "login"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'master_password
        '
        Me.master_password.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.master_password.Location = New System.Drawing.Point(143, 23)
        Me.master_password.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.master_password.Name = "master_password"
        Me.master_password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.master_password.Size = New System.Drawing.Size(184, 24)
        Me.master_password.TabIndex = 7
        Me.master_password.Text = "Web Address"
        '
        'Button8
        '
        Me.Button8.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button8.ForeColor = System.Drawing.Color.Red
        Me.Button8.Location = New System.Drawing.Point(491, 2)
        Me.Button8.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(33, 28)
        Me.Button8.TabIndex = 9
        Me.Button8.Text = "X"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(37, 71)
        Me.Button7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(225, 34)
        Me.Button7.TabIndex = 8
        Me.Button7.Text = "Delete all records on this system"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'txtpassword
        '
        Me.txtpassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtpassword.Location = New System.Drawing.Point(37, 34)
        Me.txtpassword.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtpassword.Name = "txtpassword"
        Me.txtpassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtpassword.Size = New System.Drawing.Size(459, 30)
        Me.txtpassword.TabIndex = 7
        Me.txtpassword.Text = "Web Address"
        Me.txtpassword.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(68, 7)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(210, 25)
        Me.Label21.TabIndex = 6
        Me.Label21.Text = "Enter Admin Password"
        '
        'check_upload_inventory
        '
        Me.check_upload_inventory.AutoSize = True
        Me.check_upload_inventory.Location = New System.Drawing.Point(9, 188)
        Me.check_upload_inventory.Margin = New System.Windows.Forms.Padding(4)
        Me.check_upload_inventory.Name = "check_upload_inventory"
        Me.check_upload_inventory.Size = New System.Drawing.Size(131, 20)
        Me.check_upload_inventory.TabIndex = 2
        Me.check_upload_inventory.Text = "Upload Inventory"
        Me.check_upload_inventory.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.date2)
        Me.Panel4.Controls.Add(Me.date1)
        Me.Panel4.Controls.Add(Me.user_password)
        Me.Panel4.Controls.Add(Me.total)
        Me.Panel4.Controls.Add(Me.fordate)
        Me.Panel4.Controls.Add(Me.Label6)
        Me.Panel4.Controls.Add(Me.label_delete)
        Me.Panel4.Controls.Add(Me.periodname)
        Me.Panel4.Controls.Add(Me.clientfileno)
        Me.Panel4.Controls.Add(Me.label_sales)
        Me.Panel4.Controls.Add(Me.unsaved)
        Me.Panel4.Controls.Add(Me.unsaved2)
        Me.Panel4.Controls.Add(Me.TextBox3)
        Me.Panel4.Controls.Add(Me.amountword)
        Me.Panel4.Controls.Add(Me.TextBox4)
        Me.Panel4.Controls.Add(Me.firstname)
        Me.Panel4.Controls.Add(Me.exp)
        Me.Panel4.Controls.Add(Me.forunittotal)
        Me.Panel4.Controls.Add(Me.grossincome)
        Me.Panel4.Controls.Add(Me.invoicebalance)
        Me.Panel4.Controls.Add(Me.telephone)
        Me.Panel4.Controls.Add(Me.previousbal)
        Me.Panel4.Controls.Add(Me.expno)
        Me.Panel4.Controls.Add(Me.ppayment)
        Me.Panel4.Controls.Add(Me.expdate)
        Me.Panel4.Controls.Add(Me.discount)
        Me.Panel4.Controls.Add(Me.total5)
        Me.Panel4.Controls.Add(Me.total4)
        Me.Panel4.Controls.Add(Me.forvar7)
        Me.Panel4.Controls.Add(Me.cusname)
        Me.Panel4.Controls.Add(Me.txtunsaved2)
        Me.Panel4.Controls.Add(Me.account_no2)
        Me.Panel4.Controls.Add(Me.pstatus)
        Me.Panel4.Controls.Add(Me.txtunsaved)
        Me.Panel4.Controls.Add(Me.account_description2)
        Me.Panel4.Controls.Add(Me.currentyear)
        Me.Panel4.Controls.Add(Me.total6)
        Me.Panel4.Controls.Add(Me.currentperiod)
        Me.Panel4.Controls.Add(Me.acct_type)
        Me.Panel4.Controls.Add(Me.generaljournal)
        Me.Panel4.Controls.Add(Me.acct_description)
        Me.Panel4.Controls.Add(Me.account_type2)
        Me.Panel4.Controls.Add(Me.acct_no)
        Me.Panel4.Location = New System.Drawing.Point(247, 23)
        Me.Panel4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(223, 49)
        Me.Panel4.TabIndex = 827
        Me.Panel4.Visible = False
        '
        'Panel5
        '
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel5.Location = New System.Drawing.Point(0, 191)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(43, 349)
        Me.Panel5.TabIndex = 828
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.set_file)
        Me.GroupBox1.Controls.Add(Me.txtcompanyinfo)
        Me.GroupBox1.Controls.Add(Me.real_sales_download)
        Me.GroupBox1.Controls.Add(Me.real_inventory_download)
        Me.GroupBox1.Controls.Add(Me.txtsalesupload)
        Me.GroupBox1.Controls.Add(Me.Panel4)
        Me.GroupBox1.Controls.Add(Me.txtsalesdownload)
        Me.GroupBox1.Controls.Add(Me.password)
        Me.GroupBox1.Controls.Add(Me.purchases_upload)
        Me.GroupBox1.Controls.Add(Me.Label20)
        Me.GroupBox1.Controls.Add(Me.user_name)
        Me.GroupBox1.Controls.Add(Me.purchases_download)
        Me.GroupBox1.Controls.Add(Me.Label22)
        Me.GroupBox1.Controls.Add(Me.real_inventory_upload)
        Me.GroupBox1.Controls.Add(Me.txtsales_download)
        Me.GroupBox1.Controls.Add(Me.txtinventory_download)
        Me.GroupBox1.Controls.Add(Me.txtsales_upload)
        Me.GroupBox1.Controls.Add(Me.warning_panel)
        Me.GroupBox1.Controls.Add(Me.type4x)
        Me.GroupBox1.Controls.Add(Me.type3x)
        Me.GroupBox1.Controls.Add(Me.forexpensex)
        Me.GroupBox1.Controls.Add(Me.foraccounttype)
        Me.GroupBox1.Controls.Add(Me.stu3x)
        Me.GroupBox1.Controls.Add(Me.accountidx)
        Me.GroupBox1.Controls.Add(Me.Panel11)
        Me.GroupBox1.Controls.Add(Me.txtinventory_upload)
        Me.GroupBox1.Controls.Add(Me.Panel10)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupBox1.Size = New System.Drawing.Size(642, 319)
        Me.GroupBox1.TabIndex = 829
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Data Information"
        '
        'set_file
        '
        Me.set_file.Controls.Add(Me.Panel12)
        Me.set_file.Controls.Add(Me.chprice2)
        Me.set_file.Controls.Add(Me.chprice)
        Me.set_file.Controls.Add(Me.check_low_stock)
        Me.set_file.Controls.Add(Me.PrintSavedItems)
        Me.set_file.Controls.Add(Me.btn_user_download)
        Me.set_file.Controls.Add(Me.btn_user_upload)
        Me.set_file.Controls.Add(Me.CheckBox1)
        Me.set_file.Controls.Add(Me.Check_Ecommerce)
        Me.set_file.Controls.Add(Me.Button6)
        Me.set_file.Controls.Add(Me.advanced_settings_panel)
        Me.set_file.Location = New System.Drawing.Point(4, 18)
        Me.set_file.Margin = New System.Windows.Forms.Padding(4)
        Me.set_file.Name = "set_file"
        Me.set_file.Size = New System.Drawing.Size(628, 287)
        Me.set_file.TabIndex = 852
        '
        'chprice2
        '
        Me.chprice2.AutoSize = True
        Me.chprice2.Location = New System.Drawing.Point(504, 260)
        Me.chprice2.Margin = New System.Windows.Forms.Padding(4)
        Me.chprice2.Name = "chprice2"
        Me.chprice2.Size = New System.Drawing.Size(124, 20)
        Me.chprice2.TabIndex = 839
        Me.chprice2.Text = "Price Download"
        Me.chprice2.UseVisualStyleBackColor = True
        '
        'chprice
        '
        Me.chprice.AutoSize = True
        Me.chprice.Location = New System.Drawing.Point(399, 260)
        Me.chprice.Margin = New System.Windows.Forms.Padding(4)
        Me.chprice.Name = "chprice"
        Me.chprice.Size = New System.Drawing.Size(108, 20)
        Me.chprice.TabIndex = 838
        Me.chprice.Text = "Price Upload"
        Me.chprice.UseVisualStyleBackColor = True
        '
        'check_low_stock
        '
        Me.check_low_stock.AutoSize = True
        Me.check_low_stock.Location = New System.Drawing.Point(399, 183)
        Me.check_low_stock.Margin = New System.Windows.Forms.Padding(4)
        Me.check_low_stock.Name = "check_low_stock"
        Me.check_low_stock.Size = New System.Drawing.Size(90, 20)
        Me.check_low_stock.TabIndex = 834
        Me.check_low_stock.Text = "Low Stock"
        Me.check_low_stock.UseVisualStyleBackColor = True
        '
        'PrintSavedItems
        '
        Me.PrintSavedItems.AutoSize = True
        Me.PrintSavedItems.Location = New System.Drawing.Point(399, 145)
        Me.PrintSavedItems.Margin = New System.Windows.Forms.Padding(4)
        Me.PrintSavedItems.Name = "PrintSavedItems"
        Me.PrintSavedItems.Size = New System.Drawing.Size(111, 20)
        Me.PrintSavedItems.TabIndex = 18
        Me.PrintSavedItems.Text = "Cloud Printing"
        Me.PrintSavedItems.UseVisualStyleBackColor = True
        '
        'btn_user_download
        '
        Me.btn_user_download.AutoSize = True
        Me.btn_user_download.Enabled = False
        Me.btn_user_download.Location = New System.Drawing.Point(399, 110)
        Me.btn_user_download.Margin = New System.Windows.Forms.Padding(4)
        Me.btn_user_download.Name = "btn_user_download"
        Me.btn_user_download.Size = New System.Drawing.Size(122, 20)
        Me.btn_user_download.TabIndex = 17
        Me.btn_user_download.Text = "User Download"
        Me.btn_user_download.UseVisualStyleBackColor = True
        '
        'btn_user_upload
        '
        Me.btn_user_upload.AutoSize = True
        Me.btn_user_upload.Enabled = False
        Me.btn_user_upload.Location = New System.Drawing.Point(399, 69)
        Me.btn_user_upload.Margin = New System.Windows.Forms.Padding(4)
        Me.btn_user_upload.Name = "btn_user_upload"
        Me.btn_user_upload.Size = New System.Drawing.Size(106, 20)
        Me.btn_user_upload.TabIndex = 16
        Me.btn_user_upload.Text = "User Upload"
        Me.btn_user_upload.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.CheckBox1.Location = New System.Drawing.Point(19, 4)
        Me.CheckBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(161, 20)
        Me.CheckBox1.TabIndex = 12
        Me.CheckBox1.Text = "Check All Sales Items "
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Check_Ecommerce
        '
        Me.Check_Ecommerce.AutoSize = True
        Me.Check_Ecommerce.Enabled = False
        Me.Check_Ecommerce.Location = New System.Drawing.Point(399, 224)
        Me.Check_Ecommerce.Margin = New System.Windows.Forms.Padding(4)
        Me.Check_Ecommerce.Name = "Check_Ecommerce"
        Me.Check_Ecommerce.Size = New System.Drawing.Size(102, 20)
        Me.Check_Ecommerce.TabIndex = 6
        Me.Check_Ecommerce.Text = "Ecommerce"
        Me.Check_Ecommerce.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.ForeColor = System.Drawing.Color.Red
        Me.Button6.Location = New System.Drawing.Point(480, 0)
        Me.Button6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(52, 37)
        Me.Button6.TabIndex = 1
        Me.Button6.Text = "X"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'advanced_settings_panel
        '
        Me.advanced_settings_panel.BackColor = System.Drawing.Color.LightGray
        Me.advanced_settings_panel.Controls.Add(Me.btn_bulk_download_inventory)
        Me.advanced_settings_panel.Controls.Add(Me.btn_download_inventory)
        Me.advanced_settings_panel.Controls.Add(Me.reverse_sales)
        Me.advanced_settings_panel.Controls.Add(Me.Label23)
        Me.advanced_settings_panel.Controls.Add(Me.reverse_transaction)
        Me.advanced_settings_panel.Controls.Add(Me.reversed_transaction_chk)
        Me.advanced_settings_panel.Controls.Add(Me.Check_download_sales)
        Me.advanced_settings_panel.Controls.Add(Me.transactions)
        Me.advanced_settings_panel.Controls.Add(Me.Check_upload_sales)
        Me.advanced_settings_panel.Controls.Add(Me.check_download_stock)
        Me.advanced_settings_panel.Controls.Add(Me.check_upload_inventory)
        Me.advanced_settings_panel.Controls.Add(Me.Check_upload_stock)
        Me.advanced_settings_panel.Controls.Add(Me.upload_company_info)
        Me.advanced_settings_panel.Location = New System.Drawing.Point(9, 28)
        Me.advanced_settings_panel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.advanced_settings_panel.Name = "advanced_settings_panel"
        Me.advanced_settings_panel.Size = New System.Drawing.Size(384, 258)
        Me.advanced_settings_panel.TabIndex = 833
        '
        'btn_bulk_download_inventory
        '
        Me.btn_bulk_download_inventory.AutoSize = True
        Me.btn_bulk_download_inventory.ForeColor = System.Drawing.Color.DarkRed
        Me.btn_bulk_download_inventory.Location = New System.Drawing.Point(191, 223)
        Me.btn_bulk_download_inventory.Name = "btn_bulk_download_inventory"
        Me.btn_bulk_download_inventory.Size = New System.Drawing.Size(175, 20)
        Me.btn_bulk_download_inventory.TabIndex = 840
        Me.btn_bulk_download_inventory.TabStop = True
        Me.btn_bulk_download_inventory.Text = "Download Bulk Inventory"
        Me.btn_bulk_download_inventory.UseVisualStyleBackColor = True
        '
        'btn_download_inventory
        '
        Me.btn_download_inventory.AutoSize = True
        Me.btn_download_inventory.ForeColor = System.Drawing.Color.DarkRed
        Me.btn_download_inventory.Location = New System.Drawing.Point(9, 223)
        Me.btn_download_inventory.Name = "btn_download_inventory"
        Me.btn_download_inventory.Size = New System.Drawing.Size(146, 20)
        Me.btn_download_inventory.TabIndex = 839
        Me.btn_download_inventory.TabStop = True
        Me.btn_download_inventory.Text = "Download Inventory"
        Me.btn_download_inventory.UseVisualStyleBackColor = True
        '
        'reverse_sales
        '
        Me.reverse_sales.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar
        Me.reverse_sales.AutoSize = True
        Me.reverse_sales.Location = New System.Drawing.Point(191, 148)
        Me.reverse_sales.Margin = New System.Windows.Forms.Padding(4)
        Me.reverse_sales.Name = "reverse_sales"
        Me.reverse_sales.Size = New System.Drawing.Size(169, 20)
        Me.reverse_sales.TabIndex = 834
        Me.reverse_sales.Text = "Delete Reversed Stock"
        Me.reverse_sales.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(107, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(146, 18)
        Me.Label23.TabIndex = 833
        Me.Label23.Text = "Advanced Settings"
        '
        'reverse_transaction
        '
        Me.reverse_transaction.AutoSize = True
        Me.reverse_transaction.Location = New System.Drawing.Point(191, 188)
        Me.reverse_transaction.Margin = New System.Windows.Forms.Padding(4)
        Me.reverse_transaction.Name = "reverse_transaction"
        Me.reverse_transaction.Size = New System.Drawing.Size(170, 20)
        Me.reverse_transaction.TabIndex = 834
        Me.reverse_transaction.Text = "Delete Reversed Sales"
        Me.reverse_transaction.UseVisualStyleBackColor = True
        '
        'reversed_transaction_chk
        '
        Me.reversed_transaction_chk.AutoSize = True
        Me.reversed_transaction_chk.Location = New System.Drawing.Point(191, 107)
        Me.reversed_transaction_chk.Margin = New System.Windows.Forms.Padding(4)
        Me.reversed_transaction_chk.Name = "reversed_transaction_chk"
        Me.reversed_transaction_chk.Size = New System.Drawing.Size(155, 20)
        Me.reversed_transaction_chk.TabIndex = 836
        Me.reversed_transaction_chk.Text = "Upload Transactions"
        Me.reversed_transaction_chk.UseVisualStyleBackColor = True
        '
        'Check_download_sales
        '
        Me.Check_download_sales.AutoSize = True
        Me.Check_download_sales.BackColor = System.Drawing.Color.LightGray
        Me.Check_download_sales.ForeColor = System.Drawing.Color.DarkRed
        Me.Check_download_sales.Location = New System.Drawing.Point(191, 68)
        Me.Check_download_sales.Margin = New System.Windows.Forms.Padding(4)
        Me.Check_download_sales.Name = "Check_download_sales"
        Me.Check_download_sales.Size = New System.Drawing.Size(156, 20)
        Me.Check_download_sales.TabIndex = 832
        Me.Check_download_sales.Text = "First Download Sales"
        Me.Check_download_sales.UseVisualStyleBackColor = False
        '
        'transactions
        '
        Me.transactions.AutoSize = True
        Me.transactions.Enabled = False
        Me.transactions.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.transactions.ForeColor = System.Drawing.Color.Red
        Me.transactions.Location = New System.Drawing.Point(9, 148)
        Me.transactions.Margin = New System.Windows.Forms.Padding(4)
        Me.transactions.Name = "transactions"
        Me.transactions.Size = New System.Drawing.Size(181, 20)
        Me.transactions.TabIndex = 835
        Me.transactions.Text = "Upload/Download GL "
        Me.transactions.UseVisualStyleBackColor = True
        '
        'Check_upload_sales
        '
        Me.Check_upload_sales.AutoSize = True
        Me.Check_upload_sales.Location = New System.Drawing.Point(9, 68)
        Me.Check_upload_sales.Margin = New System.Windows.Forms.Padding(4)
        Me.Check_upload_sales.Name = "Check_upload_sales"
        Me.Check_upload_sales.Size = New System.Drawing.Size(140, 20)
        Me.Check_upload_sales.TabIndex = 831
        Me.Check_upload_sales.Text = "First Upload Sales"
        Me.Check_upload_sales.UseVisualStyleBackColor = True
        '
        'check_download_stock
        '
        Me.check_download_stock.AutoSize = True
        Me.check_download_stock.BackColor = System.Drawing.Color.LightGray
        Me.check_download_stock.ForeColor = System.Drawing.Color.DarkRed
        Me.check_download_stock.Location = New System.Drawing.Point(191, 27)
        Me.check_download_stock.Margin = New System.Windows.Forms.Padding(4)
        Me.check_download_stock.Name = "check_download_stock"
        Me.check_download_stock.Size = New System.Drawing.Size(162, 20)
        Me.check_download_stock.TabIndex = 9
        Me.check_download_stock.Text = "First Download Stocks"
        Me.check_download_stock.UseVisualStyleBackColor = False
        '
        'Check_upload_stock
        '
        Me.Check_upload_stock.AutoSize = True
        Me.Check_upload_stock.Location = New System.Drawing.Point(9, 27)
        Me.Check_upload_stock.Margin = New System.Windows.Forms.Padding(4)
        Me.Check_upload_stock.Name = "Check_upload_stock"
        Me.Check_upload_stock.Size = New System.Drawing.Size(139, 20)
        Me.Check_upload_stock.TabIndex = 8
        Me.Check_upload_stock.Text = "First Upload Stock"
        Me.Check_upload_stock.UseVisualStyleBackColor = True
        '
        'upload_company_info
        '
        Me.upload_company_info.AutoSize = True
        Me.upload_company_info.Location = New System.Drawing.Point(9, 107)
        Me.upload_company_info.Margin = New System.Windows.Forms.Padding(4)
        Me.upload_company_info.Name = "upload_company_info"
        Me.upload_company_info.Size = New System.Drawing.Size(144, 20)
        Me.upload_company_info.TabIndex = 13
        Me.upload_company_info.Text = "Company Info Sync"
        Me.upload_company_info.UseVisualStyleBackColor = True
        '
        'txtcompanyinfo
        '
        Me.txtcompanyinfo.AutoSize = True
        Me.txtcompanyinfo.Location = New System.Drawing.Point(549, 225)
        Me.txtcompanyinfo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.txtcompanyinfo.Name = "txtcompanyinfo"
        Me.txtcompanyinfo.Size = New System.Drawing.Size(14, 16)
        Me.txtcompanyinfo.TabIndex = 15
        Me.txtcompanyinfo.Text = "0"
        '
        'real_sales_download
        '
        Me.real_sales_download.AutoSize = True
        Me.real_sales_download.Location = New System.Drawing.Point(317, 238)
        Me.real_sales_download.Name = "real_sales_download"
        Me.real_sales_download.Size = New System.Drawing.Size(14, 16)
        Me.real_sales_download.TabIndex = 851
        Me.real_sales_download.Text = "0"
        '
        'real_inventory_download
        '
        Me.real_inventory_download.AutoSize = True
        Me.real_inventory_download.Location = New System.Drawing.Point(317, 198)
        Me.real_inventory_download.Name = "real_inventory_download"
        Me.real_inventory_download.Size = New System.Drawing.Size(14, 16)
        Me.real_inventory_download.TabIndex = 850
        Me.real_inventory_download.Text = "0"
        '
        'txtsalesupload
        '
        Me.txtsalesupload.AutoSize = True
        Me.txtsalesupload.Location = New System.Drawing.Point(497, 214)
        Me.txtsalesupload.Name = "txtsalesupload"
        Me.txtsalesupload.Size = New System.Drawing.Size(14, 16)
        Me.txtsalesupload.TabIndex = 849
        Me.txtsalesupload.Text = "0"
        Me.txtsalesupload.Visible = False
        '
        'txtsalesdownload
        '
        Me.txtsalesdownload.AutoSize = True
        Me.txtsalesdownload.Location = New System.Drawing.Point(497, 239)
        Me.txtsalesdownload.Name = "txtsalesdownload"
        Me.txtsalesdownload.Size = New System.Drawing.Size(14, 16)
        Me.txtsalesdownload.TabIndex = 848
        Me.txtsalesdownload.Text = "0"
        Me.txtsalesdownload.Visible = False
        '
        'purchases_upload
        '
        Me.purchases_upload.AutoSize = True
        Me.purchases_upload.Location = New System.Drawing.Point(500, 263)
        Me.purchases_upload.Name = "purchases_upload"
        Me.purchases_upload.Size = New System.Drawing.Size(14, 16)
        Me.purchases_upload.TabIndex = 847
        Me.purchases_upload.Text = "0"
        Me.purchases_upload.Visible = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(393, 198)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(75, 17)
        Me.Label20.TabIndex = 846
        Me.Label20.Text = "Purchases"
        '
        'purchases_download
        '
        Me.purchases_download.AutoSize = True
        Me.purchases_download.Location = New System.Drawing.Point(475, 198)
        Me.purchases_download.Name = "purchases_download"
        Me.purchases_download.Size = New System.Drawing.Size(14, 16)
        Me.purchases_download.TabIndex = 845
        Me.purchases_download.Text = "0"
        Me.purchases_download.Visible = False
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(393, 263)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(75, 17)
        Me.Label22.TabIndex = 844
        Me.Label22.Text = "Purchases"
        '
        'real_inventory_upload
        '
        Me.real_inventory_upload.AutoSize = True
        Me.real_inventory_upload.Location = New System.Drawing.Point(317, 263)
        Me.real_inventory_upload.Name = "real_inventory_upload"
        Me.real_inventory_upload.Size = New System.Drawing.Size(14, 16)
        Me.real_inventory_upload.TabIndex = 842
        Me.real_inventory_upload.Text = "0"
        '
        'txtsales_download
        '
        Me.txtsales_download.AutoSize = True
        Me.txtsales_download.Location = New System.Drawing.Point(317, 174)
        Me.txtsales_download.Name = "txtsales_download"
        Me.txtsales_download.Size = New System.Drawing.Size(14, 16)
        Me.txtsales_download.TabIndex = 841
        Me.txtsales_download.Text = "0"
        '
        'txtinventory_download
        '
        Me.txtinventory_download.AutoSize = True
        Me.txtinventory_download.Location = New System.Drawing.Point(509, 223)
        Me.txtinventory_download.Name = "txtinventory_download"
        Me.txtinventory_download.Size = New System.Drawing.Size(14, 16)
        Me.txtinventory_download.TabIndex = 840
        Me.txtinventory_download.Text = "0"
        Me.txtinventory_download.Visible = False
        '
        'txtsales_upload
        '
        Me.txtsales_upload.AutoSize = True
        Me.txtsales_upload.Location = New System.Drawing.Point(476, 239)
        Me.txtsales_upload.Name = "txtsales_upload"
        Me.txtsales_upload.Size = New System.Drawing.Size(14, 16)
        Me.txtsales_upload.TabIndex = 839
        Me.txtsales_upload.Text = "0"
        '
        'warning_panel
        '
        Me.warning_panel.Controls.Add(Me.Button5)
        Me.warning_panel.Controls.Add(Me.RadioButton2)
        Me.warning_panel.Controls.Add(Me.RadioButton1)
        Me.warning_panel.Controls.Add(Me.TextBox2)
        Me.warning_panel.Controls.Add(Me.Label19)
        Me.warning_panel.Controls.Add(Me.ComboBox1)
        Me.warning_panel.Controls.Add(Me.Label18)
        Me.warning_panel.Controls.Add(Me.Label17)
        Me.warning_panel.Controls.Add(Me.TextBox1)
        Me.warning_panel.Controls.Add(Me.Button3)
        Me.warning_panel.Location = New System.Drawing.Point(0, 22)
        Me.warning_panel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.warning_panel.Name = "warning_panel"
        Me.warning_panel.Size = New System.Drawing.Size(636, 283)
        Me.warning_panel.TabIndex = 828
        Me.warning_panel.Visible = False
        '
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.ForeColor = System.Drawing.Color.Black
        Me.Button5.Location = New System.Drawing.Point(164, 215)
        Me.Button5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(220, 37)
        Me.Button5.TabIndex = 837
        Me.Button5.Text = "SAVE"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(257, 186)
        Me.RadioButton2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(100, 20)
        Me.RadioButton2.TabIndex = 836
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "Stop Report"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(109, 183)
        Me.RadioButton1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(106, 20)
        Me.RadioButton1.TabIndex = 835
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Always Send"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(212, 106)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(149, 24)
        Me.TextBox2.TabIndex = 834
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(89, 110)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(115, 17)
        Me.Label19.TabIndex = 833
        Me.Label19.Text = "Last Report Sent"
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"AM", "PM"})
        Me.ComboBox1.Location = New System.Drawing.Point(371, 139)
        Me.ComboBox1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(67, 24)
        Me.ComboBox1.TabIndex = 832
        Me.ComboBox1.Text = "AM"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(159, 55)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(193, 25)
        Me.Label18.TabIndex = 831
        Me.Label18.Text = "Stock Warning Level"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(71, 143)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(136, 17)
        Me.Label17.TabIndex = 830
        Me.Label17.Text = "Report Time Interval"
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(212, 139)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(149, 24)
        Me.TextBox1.TabIndex = 829
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.ForeColor = System.Drawing.Color.Red
        Me.Button3.Location = New System.Drawing.Point(460, 5)
        Me.Button3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(52, 37)
        Me.Button3.TabIndex = 0
        Me.Button3.Text = "X"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'type4x
        '
        Me.type4x.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.type4x.Location = New System.Drawing.Point(236, 295)
        Me.type4x.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.type4x.Name = "type4x"
        Me.type4x.Size = New System.Drawing.Size(131, 24)
        Me.type4x.TabIndex = 838
        Me.type4x.Visible = False
        '
        'type3x
        '
        Me.type3x.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.type3x.Location = New System.Drawing.Point(228, 289)
        Me.type3x.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.type3x.Name = "type3x"
        Me.type3x.Size = New System.Drawing.Size(131, 24)
        Me.type3x.TabIndex = 837
        Me.type3x.Visible = False
        '
        'forexpensex
        '
        Me.forexpensex.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.forexpensex.Location = New System.Drawing.Point(221, 282)
        Me.forexpensex.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.forexpensex.Name = "forexpensex"
        Me.forexpensex.Size = New System.Drawing.Size(131, 24)
        Me.forexpensex.TabIndex = 836
        Me.forexpensex.Visible = False
        '
        'foraccounttype
        '
        Me.foraccounttype.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.foraccounttype.Location = New System.Drawing.Point(405, 150)
        Me.foraccounttype.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.foraccounttype.Name = "foraccounttype"
        Me.foraccounttype.Size = New System.Drawing.Size(131, 24)
        Me.foraccounttype.TabIndex = 835
        Me.foraccounttype.Visible = False
        '
        'stu3x
        '
        Me.stu3x.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.stu3x.Location = New System.Drawing.Point(405, 52)
        Me.stu3x.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.stu3x.Name = "stu3x"
        Me.stu3x.Size = New System.Drawing.Size(131, 24)
        Me.stu3x.TabIndex = 833
        Me.stu3x.Visible = False
        '
        'accountidx
        '
        Me.accountidx.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.accountidx.Location = New System.Drawing.Point(404, 23)
        Me.accountidx.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.accountidx.Name = "accountidx"
        Me.accountidx.Size = New System.Drawing.Size(131, 24)
        Me.accountidx.TabIndex = 828
        Me.accountidx.Visible = False
        '
        'Panel11
        '
        Me.Panel11.BackColor = System.Drawing.Color.LightBlue
        Me.Panel11.Location = New System.Drawing.Point(175, 225)
        Me.Panel11.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(283, 1)
        Me.Panel11.TabIndex = 831
        '
        'Panel10
        '
        Me.Panel10.BackColor = System.Drawing.Color.LightBlue
        Me.Panel10.Location = New System.Drawing.Point(100, 143)
        Me.Panel10.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(417, 1)
        Me.Panel10.TabIndex = 830
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(45, 263)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(240, 17)
        Me.Label16.TabIndex = 829
        Me.Label16.Text = "Inventory Summary Waiting in Inbox :"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(43, 198)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(245, 17)
        Me.Label13.TabIndex = 828
        Me.Label13.Text = "Current Inventory Waiting on Outbox :"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(76, 238)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(210, 17)
        Me.Label14.TabIndex = 827
        Me.Label14.Text = "Current Sales Waiting on Inbox :"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(65, 172)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(222, 17)
        Me.Label15.TabIndex = 826
        Me.Label15.Text = "Current Sales Waiting on Outbox :"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(140, 107)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(139, 17)
        Me.Label12.TabIndex = 825
        Me.Label12.Text = "Current Active User :"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(108, 76)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(170, 17)
        Me.Label11.TabIndex = 824
        Me.Label11.Text = "Current Active Computer :"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(91, 47)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(188, 17)
        Me.Label10.TabIndex = 823
        Me.Label10.Text = "Total Computer on Network :"
        '
        'Panel6
        '
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(43, 191)
        Me.Panel6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(654, 18)
        Me.Panel6.TabIndex = 830
        '
        'Panel7
        '
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(43, 528)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(654, 12)
        Me.Panel7.TabIndex = 831
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.autoid)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel8.Location = New System.Drawing.Point(685, 209)
        Me.Panel8.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(12, 319)
        Me.Panel8.TabIndex = 832
        '
        'autoid
        '
        Me.autoid.AutoSize = True
        Me.autoid.Location = New System.Drawing.Point(7, 7)
        Me.autoid.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.autoid.Name = "autoid"
        Me.autoid.Size = New System.Drawing.Size(66, 20)
        Me.autoid.TabIndex = 0
        Me.autoid.Text = "autoid"
        Me.autoid.UseVisualStyleBackColor = True
        Me.autoid.Visible = False
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.GroupBox1)
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel9.Location = New System.Drawing.Point(43, 209)
        Me.Panel9.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(642, 319)
        Me.Panel9.TabIndex = 833
        '
        'upload_new_stock
        '
        Me.upload_new_stock.WorkerReportsProgress = True
        Me.upload_new_stock.WorkerSupportsCancellation = True
        '
        'download_new_stock
        '
        Me.download_new_stock.WorkerReportsProgress = True
        Me.download_new_stock.WorkerSupportsCancellation = True
        '
        'Upload_sales
        '
        Me.Upload_sales.WorkerReportsProgress = True
        Me.Upload_sales.WorkerSupportsCancellation = True
        '
        'Upload_ecommerce
        '
        Me.Upload_ecommerce.WorkerReportsProgress = True
        Me.Upload_ecommerce.WorkerSupportsCancellation = True
        '
        'upload_inventory_summary
        '
        Me.upload_inventory_summary.WorkerReportsProgress = True
        Me.upload_inventory_summary.WorkerSupportsCancellation = True
        '
        'Client_upload
        '
        Me.Client_upload.WorkerReportsProgress = True
        Me.Client_upload.WorkerSupportsCancellation = True
        '
        'Client_download
        '
        Me.Client_download.WorkerReportsProgress = True
        Me.Client_download.WorkerSupportsCancellation = True
        '
        'Upload_user
        '
        Me.Upload_user.WorkerReportsProgress = True
        Me.Upload_user.WorkerSupportsCancellation = True
        '
        'Download_user
        '
        Me.Download_user.WorkerReportsProgress = True
        Me.Download_user.WorkerSupportsCancellation = True
        '
        'glcode_update
        '
        Me.glcode_update.WorkerReportsProgress = True
        Me.glcode_update.WorkerSupportsCancellation = True
        '
        'warning_qty
        '
        Me.warning_qty.WorkerReportsProgress = True
        Me.warning_qty.WorkerSupportsCancellation = True
        '
        'company_info_upload
        '
        Me.company_info_upload.WorkerReportsProgress = True
        Me.company_info_upload.WorkerSupportsCancellation = True
        '
        'company_info_download
        '
        Me.company_info_download.WorkerReportsProgress = True
        Me.company_info_download.WorkerSupportsCancellation = True
        '
        'printsave_backgroundworker
        '
        Me.printsave_backgroundworker.WorkerReportsProgress = True
        Me.printsave_backgroundworker.WorkerSupportsCancellation = True
        '
        'printsave_reprint_backgroundworker
        '
        Me.printsave_reprint_backgroundworker.WorkerReportsProgress = True
        Me.printsave_reprint_backgroundworker.WorkerSupportsCancellation = True
        '
        'printer
        '
        Me.printer.WorkerReportsProgress = True
        Me.printer.WorkerSupportsCancellation = True
        '
        'change_price
        '
        Me.change_price.WorkerReportsProgress = True
        Me.change_price.WorkerSupportsCancellation = True
        '
        'first_upload_inventory_bw
        '
        Me.first_upload_inventory_bw.WorkerReportsProgress = True
        Me.first_upload_inventory_bw.WorkerSupportsCancellation = True
        '
        'first_download_inventory_bw
        '
        Me.first_download_inventory_bw.WorkerReportsProgress = True
        Me.first_download_inventory_bw.WorkerSupportsCancellation = True
        '
        'BackgroundWorker3
        '
        Me.BackgroundWorker3.WorkerReportsProgress = True
        Me.BackgroundWorker3.WorkerSupportsCancellation = True
        '
        'first_stock_upload_bw
        '
        Me.first_stock_upload_bw.WorkerReportsProgress = True
        Me.first_stock_upload_bw.WorkerSupportsCancellation = True
        '
        'first_stock_download_bw
        '
        Me.first_stock_download_bw.WorkerReportsProgress = True
        Me.first_stock_download_bw.WorkerSupportsCancellation = True
        '
        'first_upload_sales_bw
        '
        Me.first_upload_sales_bw.WorkerReportsProgress = True
        Me.first_upload_sales_bw.WorkerSupportsCancellation = True
        '
        'first_download_sales_bw
        '
        Me.first_download_sales_bw.WorkerReportsProgress = True
        Me.first_download_sales_bw.WorkerSupportsCancellation = True
        '
        'bgw_upload_transactions
        '
        Me.bgw_upload_transactions.WorkerReportsProgress = True
        Me.bgw_upload_transactions.WorkerSupportsCancellation = True
        '
        'bgw_reverse
        '
        Me.bgw_reverse.WorkerReportsProgress = True
        Me.bgw_reverse.WorkerSupportsCancellation = True
        '
        'first_download_inventory_2
        '
        Me.first_download_inventory_2.WorkerReportsProgress = True
        Me.first_download_inventory_2.WorkerSupportsCancellation = True
        '
        'main_reverse_deleted_transaction
        '
        Me.main_reverse_deleted_transaction.WorkerReportsProgress = True
        Me.main_reverse_deleted_transaction.WorkerSupportsCancellation = True
        '
        'first_inventory_upload
        '
        Me.first_inventory_upload.WorkerReportsProgress = True
        Me.first_inventory_upload.WorkerSupportsCancellation = True
        '
        'stock_reverse
        '
        Me.stock_reverse.WorkerReportsProgress = True
        Me.stock_reverse.WorkerSupportsCancellation = True
        '
        'bg_download_deleted_sales
        '
        Me.bg_download_deleted_sales.WorkerReportsProgress = True
        Me.bg_download_deleted_sales.WorkerSupportsCancellation = True
        '
        'bg_upload_deleted_stock
        '
        Me.bg_upload_deleted_stock.WorkerReportsProgress = True
        Me.bg_upload_deleted_stock.WorkerSupportsCancellation = True
        '
        'bg_download_deleted_stock
        '
        Me.bg_download_deleted_stock.WorkerReportsProgress = True
        Me.bg_download_deleted_stock.WorkerSupportsCancellation = True
        '
        'upload_inventory_new
        '
        Me.upload_inventory_new.WorkerReportsProgress = True
        Me.upload_inventory_new.WorkerSupportsCancellation = True
        '
        'bgw_download_transaction
        '
        Me.bgw_download_transaction.WorkerReportsProgress = True
        Me.bgw_download_transaction.WorkerSupportsCancellation = True
        '
        'delete_stock
        '
        Me.delete_stock.WorkerReportsProgress = True
        Me.delete_stock.WorkerSupportsCancellation = True
        '
        'bg_low_stock
        '
        Me.bg_low_stock.WorkerReportsProgress = True
        Me.bg_low_stock.WorkerSupportsCancellation = True
        '
        'download_inventory_new
        '
        Me.download_inventory_new.WorkerReportsProgress = True
        Me.download_inventory_new.WorkerSupportsCancellation = True
        '
        'bgw_bulk_inventory_download_sub
        '
        Me.bgw_bulk_inventory_download_sub.WorkerReportsProgress = True
        Me.bgw_bulk_inventory_download_sub.WorkerSupportsCancellation = True
        '
        'change_price2
        '
        Me.change_price2.WorkerReportsProgress = True
        Me.change_price2.WorkerSupportsCancellation = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.ClientSize = New System.Drawing.Size(697, 599)
        Me.Controls.Add(Me.Panel9)
        Me.Controls.Add(Me.Panel8)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.txt_download_sales)
        Me.Controls.Add(Me.periodof)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.errorcode)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.pause)
        Me.Controls.Add(Me.issuedate)
        Me.Controls.Add(Me.counter)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Hosting Connection"
        Me.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.Panel12.PerformLayout()
        Me.password_panel.ResumeLayout(False)
        Me.password_panel.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.set_file.ResumeLayout(False)
        Me.set_file.PerformLayout()
        Me.advanced_settings_panel.ResumeLayout(False)
        Me.advanced_settings_panel.PerformLayout()
        Me.warning_panel.ResumeLayout(False)
        Me.warning_panel.PerformLayout()
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
