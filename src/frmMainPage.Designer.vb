Partial Class frmMainPage
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMainPage))
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.o_tabs = New System.Windows.Forms.TabControl
        Me.o_tabs_process_documents = New System.Windows.Forms.TabPage
        Me.p_process_files = New System.Windows.Forms.Panel
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.b_process_manual_2 = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.b_process_manual = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.b_folder_monitor_on_2 = New System.Windows.Forms.PictureBox
        Me.b_folder_monitor_off_2 = New System.Windows.Forms.PictureBox
        Me.b_folder_monitor = New System.Windows.Forms.Button
        Me.l_turn_folder_monitoring_on = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.i_monitor_interval = New System.Windows.Forms.ComboBox
        Me.o_tabs_setup = New System.Windows.Forms.TabPage
        Me.p_setup = New System.Windows.Forms.Panel
        Me.b_setup_update_normal = New System.Windows.Forms.PictureBox
        Me.b_setup_update_changed = New System.Windows.Forms.PictureBox
        Me.i_watch_folder = New System.Windows.Forms.TextBox
        Me.b_watch_folder = New System.Windows.Forms.Button
        Me.Label11 = New System.Windows.Forms.Label
        Me.i_category_approval_list = New System.Windows.Forms.DataGridView
        Me.requires_approval = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.category = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.approver = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.pending_review = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.siteid = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.b_setup_update = New System.Windows.Forms.Button
        Me.o_tabs_web_site = New System.Windows.Forms.TabPage
        Me.p_web_site_administrator = New System.Windows.Forms.Panel
        Me.Label49 = New System.Windows.Forms.Label
        Me.o_web_site_site_management = New System.Windows.Forms.GroupBox
        Me.b_web_site_document_list = New System.Windows.Forms.Button
        Me.b_web_site_view_list = New System.Windows.Forms.Button
        Me.o_web_site_account_web_pages = New System.Windows.Forms.GroupBox
        Me.b_web_site_account_status = New System.Windows.Forms.Button
        Me.b_web_site_billing = New System.Windows.Forms.Button
        Me.b_web_site_my_account = New System.Windows.Forms.Button
        Me.p_web_site_contributor = New System.Windows.Forms.Panel
        Me.Label48 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.b_web_site_view_list_contributor = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.b_web_site_account_status_contributor = New System.Windows.Forms.Button
        Me.b_web_site_myaccount_contributor = New System.Windows.Forms.Button
        Me.o_tabs_login = New System.Windows.Forms.TabPage
        Me.p_login = New System.Windows.Forms.Panel
        Me.l_site_name = New System.Windows.Forms.Label
        Me.b_deactivate_2_disabled = New System.Windows.Forms.PictureBox
        Me.b_send_password_2 = New System.Windows.Forms.PictureBox
        Me.b_send_password = New System.Windows.Forms.Button
        Me.b_deactivate_2 = New System.Windows.Forms.PictureBox
        Me.i_account_id = New System.Windows.Forms.TextBox
        Me.b_deactivate = New System.Windows.Forms.Button
        Me.b_login_2 = New System.Windows.Forms.PictureBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.l_license_error = New System.Windows.Forms.Label
        Me.l_account_info = New System.Windows.Forms.Label
        Me.b_login = New System.Windows.Forms.Button
        Me.Label25 = New System.Windows.Forms.Label
        Me.i_name = New System.Windows.Forms.TextBox
        Me.i_account_password = New System.Windows.Forms.TextBox
        Me.l_name = New System.Windows.Forms.Label
        Me.i_site_id = New System.Windows.Forms.ComboBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.b_refresh_count = New System.Windows.Forms.Button
        Me.i_queue = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.o_setup_has_changed = New System.Windows.Forms.CheckBox
        Me.o_previous_watch_folder = New System.Windows.Forms.TextBox
        Me.o_status = New System.Windows.Forms.StatusStrip
        Me.t_folder_monitor = New System.Windows.Forms.Timer(Me.components)
        Me.o_login_credentials_changed = New System.Windows.Forms.CheckBox
        Me.o_login_sw = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.o_tabs.SuspendLayout()
        Me.o_tabs_process_documents.SuspendLayout()
        Me.p_process_files.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.b_process_manual_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.b_folder_monitor_on_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.b_folder_monitor_off_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.o_tabs_setup.SuspendLayout()
        Me.p_setup.SuspendLayout()
        CType(Me.b_setup_update_normal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.b_setup_update_changed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.i_category_approval_list, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.o_tabs_web_site.SuspendLayout()
        Me.p_web_site_administrator.SuspendLayout()
        Me.o_web_site_site_management.SuspendLayout()
        Me.o_web_site_account_web_pages.SuspendLayout()
        Me.p_web_site_contributor.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.o_tabs_login.SuspendLayout()
        Me.p_login.SuspendLayout()
        CType(Me.b_deactivate_2_disabled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.b_send_password_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.b_deactivate_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.b_login_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'o_tabs
        '
        Me.o_tabs.Appearance = System.Windows.Forms.TabAppearance.Buttons
        Me.o_tabs.Controls.Add(Me.o_tabs_process_documents)
        Me.o_tabs.Controls.Add(Me.o_tabs_setup)
        Me.o_tabs.Controls.Add(Me.o_tabs_web_site)
        Me.o_tabs.Controls.Add(Me.o_tabs_login)
        Me.o_tabs.Location = New System.Drawing.Point(0, 0)
        Me.o_tabs.Name = "o_tabs"
        Me.o_tabs.SelectedIndex = 0
        Me.o_tabs.Size = New System.Drawing.Size(780, 337)
        Me.o_tabs.TabIndex = 49
        '
        'o_tabs_process_documents
        '
        Me.o_tabs_process_documents.Controls.Add(Me.p_process_files)
        Me.o_tabs_process_documents.Location = New System.Drawing.Point(4, 25)
        Me.o_tabs_process_documents.Name = "o_tabs_process_documents"
        Me.o_tabs_process_documents.Size = New System.Drawing.Size(772, 308)
        Me.o_tabs_process_documents.TabIndex = 2
        Me.o_tabs_process_documents.Text = "Process Documents"
        Me.o_tabs_process_documents.UseVisualStyleBackColor = True
        '
        'p_process_files
        '
        Me.p_process_files.Controls.Add(Me.Label18)
        Me.p_process_files.Controls.Add(Me.Label15)
        Me.p_process_files.Controls.Add(Me.Panel2)
        Me.p_process_files.Controls.Add(Me.Panel1)
        Me.p_process_files.Location = New System.Drawing.Point(0, 10)
        Me.p_process_files.Name = "p_process_files"
        Me.p_process_files.Size = New System.Drawing.Size(772, 295)
        Me.p_process_files.TabIndex = 0
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(287, 44)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(172, 13)
        Me.Label18.TabIndex = 69
        Me.Label18.Text = "(upload documents to the web site)"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(317, 18)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(119, 13)
        Me.Label15.TabIndex = 68
        Me.Label15.Text = "Process Documents"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.b_process_manual_2)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.b_process_manual)
        Me.Panel2.Location = New System.Drawing.Point(394, 67)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(372, 225)
        Me.Panel2.TabIndex = 67
        '
        'b_process_manual_2
        '
        Me.b_process_manual_2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_process_manual_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_process_manual_2.Image = CType(resources.GetObject("b_process_manual_2.Image"), System.Drawing.Image)
        Me.b_process_manual_2.Location = New System.Drawing.Point(61, 116)
        Me.b_process_manual_2.Name = "b_process_manual_2"
        Me.b_process_manual_2.Size = New System.Drawing.Size(239, 48)
        Me.b_process_manual_2.TabIndex = 78
        Me.b_process_manual_2.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(40, 49)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(272, 13)
        Me.Label3.TabIndex = 67
        Me.Label3.Text = "To process documents manually, click the button below."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(100, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(175, 13)
        Me.Label2.TabIndex = 67
        Me.Label2.Text = "Manual Document Processing"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'b_process_manual
        '
        Me.b_process_manual.Location = New System.Drawing.Point(56, 111)
        Me.b_process_manual.Name = "b_process_manual"
        Me.b_process_manual.Size = New System.Drawing.Size(249, 58)
        Me.b_process_manual.TabIndex = 81
        Me.b_process_manual.Text = "Process Documents Now"
        Me.b_process_manual.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.b_folder_monitor_on_2)
        Me.Panel1.Controls.Add(Me.b_folder_monitor_off_2)
        Me.Panel1.Controls.Add(Me.b_folder_monitor)
        Me.Panel1.Controls.Add(Me.l_turn_folder_monitoring_on)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label20)
        Me.Panel1.Controls.Add(Me.i_monitor_interval)
        Me.Panel1.Location = New System.Drawing.Point(6, 67)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(372, 225)
        Me.Panel1.TabIndex = 66
        '
        'b_folder_monitor_on_2
        '
        Me.b_folder_monitor_on_2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_folder_monitor_on_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_folder_monitor_on_2.Image = CType(resources.GetObject("b_folder_monitor_on_2.Image"), System.Drawing.Image)
        Me.b_folder_monitor_on_2.Location = New System.Drawing.Point(37, 116)
        Me.b_folder_monitor_on_2.Name = "b_folder_monitor_on_2"
        Me.b_folder_monitor_on_2.Size = New System.Drawing.Size(308, 48)
        Me.b_folder_monitor_on_2.TabIndex = 77
        Me.b_folder_monitor_on_2.TabStop = False
        '
        'b_folder_monitor_off_2
        '
        Me.b_folder_monitor_off_2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_folder_monitor_off_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_folder_monitor_off_2.Image = CType(resources.GetObject("b_folder_monitor_off_2.Image"), System.Drawing.Image)
        Me.b_folder_monitor_off_2.Location = New System.Drawing.Point(37, 116)
        Me.b_folder_monitor_off_2.Name = "b_folder_monitor_off_2"
        Me.b_folder_monitor_off_2.Size = New System.Drawing.Size(308, 48)
        Me.b_folder_monitor_off_2.TabIndex = 78
        Me.b_folder_monitor_off_2.TabStop = False
        '
        'b_folder_monitor
        '
        Me.b_folder_monitor.Location = New System.Drawing.Point(32, 111)
        Me.b_folder_monitor.Name = "b_folder_monitor"
        Me.b_folder_monitor.Size = New System.Drawing.Size(318, 58)
        Me.b_folder_monitor.TabIndex = 79
        Me.b_folder_monitor.UseVisualStyleBackColor = True
        '
        'l_turn_folder_monitoring_on
        '
        Me.l_turn_folder_monitoring_on.AutoSize = True
        Me.l_turn_folder_monitoring_on.Location = New System.Drawing.Point(45, 49)
        Me.l_turn_folder_monitoring_on.Name = "l_turn_folder_monitoring_on"
        Me.l_turn_folder_monitoring_on.Size = New System.Drawing.Size(291, 13)
        Me.l_turn_folder_monitoring_on.TabIndex = 66
        Me.l_turn_folder_monitoring_on.Text = "Select the interval and click the button to turn monitoring on."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(123, 184)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 13)
        Me.Label1.TabIndex = 33
        Me.Label1.Text = "Interval"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(96, 14)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(165, 13)
        Me.Label20.TabIndex = 66
        Me.Label20.Text = "Automatic Folder Monitoring"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'i_monitor_interval
        '
        Me.i_monitor_interval.FormattingEnabled = True
        Me.i_monitor_interval.Location = New System.Drawing.Point(168, 180)
        Me.i_monitor_interval.Name = "i_monitor_interval"
        Me.i_monitor_interval.Size = New System.Drawing.Size(80, 21)
        Me.i_monitor_interval.TabIndex = 80
        '
        'o_tabs_setup
        '
        Me.o_tabs_setup.Controls.Add(Me.p_setup)
        Me.o_tabs_setup.Location = New System.Drawing.Point(4, 25)
        Me.o_tabs_setup.Name = "o_tabs_setup"
        Me.o_tabs_setup.Padding = New System.Windows.Forms.Padding(3)
        Me.o_tabs_setup.Size = New System.Drawing.Size(772, 308)
        Me.o_tabs_setup.TabIndex = 0
        Me.o_tabs_setup.Text = "Setup"
        Me.o_tabs_setup.UseVisualStyleBackColor = True
        '
        'p_setup
        '
        Me.p_setup.Controls.Add(Me.b_setup_update_normal)
        Me.p_setup.Controls.Add(Me.b_setup_update_changed)
        Me.p_setup.Controls.Add(Me.i_watch_folder)
        Me.p_setup.Controls.Add(Me.b_watch_folder)
        Me.p_setup.Controls.Add(Me.Label11)
        Me.p_setup.Controls.Add(Me.i_category_approval_list)
        Me.p_setup.Controls.Add(Me.b_setup_update)
        Me.p_setup.Location = New System.Drawing.Point(10, 10)
        Me.p_setup.Name = "p_setup"
        Me.p_setup.Size = New System.Drawing.Size(752, 295)
        Me.p_setup.TabIndex = 29
        '
        'b_setup_update_normal
        '
        Me.b_setup_update_normal.BackColor = System.Drawing.SystemColors.Control
        Me.b_setup_update_normal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_setup_update_normal.Cursor = System.Windows.Forms.Cursors.No
        Me.b_setup_update_normal.Image = CType(resources.GetObject("b_setup_update_normal.Image"), System.Drawing.Image)
        Me.b_setup_update_normal.Location = New System.Drawing.Point(265, 229)
        Me.b_setup_update_normal.Name = "b_setup_update_normal"
        Me.b_setup_update_normal.Size = New System.Drawing.Size(221, 48)
        Me.b_setup_update_normal.TabIndex = 66
        Me.b_setup_update_normal.TabStop = False
        '
        'b_setup_update_changed
        '
        Me.b_setup_update_changed.BackColor = System.Drawing.SystemColors.Control
        Me.b_setup_update_changed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_setup_update_changed.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_setup_update_changed.Image = CType(resources.GetObject("b_setup_update_changed.Image"), System.Drawing.Image)
        Me.b_setup_update_changed.Location = New System.Drawing.Point(265, 229)
        Me.b_setup_update_changed.Name = "b_setup_update_changed"
        Me.b_setup_update_changed.Size = New System.Drawing.Size(221, 48)
        Me.b_setup_update_changed.TabIndex = 67
        Me.b_setup_update_changed.TabStop = False
        '
        'i_watch_folder
        '
        Me.i_watch_folder.Location = New System.Drawing.Point(148, 34)
        Me.i_watch_folder.Name = "i_watch_folder"
        Me.i_watch_folder.ReadOnly = True
        Me.i_watch_folder.Size = New System.Drawing.Size(541, 20)
        Me.i_watch_folder.TabIndex = 31
        '
        'b_watch_folder
        '
        Me.b_watch_folder.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_watch_folder.Location = New System.Drawing.Point(697, 32)
        Me.b_watch_folder.Name = "b_watch_folder"
        Me.b_watch_folder.Size = New System.Drawing.Size(27, 23)
        Me.b_watch_folder.TabIndex = 32
        Me.b_watch_folder.Text = "..."
        Me.b_watch_folder.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(22, 37)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(122, 13)
        Me.Label11.TabIndex = 30
        Me.Label11.Text = "Document Target Folder"
        '
        'i_category_approval_list
        '
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.i_category_approval_list.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.i_category_approval_list.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.i_category_approval_list.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.requires_approval, Me.category, Me.approver, Me.pending_review, Me.siteid})
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.i_category_approval_list.DefaultCellStyle = DataGridViewCellStyle14
        Me.i_category_approval_list.Location = New System.Drawing.Point(21, 88)
        Me.i_category_approval_list.Name = "i_category_approval_list"
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.i_category_approval_list.RowHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.i_category_approval_list.Size = New System.Drawing.Size(703, 126)
        Me.i_category_approval_list.TabIndex = 32
        '
        'requires_approval
        '
        Me.requires_approval.HeaderText = "Requires Approval"
        Me.requires_approval.Name = "requires_approval"
        Me.requires_approval.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.requires_approval.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.requires_approval.Width = 60
        '
        'category
        '
        Me.category.HeaderText = "Category"
        Me.category.Name = "category"
        Me.category.ReadOnly = True
        Me.category.Width = 300
        '
        'approver
        '
        Me.approver.HeaderText = "Approver's Email Address"
        Me.approver.Name = "approver"
        Me.approver.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.approver.Width = 250
        '
        'pending_review
        '
        Me.pending_review.HeaderText = "Pending Review"
        Me.pending_review.Name = "pending_review"
        Me.pending_review.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.pending_review.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.pending_review.Width = 50
        '
        'siteid
        '
        Me.siteid.HeaderText = "Site ID"
        Me.siteid.Name = "siteid"
        Me.siteid.ReadOnly = True
        Me.siteid.Width = 50
        '
        'b_setup_update
        '
        Me.b_setup_update.Location = New System.Drawing.Point(260, 224)
        Me.b_setup_update.Name = "b_setup_update"
        Me.b_setup_update.Size = New System.Drawing.Size(231, 58)
        Me.b_setup_update.TabIndex = 33
        Me.b_setup_update.Text = "Save Setup"
        Me.b_setup_update.UseVisualStyleBackColor = True
        '
        'o_tabs_web_site
        '
        Me.o_tabs_web_site.Controls.Add(Me.p_web_site_administrator)
        Me.o_tabs_web_site.Controls.Add(Me.p_web_site_contributor)
        Me.o_tabs_web_site.Location = New System.Drawing.Point(4, 25)
        Me.o_tabs_web_site.Name = "o_tabs_web_site"
        Me.o_tabs_web_site.Size = New System.Drawing.Size(772, 308)
        Me.o_tabs_web_site.TabIndex = 3
        Me.o_tabs_web_site.Text = "Web Site"
        Me.o_tabs_web_site.UseVisualStyleBackColor = True
        '
        'p_web_site_administrator
        '
        Me.p_web_site_administrator.Controls.Add(Me.Label49)
        Me.p_web_site_administrator.Controls.Add(Me.o_web_site_site_management)
        Me.p_web_site_administrator.Controls.Add(Me.o_web_site_account_web_pages)
        Me.p_web_site_administrator.Location = New System.Drawing.Point(10, 10)
        Me.p_web_site_administrator.Name = "p_web_site_administrator"
        Me.p_web_site_administrator.Size = New System.Drawing.Size(754, 285)
        Me.p_web_site_administrator.TabIndex = 58
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(163, 17)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(451, 13)
        Me.Label49.TabIndex = 53
        Me.Label49.Text = "The following buttons will launch and display the various web pages for your web " & _
            "site account."
        '
        'o_web_site_site_management
        '
        Me.o_web_site_site_management.Controls.Add(Me.b_web_site_document_list)
        Me.o_web_site_site_management.Controls.Add(Me.b_web_site_view_list)
        Me.o_web_site_site_management.Location = New System.Drawing.Point(397, 61)
        Me.o_web_site_site_management.Name = "o_web_site_site_management"
        Me.o_web_site_site_management.Size = New System.Drawing.Size(198, 112)
        Me.o_web_site_site_management.TabIndex = 52
        Me.o_web_site_site_management.TabStop = False
        Me.o_web_site_site_management.Text = "Site Management Web Pages"
        '
        'b_web_site_document_list
        '
        Me.b_web_site_document_list.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_web_site_document_list.Location = New System.Drawing.Point(6, 48)
        Me.b_web_site_document_list.Name = "b_web_site_document_list"
        Me.b_web_site_document_list.Size = New System.Drawing.Size(183, 23)
        Me.b_web_site_document_list.TabIndex = 5
        Me.b_web_site_document_list.Text = "Document List"
        Me.b_web_site_document_list.UseVisualStyleBackColor = True
        '
        'b_web_site_view_list
        '
        Me.b_web_site_view_list.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_web_site_view_list.Location = New System.Drawing.Point(6, 19)
        Me.b_web_site_view_list.Name = "b_web_site_view_list"
        Me.b_web_site_view_list.Size = New System.Drawing.Size(183, 23)
        Me.b_web_site_view_list.TabIndex = 4
        Me.b_web_site_view_list.Text = "View List"
        Me.b_web_site_view_list.UseVisualStyleBackColor = True
        '
        'o_web_site_account_web_pages
        '
        Me.o_web_site_account_web_pages.Controls.Add(Me.b_web_site_account_status)
        Me.o_web_site_account_web_pages.Controls.Add(Me.b_web_site_billing)
        Me.o_web_site_account_web_pages.Controls.Add(Me.b_web_site_my_account)
        Me.o_web_site_account_web_pages.Location = New System.Drawing.Point(178, 61)
        Me.o_web_site_account_web_pages.Name = "o_web_site_account_web_pages"
        Me.o_web_site_account_web_pages.Size = New System.Drawing.Size(198, 111)
        Me.o_web_site_account_web_pages.TabIndex = 51
        Me.o_web_site_account_web_pages.TabStop = False
        Me.o_web_site_account_web_pages.Text = "Account Web Pages"
        '
        'b_web_site_account_status
        '
        Me.b_web_site_account_status.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_web_site_account_status.Location = New System.Drawing.Point(6, 48)
        Me.b_web_site_account_status.Name = "b_web_site_account_status"
        Me.b_web_site_account_status.Size = New System.Drawing.Size(183, 23)
        Me.b_web_site_account_status.TabIndex = 2
        Me.b_web_site_account_status.Text = "Account Status"
        Me.b_web_site_account_status.UseVisualStyleBackColor = True
        '
        'b_web_site_billing
        '
        Me.b_web_site_billing.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_web_site_billing.Location = New System.Drawing.Point(6, 77)
        Me.b_web_site_billing.Name = "b_web_site_billing"
        Me.b_web_site_billing.Size = New System.Drawing.Size(183, 23)
        Me.b_web_site_billing.TabIndex = 3
        Me.b_web_site_billing.Text = "Billing"
        Me.b_web_site_billing.UseVisualStyleBackColor = True
        '
        'b_web_site_my_account
        '
        Me.b_web_site_my_account.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_web_site_my_account.Location = New System.Drawing.Point(6, 19)
        Me.b_web_site_my_account.Name = "b_web_site_my_account"
        Me.b_web_site_my_account.Size = New System.Drawing.Size(183, 23)
        Me.b_web_site_my_account.TabIndex = 1
        Me.b_web_site_my_account.Text = "My Account"
        Me.b_web_site_my_account.UseVisualStyleBackColor = True
        '
        'p_web_site_contributor
        '
        Me.p_web_site_contributor.Controls.Add(Me.Label48)
        Me.p_web_site_contributor.Controls.Add(Me.GroupBox1)
        Me.p_web_site_contributor.Controls.Add(Me.GroupBox2)
        Me.p_web_site_contributor.Location = New System.Drawing.Point(10, 10)
        Me.p_web_site_contributor.Name = "p_web_site_contributor"
        Me.p_web_site_contributor.Size = New System.Drawing.Size(754, 285)
        Me.p_web_site_contributor.TabIndex = 57
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(166, 17)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(451, 13)
        Me.Label48.TabIndex = 53
        Me.Label48.Text = "The following buttons will launch and display the various web pages for your web " & _
            "site account."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.b_web_site_view_list_contributor)
        Me.GroupBox1.Location = New System.Drawing.Point(400, 61)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(198, 84)
        Me.GroupBox1.TabIndex = 52
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Site Management Web Pages"
        '
        'b_web_site_view_list_contributor
        '
        Me.b_web_site_view_list_contributor.Location = New System.Drawing.Point(6, 19)
        Me.b_web_site_view_list_contributor.Name = "b_web_site_view_list_contributor"
        Me.b_web_site_view_list_contributor.Size = New System.Drawing.Size(183, 23)
        Me.b_web_site_view_list_contributor.TabIndex = 3
        Me.b_web_site_view_list_contributor.Text = "View List"
        Me.b_web_site_view_list_contributor.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.b_web_site_account_status_contributor)
        Me.GroupBox2.Controls.Add(Me.b_web_site_myaccount_contributor)
        Me.GroupBox2.Location = New System.Drawing.Point(181, 61)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(198, 84)
        Me.GroupBox2.TabIndex = 51
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Account Web Pages"
        '
        'b_web_site_account_status_contributor
        '
        Me.b_web_site_account_status_contributor.Location = New System.Drawing.Point(6, 48)
        Me.b_web_site_account_status_contributor.Name = "b_web_site_account_status_contributor"
        Me.b_web_site_account_status_contributor.Size = New System.Drawing.Size(183, 23)
        Me.b_web_site_account_status_contributor.TabIndex = 2
        Me.b_web_site_account_status_contributor.Text = "Account Status"
        Me.b_web_site_account_status_contributor.UseVisualStyleBackColor = True
        '
        'b_web_site_myaccount_contributor
        '
        Me.b_web_site_myaccount_contributor.Location = New System.Drawing.Point(6, 19)
        Me.b_web_site_myaccount_contributor.Name = "b_web_site_myaccount_contributor"
        Me.b_web_site_myaccount_contributor.Size = New System.Drawing.Size(183, 23)
        Me.b_web_site_myaccount_contributor.TabIndex = 1
        Me.b_web_site_myaccount_contributor.Text = "My Account"
        Me.b_web_site_myaccount_contributor.UseVisualStyleBackColor = True
        '
        'o_tabs_login
        '
        Me.o_tabs_login.Controls.Add(Me.p_login)
        Me.o_tabs_login.Location = New System.Drawing.Point(4, 25)
        Me.o_tabs_login.Name = "o_tabs_login"
        Me.o_tabs_login.Padding = New System.Windows.Forms.Padding(3)
        Me.o_tabs_login.Size = New System.Drawing.Size(772, 308)
        Me.o_tabs_login.TabIndex = 1
        Me.o_tabs_login.Text = "Login"
        Me.o_tabs_login.UseVisualStyleBackColor = True
        '
        'p_login
        '
        Me.p_login.Controls.Add(Me.l_site_name)
        Me.p_login.Controls.Add(Me.b_deactivate_2_disabled)
        Me.p_login.Controls.Add(Me.b_send_password_2)
        Me.p_login.Controls.Add(Me.b_send_password)
        Me.p_login.Controls.Add(Me.b_deactivate_2)
        Me.p_login.Controls.Add(Me.i_account_id)
        Me.p_login.Controls.Add(Me.b_deactivate)
        Me.p_login.Controls.Add(Me.b_login_2)
        Me.p_login.Controls.Add(Me.Label9)
        Me.p_login.Controls.Add(Me.l_license_error)
        Me.p_login.Controls.Add(Me.l_account_info)
        Me.p_login.Controls.Add(Me.b_login)
        Me.p_login.Controls.Add(Me.Label25)
        Me.p_login.Controls.Add(Me.i_name)
        Me.p_login.Controls.Add(Me.i_account_password)
        Me.p_login.Controls.Add(Me.l_name)
        Me.p_login.Controls.Add(Me.i_site_id)
        Me.p_login.Controls.Add(Me.Label21)
        Me.p_login.Controls.Add(Me.Label23)
        Me.p_login.Location = New System.Drawing.Point(10, 10)
        Me.p_login.Name = "p_login"
        Me.p_login.Size = New System.Drawing.Size(752, 288)
        Me.p_login.TabIndex = 53
        '
        'l_site_name
        '
        Me.l_site_name.AutoSize = True
        Me.l_site_name.Location = New System.Drawing.Point(385, 54)
        Me.l_site_name.Name = "l_site_name"
        Me.l_site_name.Size = New System.Drawing.Size(232, 13)
        Me.l_site_name.TabIndex = 82
        Me.l_site_name.Text = "                                                                           "
        '
        'b_deactivate_2_disabled
        '
        Me.b_deactivate_2_disabled.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_deactivate_2_disabled.Cursor = System.Windows.Forms.Cursors.No
        Me.b_deactivate_2_disabled.Image = CType(resources.GetObject("b_deactivate_2_disabled.Image"), System.Drawing.Image)
        Me.b_deactivate_2_disabled.Location = New System.Drawing.Point(458, 134)
        Me.b_deactivate_2_disabled.Name = "b_deactivate_2_disabled"
        Me.b_deactivate_2_disabled.Size = New System.Drawing.Size(169, 48)
        Me.b_deactivate_2_disabled.TabIndex = 79
        Me.b_deactivate_2_disabled.TabStop = False
        '
        'b_send_password_2
        '
        Me.b_send_password_2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_send_password_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_send_password_2.Image = CType(resources.GetObject("b_send_password_2.Image"), System.Drawing.Image)
        Me.b_send_password_2.Location = New System.Drawing.Point(272, 134)
        Me.b_send_password_2.Name = "b_send_password_2"
        Me.b_send_password_2.Size = New System.Drawing.Size(169, 48)
        Me.b_send_password_2.TabIndex = 77
        Me.b_send_password_2.TabStop = False
        '
        'b_send_password
        '
        Me.b_send_password.Location = New System.Drawing.Point(267, 129)
        Me.b_send_password.Name = "b_send_password"
        Me.b_send_password.Size = New System.Drawing.Size(179, 58)
        Me.b_send_password.TabIndex = 54
        Me.b_send_password.Text = "Login"
        Me.b_send_password.UseVisualStyleBackColor = True
        '
        'b_deactivate_2
        '
        Me.b_deactivate_2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_deactivate_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_deactivate_2.Image = CType(resources.GetObject("b_deactivate_2.Image"), System.Drawing.Image)
        Me.b_deactivate_2.Location = New System.Drawing.Point(458, 134)
        Me.b_deactivate_2.Name = "b_deactivate_2"
        Me.b_deactivate_2.Size = New System.Drawing.Size(169, 48)
        Me.b_deactivate_2.TabIndex = 73
        Me.b_deactivate_2.TabStop = False
        '
        'i_account_id
        '
        Me.i_account_id.Location = New System.Drawing.Point(239, 77)
        Me.i_account_id.Name = "i_account_id"
        Me.i_account_id.Size = New System.Drawing.Size(350, 20)
        Me.i_account_id.TabIndex = 51
        '
        'b_deactivate
        '
        Me.b_deactivate.Location = New System.Drawing.Point(453, 129)
        Me.b_deactivate.Name = "b_deactivate"
        Me.b_deactivate.Size = New System.Drawing.Size(179, 58)
        Me.b_deactivate.TabIndex = 55
        Me.b_deactivate.Text = "Deactivate This Installed Version"
        Me.b_deactivate.UseVisualStyleBackColor = True
        '
        'b_login_2
        '
        Me.b_login_2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.b_login_2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.b_login_2.Image = CType(resources.GetObject("b_login_2.Image"), System.Drawing.Image)
        Me.b_login_2.Location = New System.Drawing.Point(131, 134)
        Me.b_login_2.Name = "b_login_2"
        Me.b_login_2.Size = New System.Drawing.Size(123, 48)
        Me.b_login_2.TabIndex = 71
        Me.b_login_2.TabStop = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(233, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(314, 13)
        Me.Label9.TabIndex = 70
        Me.Label9.Text = "If you don't have your account information, see your Administrator"
        '
        'l_license_error
        '
        Me.l_license_error.AutoSize = True
        Me.l_license_error.ForeColor = System.Drawing.Color.Red
        Me.l_license_error.Location = New System.Drawing.Point(249, 23)
        Me.l_license_error.Name = "l_license_error"
        Me.l_license_error.Size = New System.Drawing.Size(283, 13)
        Me.l_license_error.TabIndex = 69
        Me.l_license_error.Text = "The Installed License Count Exceeds The Maximum Count"
        Me.l_license_error.Visible = False
        '
        'l_account_info
        '
        Me.l_account_info.AutoSize = True
        Me.l_account_info.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.l_account_info.Location = New System.Drawing.Point(179, 193)
        Me.l_account_info.Name = "l_account_info"
        Me.l_account_info.Size = New System.Drawing.Size(121, 13)
        Me.l_account_info.TabIndex = 53
        Me.l_account_info.Text = "Account Information"
        Me.l_account_info.Visible = False
        '
        'b_login
        '
        Me.b_login.Location = New System.Drawing.Point(126, 129)
        Me.b_login.Name = "b_login"
        Me.b_login.Size = New System.Drawing.Size(133, 58)
        Me.b_login.TabIndex = 53
        Me.b_login.Text = "Login"
        Me.b_login.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(167, 81)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(73, 13)
        Me.Label25.TabIndex = 47
        Me.Label25.Text = "Email Address"
        '
        'i_name
        '
        Me.i_name.Location = New System.Drawing.Point(239, 218)
        Me.i_name.Name = "i_name"
        Me.i_name.ReadOnly = True
        Me.i_name.Size = New System.Drawing.Size(350, 20)
        Me.i_name.TabIndex = 43
        Me.i_name.Visible = False
        '
        'i_account_password
        '
        Me.i_account_password.Location = New System.Drawing.Point(239, 103)
        Me.i_account_password.Name = "i_account_password"
        Me.i_account_password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.i_account_password.Size = New System.Drawing.Size(140, 20)
        Me.i_account_password.TabIndex = 52
        '
        'l_name
        '
        Me.l_name.AutoSize = True
        Me.l_name.Location = New System.Drawing.Point(180, 221)
        Me.l_name.Name = "l_name"
        Me.l_name.Size = New System.Drawing.Size(35, 13)
        Me.l_name.TabIndex = 45
        Me.l_name.Text = "Name"
        Me.l_name.Visible = False
        '
        'i_site_id
        '
        Me.i_site_id.FormattingEnabled = True
        Me.i_site_id.Location = New System.Drawing.Point(239, 51)
        Me.i_site_id.Name = "i_site_id"
        Me.i_site_id.Size = New System.Drawing.Size(140, 21)
        Me.i_site_id.Sorted = True
        Me.i_site_id.TabIndex = 50
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(201, 54)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(39, 13)
        Me.Label21.TabIndex = 49
        Me.Label21.Text = "Site ID"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(183, 107)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(53, 13)
        Me.Label23.TabIndex = 48
        Me.Label23.Text = "Password"
        '
        'b_refresh_count
        '
        Me.b_refresh_count.Location = New System.Drawing.Point(1174, 242)
        Me.b_refresh_count.Name = "b_refresh_count"
        Me.b_refresh_count.Size = New System.Drawing.Size(85, 23)
        Me.b_refresh_count.TabIndex = 71
        Me.b_refresh_count.Text = "Refresh Count"
        Me.b_refresh_count.UseVisualStyleBackColor = True
        Me.b_refresh_count.Visible = False
        '
        'i_queue
        '
        Me.i_queue.Location = New System.Drawing.Point(1131, 244)
        Me.i_queue.Name = "i_queue"
        Me.i_queue.ReadOnly = True
        Me.i_queue.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.i_queue.Size = New System.Drawing.Size(34, 20)
        Me.i_queue.TabIndex = 70
        Me.i_queue.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(997, 247)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(130, 13)
        Me.Label4.TabIndex = 67
        Me.Label4.Text = "Documents In The Queue"
        Me.Label4.Visible = False
        '
        'o_setup_has_changed
        '
        Me.o_setup_has_changed.AutoSize = True
        Me.o_setup_has_changed.Location = New System.Drawing.Point(1140, 281)
        Me.o_setup_has_changed.Name = "o_setup_has_changed"
        Me.o_setup_has_changed.Size = New System.Drawing.Size(119, 17)
        Me.o_setup_has_changed.TabIndex = 29
        Me.o_setup_has_changed.Text = "Setup has changed"
        Me.o_setup_has_changed.UseVisualStyleBackColor = True
        Me.o_setup_has_changed.Visible = False
        '
        'o_previous_watch_folder
        '
        Me.o_previous_watch_folder.Location = New System.Drawing.Point(1192, 310)
        Me.o_previous_watch_folder.Name = "o_previous_watch_folder"
        Me.o_previous_watch_folder.ReadOnly = True
        Me.o_previous_watch_folder.Size = New System.Drawing.Size(95, 20)
        Me.o_previous_watch_folder.TabIndex = 33
        Me.o_previous_watch_folder.Visible = False
        '
        'o_status
        '
        Me.o_status.Location = New System.Drawing.Point(0, 353)
        Me.o_status.Name = "o_status"
        Me.o_status.Size = New System.Drawing.Size(780, 22)
        Me.o_status.TabIndex = 50
        Me.o_status.Text = "StatusStrip1"
        '
        'o_login_credentials_changed
        '
        Me.o_login_credentials_changed.AutoSize = True
        Me.o_login_credentials_changed.Location = New System.Drawing.Point(1056, 85)
        Me.o_login_credentials_changed.Name = "o_login_credentials_changed"
        Me.o_login_credentials_changed.Size = New System.Drawing.Size(151, 17)
        Me.o_login_credentials_changed.TabIndex = 78
        Me.o_login_credentials_changed.Text = "Login credentials changed"
        Me.o_login_credentials_changed.UseVisualStyleBackColor = True
        Me.o_login_credentials_changed.Visible = False
        '
        'o_login_sw
        '
        Me.o_login_sw.AutoSize = True
        Me.o_login_sw.Location = New System.Drawing.Point(1056, 62)
        Me.o_login_sw.Name = "o_login_sw"
        Me.o_login_sw.Size = New System.Drawing.Size(68, 17)
        Me.o_login_sw.TabIndex = 79
        Me.o_login_sw.Text = "Login sw"
        Me.o_login_sw.UseVisualStyleBackColor = True
        Me.o_login_sw.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(1093, 313)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(96, 13)
        Me.Label5.TabIndex = 80
        Me.Label5.Text = "Prev Watch Folder"
        Me.Label5.Visible = False
        '
        'frmMainPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(780, 375)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.o_login_sw)
        Me.Controls.Add(Me.o_login_credentials_changed)
        Me.Controls.Add(Me.b_refresh_count)
        Me.Controls.Add(Me.i_queue)
        Me.Controls.Add(Me.o_status)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.o_previous_watch_folder)
        Me.Controls.Add(Me.o_setup_has_changed)
        Me.Controls.Add(Me.o_tabs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(796, 413)
        Me.MinimumSize = New System.Drawing.Size(796, 413)
        Me.Name = "frmMainPage"
        Me.Text = "Form1"
        Me.o_tabs.ResumeLayout(False)
        Me.o_tabs_process_documents.ResumeLayout(False)
        Me.p_process_files.ResumeLayout(False)
        Me.p_process_files.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.b_process_manual_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.b_folder_monitor_on_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.b_folder_monitor_off_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.o_tabs_setup.ResumeLayout(False)
        Me.p_setup.ResumeLayout(False)
        Me.p_setup.PerformLayout()
        CType(Me.b_setup_update_normal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.b_setup_update_changed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.i_category_approval_list, System.ComponentModel.ISupportInitialize).EndInit()
        Me.o_tabs_web_site.ResumeLayout(False)
        Me.p_web_site_administrator.ResumeLayout(False)
        Me.p_web_site_administrator.PerformLayout()
        Me.o_web_site_site_management.ResumeLayout(False)
        Me.o_web_site_account_web_pages.ResumeLayout(False)
        Me.p_web_site_contributor.ResumeLayout(False)
        Me.p_web_site_contributor.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.o_tabs_login.ResumeLayout(False)
        Me.p_login.ResumeLayout(False)
        Me.p_login.PerformLayout()
        CType(Me.b_deactivate_2_disabled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.b_send_password_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.b_deactivate_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.b_login_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


End Class
