' Windows form class holding the form's controls, connection settings, command values, tab page
' references and account id as shared public state that other code reads and sets. The constructor
' builds the controls. Dispose releases the designer component container before base disposal.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMainPage
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent must run first, so the WithEvents control fields are set before anything
    ''' uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure MyBase.Dispose still runs if releasing the component container
        ' throws.
        Try
            ' The container is released only on an explicit dispose, and is skipped when it was
            ' never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these controls' events.
    ''' </summary>
    Friend WithEvents o_web_site_site_management As System.Windows.Forms.GroupBox
    Friend WithEvents b_web_site_document_list As System.Windows.Forms.Button
    Friend WithEvents b_web_site_view_list As System.Windows.Forms.Button
    Friend WithEvents o_web_site_account_web_pages As System.Windows.Forms.GroupBox
    Friend WithEvents b_web_site_account_status As System.Windows.Forms.Button
    Friend WithEvents b_web_site_billing As System.Windows.Forms.Button
    Friend WithEvents b_web_site_my_account As System.Windows.Forms.Button
    Friend WithEvents p_web_site_contributor As System.Windows.Forms.Panel
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents b_web_site_view_list_contributor As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents b_web_site_account_status_contributor As System.Windows.Forms.Button
    Friend WithEvents b_web_site_myaccount_contributor As System.Windows.Forms.Button
    Friend WithEvents l_site_name As System.Windows.Forms.Label
    Friend WithEvents o_login_credentials_changed As System.Windows.Forms.CheckBox
    Friend WithEvents o_login_sw As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label

    '
    '  Database definitions
    '
    Public log_sql_statements As Integer = 0
    ''' <summary>
    ''' These strings start as Nothing, unlike the fields below that start as "".
    ''' </summary>
    Public site_id As String
    Public connect_string As String

    '
    '  assorted fields
    '
    Public fs_collector_admin_folder As String = ""

    ''' <summary>
    ''' Each cmd_ value starts as "", so an unset value reads as empty rather than Nothing.
    ''' </summary>
    Public cmd_user_id As String = ""
    Public cmd_password As String = ""
    Public cmd_site_id As String = ""
    Public cmd_source As String = ""
    Public cmd_security_code As String = ""
    Public cmd_instruction As String = ""

    ''' <summary>
    ''' Each tab reference stays Nothing until some code assigns it.
    ''' </summary>
    Public profiles_tab As TabPage
    Public delete_tab As TabPage
    Public setup_tab As TabPage
    Public web_site_tab As TabPage
    Public process_documents_tab As TabPage
    Public login_tab As TabPage

    Public account_id As String
End Class
