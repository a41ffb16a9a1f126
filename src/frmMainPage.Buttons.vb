Partial Public Class frmMainPage
    Inherits System.Windows.Forms.Form


#Region "System Initialization"


    ''' <summary>
    ''' Reads the active user messages for this product and returns False only when a newer version
    ''' is found, the program was started with no command-line arguments and the message's
    ''' user_lockout is "Y". Every other path returns True, including the case where no message row
    ''' comes back.
    ''' </summary>
    Private Function software_message()
        Dim i_update As Integer
        Dim s_user_lockout, s_user_id As String

        'When starting up the application, we need to check the "User Messages" table on the web site.
        'This table will have entries indicating if there is a problem or requirement to update this application.
        Dim s_sql As String

        s_sql = "SELECT *," & "'[" & Now & "]'" & " as ROWDATE,'[ROWEND]' as ROWEND " &
                "from mdp_user_message where site_id in ('SYSTEM','[SID]') and active = 'Y' and product_id = 'FSC' and " &
                generic_functions.random_and_for_query() &
                " order by site_id desc"
        ' The query runs through the shared webdata dialog. webdata_sql is set first and
        ' ShowDialog runs it. The results are then read from webdata_rowcnt and
        ' webdata_fields(row, get_column_id(name)), where row 1 is the first row.
        webdata_sql = s_sql

        webdata.ShowDialog()

        i_update = 0

        Dim s_message As String = ""
        Dim s_notice As String = ""

        ' Only the first returned row is read, and any further messages are ignored.
        If webdata_rowcnt > 0 Then
            s_message = webdata_fields(1, get_column_id("message"))
            s_user_lockout = webdata_fields(1, get_column_id("user_lockout"))
            Dim s_site_id As String = webdata_fields(1, get_column_id("site_id"))
            s_user_id = webdata_fields(1, get_column_id("user_id"))
            Dim s_repeating As String = webdata_fields(1, get_column_id("repeating"))

            ' This query joins products to messages and sorts by major and then minor version,
            ' both descending, so row 1 holds the highest active version.
            s_sql = "SELECT dbo.mdp_product.product_name, dbo.mdp_product.version_major, dbo.mdp_product.version_minor, " & _
                    "dbo.mdp_product.version_revision, dbo.mdp_product.release_date, " & _
                    "dbo.mdp_product.release_type, dbo.mdp_product.active," & "'[" & Now & "]'" & " as ROWDATE,'[ROWEND]' as ROWEND "
            s_sql = s_sql & "FROM dbo.mdp_user_message INNER JOIN " & _
                    "dbo.mdp_product ON dbo.mdp_user_message.product_id = dbo.mdp_product.product_id "
            s_sql = s_sql & "WHERE     (dbo.mdp_product.active = 'Y') and (dbo.mdp_product.product_id = 'FSC') and " & generic_functions.random_and_for_query() & _
                    " order by dbo.mdp_product.version_major desc, dbo.mdp_product.version_minor desc"
            webdata_sql = s_sql

            webdata.ShowDialog()

            Dim s_version_major, s_version_minor, s_version_revision As String

            s_version_major = webdata_fields(1, get_column_id("version_major"))
            s_version_minor = webdata_fields(1, get_column_id("version_minor"))
            s_version_revision = webdata_fields(1, get_column_id("version_revision"))

            Dim i_new_version_found As Integer = 0
            ' For example, running 2.5 against a row of 2.7 takes the ElseIf branch and flags an
            ' update. Running 3.0 against 2.9 leaves the flag at 0, because only a smaller major,
            ' or an equal major with a smaller minor, counts. Both columns go through CDbl, so a
            ' non-numeric value throws here.
            If My.Application.Info.Version.Major < CDbl(s_version_major) Then
                i_new_version_found = -1
            ElseIf My.Application.Info.Version.Major = CDbl(s_version_major) Then
                If My.Application.Info.Version.Minor < CDbl(s_version_minor) Then
                    i_new_version_found = -1
                End If
            End If

            If i_new_version_found = -1 Then
                ' Command() returns the command-line arguments, so the notice, the lockout and the
                ' deactivation below happen only when the program starts with none.
                If Command() = "" Then
                    'If [x] pressed from the systray icon, do not pop this update window.
                    'Only allow multiple updates from systray icon.

                    s_notice = "A New Software Version Is Now Available" & vbCrLf & vbCrLf

                    s_notice = s_notice + "Version " & s_version_major & "." & s_version_minor & " is currently available " & _
                             "for download on www.vendor-portal.example." & vbCrLf & vbCrLf

                    ' Only an exact "Y" locks the user out. Any other value still shows the notice
                    ' but lets the function return True.
                    If s_user_lockout = "Y" Then
                        i_update = -1
                        s_notice = s_notice + "You will not be able to log back in with this application " & _
                                 "until the new version is upgraded.  This is due to added functionality that requires the new version."
                        generic_functions.mdp_log(generic_functions.product_id & ",  User Message", "New version required before using this application again.")
                    Else
                        i_update = 0
                    End If

                    MsgBox(s_notice, MsgBoxStyle.Exclamation, "New Software Update")

                    ' Only "N" marks this site's active messages inactive, so a non-lockout notice
                    ' is shown once while a lockout message stays active and shows on every start.
                    ' Rows with site_id 'SYSTEM' are not matched by this update and stay active. A
                    ' value that is neither "Y" nor "N" leaves the row active without locking out.
                    If s_user_lockout = "N" Then
                        s_sql = "update mdp_user_message set active = 'N' "
                        s_sql = s_sql & "where site_id = '[SID]' "
                        s_sql = s_sql & "and product_id = 'FSC' "
                        s_sql = s_sql & "and active = 'Y' "
                        s_sql = s_sql & "and " & generic_functions.random_and_for_query()

                        webdata_sql = s_sql

                        webdata.ShowDialog()
                    End If


                End If
            End If
        End If

        ' -1 is the value this file uses for a set flag.
        If i_update = -1 Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region


#Region "Folder Monitoring"

    ''' <summary>
    ''' Starts the one-second folder timer and swaps the on and off buttons, so only the one that
    ''' applies is visible.
    ''' </summary>
    Private Sub b_folder_monitor_on_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_folder_monitor_on_2.Click

        t_folder_monitor.Interval = 1000
        b_folder_monitor.BackColor = button_background_updated
        b_folder_monitor_off_2.Visible = True
        b_folder_monitor_on_2.Visible = False
        t_folder_monitor.Enabled = True

    End Sub

    Private Sub b_folder_monitor_off_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_folder_monitor_off_2.Click

        turn_off_monitoring()

    End Sub

    ''' <summary>
    ''' Called from b_folder_monitor_off_2_Click. It stops the timer and undoes the button changes
    ''' made by the on click.
    ''' </summary>
    Private Sub turn_off_monitoring()

        t_folder_monitor.Enabled = False
        b_folder_monitor.BackColor = button_background_normal
        b_folder_monitor_off_2.Visible = False
        b_folder_monitor_on_2.Visible = True

    End Sub

#End Region


#Region "Document Processing"

    Private Sub b_process_manual_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_process_manual_2.Click

        ' system_check must return True first; otherwise nothing is processed and no message
        ' appears. The wait cursor and the highlighted button stay until process_documents
        ' returns, and the finish message is shown system-modal.
        If system_check() = True Then
            Cursor = Cursors.WaitCursor
            b_process_manual.BackColor = button_background_updated
            process_documents()
            b_process_manual.BackColor = button_background_normal
            MsgBox("All source files have been processed.", MsgBoxStyle.SystemModal + MsgBoxStyle.Information, "Document Processing Finished")
            Cursor = Cursors.Default
        End If

    End Sub

#End Region


#Region "Save Setup"

    Private Sub b_setup_update_changed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_setup_update_changed.Click

        ' EndEdit commits a cell still being edited in the category grid, such as a check box just
        ' clicked, so save_setup sees its new value.
        i_category_approval_list.EndEdit()

        save_setup()

        ' After saving, the highlighted save button shown by i_watch_folder_TextChanged is swapped
        ' back to the normal one.
        b_setup_update.BackColor = button_background_normal
        b_setup_update_changed.Visible = False
        b_setup_update_normal.Visible = True

    End Sub

#End Region


#Region "Deactivate License"

    Private Sub b_deactivate_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_deactivate_2.Click

        deactivate_license()

    End Sub


    ''' <summary>
    ''' Removes this machine's license and client folder records on the server, then hides the tabs
    ''' and account fields that need a license.
    ''' </summary>
    Private Sub deactivate_license()

        Dim s_account_id As String
        Dim s_sql As String

        mdp_log(product_id & ", Deactivate License", "Routine Begin.")

        b_deactivate.BackColor = button_background_updated
        ' YesNoCancel offers three choices but only Yes proceeds. No and Cancel just restore the
        ' button colour and log the end of the routine.
        Dim i_ans As Integer = MsgBox("Are you sure you want to deactivate this license?", MsgBoxStyle.SystemModal + MsgBoxStyle.YesNoCancel, "Deactivate License")

        If i_ans = MsgBoxResult.Yes Then
            s_sql = "SELECT account_id," & "'[" & Now & "]'" & " as ROWDATE,'[ROWEND]' as ROWEND "
            s_sql = s_sql & "from mdp_site "
            s_sql = s_sql & "where site_id = '[SID]' "
            s_sql = s_sql & "and " & random_and_for_query()

            webdata_sql = s_sql

            webdata.ShowDialog()

            ' If no mdp_site row comes back for the site, nothing is deleted and the form stays as
            ' it was.
            If webdata_rowcnt > 0 Then
                s_account_id = webdata_fields(1, get_column_id("account_id"))

                ' Each value placed in a quoted literal has its single quotes doubled, so a user
                ' name such as O'Brien becomes 'O''Brien' in the statement. The license row is
                ' matched on account, machine name, product and Windows user name.
                s_sql = "delete mdp_license "
                s_sql = s_sql & "where account_id = '" & Replace(s_account_id, "'", "''") & "' "
                s_sql = s_sql & "and computer_id = '" & Replace(Environment.MachineName.ToString, "'", "''") & "' "
                s_sql = s_sql & "and product_id = 'FSC' "
                s_sql = s_sql & "and license_id = '" & Replace(Environment.UserName.ToString, "'", "''") & "' "
                s_sql = s_sql & "and " & generic_functions.random_and_for_query()
                webdata_sql = s_sql
                webdata.ShowDialog()

                ' Folder rows are matched on site, machine and the same Windows user name that the
                ' license row used as license_id.
                s_sql = "delete mdp_client_folder "
                s_sql = s_sql & "where site_id = '[SID]' "
                s_sql = s_sql & "and computer_id = '" & Replace(Environment.MachineName.ToString, "'", "''") & "' "
                s_sql = s_sql & "and client_application = 'FSC' "
                s_sql = s_sql & "and security_id = '" & Replace(Environment.UserName.ToString, "'", "''") & "' "
                s_sql = s_sql & "and " & random_and_for_query()
                webdata_sql = s_sql
                webdata.ShowDialog()

                ' The same controls are hidden here as in the credential LostFocus handlers below.
                ' The disabled deactivate button then takes the place of the active one.
                o_tabs.TabPages.Remove(process_documents_tab)
                o_tabs.TabPages.Remove(setup_tab)
                o_tabs.TabPages.Remove(web_site_tab)
                l_account_info.Visible = False
                l_name.Visible = False
                i_name.Visible = False
                b_deactivate_2.Visible = False
                b_deactivate_2_disabled.Visible = True

            End If

        End If

        b_deactivate.BackColor = button_background_normal

        mdp_log(product_id & ", Deactivate License", "Routine End.")

    End Sub

#End Region


#Region "Send Password"

    Private Sub b_send_password_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_send_password_2.Click

        ' Acts only when webdata_url is exactly the production query address. Any other address,
        ' such as a local one, just shows the development message.
        If webdata_url = "http://www.vendor-portal.example/dbquery/dbquery_mdp.aspx" Then
            If i_account_id.Text <> "" Then
                If i_site_id.Text = "802682405" Or i_site_id.Text = "741291070" Then
                    System.Diagnostics.Process.Start("http://www.vendor-portal.example/senddemoaccount.aspx")
                Else
                    System.Diagnostics.Process.Start(Chr(34) & "http://www.vendor-portal.example/sendpw.aspx?b_submit=Y&email_address=" & Uri.EscapeDataString(i_account_id.Text) & Chr(34))
                End If
            Else
                MsgBox("To request your password, you must enter a valid PriveLio email Address.", MsgBoxStyle.SystemModal + MsgBoxStyle.Question + MsgBoxStyle.Critical, "Email Address Required")
            End If
        Else
            MsgBox("In development mode.")
        End If

    End Sub

#End Region


#Region "Save Setup Changed Information"

    ''' <summary>
    ''' Any change to the watch folder text raises TextChanged, including a value set by code. The
    ''' setup is then marked changed and the save button stays highlighted until
    ''' b_setup_update_changed_Click saves.
    ''' </summary>
    Private Sub i_watch_folder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles i_watch_folder.TextChanged

        o_setup_has_changed.Checked = True
        b_setup_update.BackColor = button_background_updated
        b_setup_update_changed.Visible = True
        b_setup_update_normal.Visible = False

    End Sub

#End Region


#Region "Launch Web Pages"

    Private Sub b_web_site_my_account_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_web_site_my_account.Click

        Dim s_querystring As String

        s_querystring = i_site_id.Text & "|" & _
                        i_account_id.Text & "|" & _
                        i_account_password.Text & "|" & _
                        "/myaccount.aspx"

        s_querystring = RijndaelSimple.Encrypt(s_querystring, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, _
                                               RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, _
                                               RijndaelSimple.initVector, RijndaelSimple.keySize)

        launch_web_page(s_querystring)


    End Sub

    Private Sub b_web_site_account_status_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_web_site_account_status.Click

        Dim s_querystring As String

        s_querystring = i_site_id.Text & "|" & _
                        i_account_id.Text & "|" & _
                        i_account_password.Text & "|" & _
                        "/admin/account_status.aspx"

        s_querystring = RijndaelSimple.Encrypt(s_querystring, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, _
                                               RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, _
                                               RijndaelSimple.initVector, RijndaelSimple.keySize)

        launch_web_page(s_querystring)

    End Sub

    Private Sub b_web_site_billing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_web_site_billing.Click

        Dim s_querystring As String

        s_querystring = i_site_id.Text & "|" & _
                        i_account_id.Text & "|" & _
                        i_account_password.Text & "|" & _
                        "/admin/billing.aspx"

        s_querystring = RijndaelSimple.Encrypt(s_querystring, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, _
                                               RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, _
                                               RijndaelSimple.initVector, RijndaelSimple.keySize)

        launch_web_page(s_querystring)

    End Sub

    Private Sub b_web_site_view_list_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_web_site_view_list.Click

        Dim s_querystring As String

        s_querystring = i_site_id.Text & "|" & _
                        i_account_id.Text & "|" & _
                        i_account_password.Text & "|" & _
                        "/admin/view_list.aspx"

        s_querystring = RijndaelSimple.Encrypt(s_querystring, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, _
                                               RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, _
                                               RijndaelSimple.initVector, RijndaelSimple.keySize)

        launch_web_page(s_querystring)

    End Sub

    Private Sub b_web_site_document_list_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_web_site_document_list.Click

        Dim s_querystring As String

        s_querystring = i_site_id.Text & "|" & _
                        i_account_id.Text & "|" & _
                        i_account_password.Text & "|" & _
                        "/admin/document.aspx"

        s_querystring = RijndaelSimple.Encrypt(s_querystring, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, _
                                               RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, _
                                               RijndaelSimple.initVector, RijndaelSimple.keySize)

        launch_web_page(s_querystring)

    End Sub

    ''' <summary>
    ''' The contributor buttons send the same strings as their matching non-contributor buttons, so
    ''' both open the same pages.
    ''' </summary>
    Private Sub b_web_site_myaccount_contributor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_web_site_myaccount_contributor.Click

        Dim s_querystring As String

        s_querystring = i_site_id.Text & "|" & _
                        i_account_id.Text & "|" & _
                        i_account_password.Text & "|" & _
                        "/myaccount.aspx"

        s_querystring = RijndaelSimple.Encrypt(s_querystring, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, _
                                               RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, _
                                               RijndaelSimple.initVector, RijndaelSimple.keySize)

        launch_web_page(s_querystring)


    End Sub

    Private Sub b_web_site_account_status_contributor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_web_site_account_status_contributor.Click

        Dim s_querystring As String

        s_querystring = i_site_id.Text & "|" & _
                        i_account_id.Text & "|" & _
                        i_account_password.Text & "|" & _
                        "/admin/account_status.aspx"

        s_querystring = RijndaelSimple.Encrypt(s_querystring, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, _
                                               RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, _
                                               RijndaelSimple.initVector, RijndaelSimple.keySize)

        launch_web_page(s_querystring)

    End Sub

    Private Sub b_web_site_view_list_contributor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_web_site_view_list_contributor.Click

        Dim s_querystring As String

        s_querystring = i_site_id.Text & "|" & _
                        i_account_id.Text & "|" & _
                        i_account_password.Text & "|" & _
                        "/admin/view_list.aspx"

        s_querystring = RijndaelSimple.Encrypt(s_querystring, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, _
                                               RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, _
                                               RijndaelSimple.initVector, RijndaelSimple.keySize)

        launch_web_page(s_querystring)

    End Sub

    ''' <summary>
    ''' The host is chosen by whether webdata_url contains "localhost" in any letter case. The
    ''' encrypted text is appended after "?" as it is.
    ''' </summary>
    Public Sub launch_web_page(ByVal querystring)

        If InStr(LCase(webdata_url), "localhost") > 0 Then
            System.Diagnostics.Process.Start("http://localhost:10269/admin/autologin.aspx?" & querystring)
        Else
            System.Diagnostics.Process.Start("http://www.vendor-portal.example/admin/autologin.aspx?" & querystring)
        End If

    End Sub

#End Region


#Region "Save Setup If Flag Changed"

    ''' <summary>
    ''' Unlike a watch folder edit, a grid click only sets the changed flag and does not highlight
    ''' the save button.
    ''' </summary>
    Private Sub i_category_approval_list_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles i_category_approval_list.CellContentClick

        o_setup_has_changed.Checked = True

    End Sub

#End Region


#Region "Login Credentials Changed"

    ''' <summary>
    ''' If the site, account or password text changed since the last check, leaving this field
    ''' removes the licensed tabs and account details, the same as after deactivation. The flag is
    ''' cleared either way, so the next focus loss acts only on new edits.
    ''' </summary>
    Private Sub i_account_id_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles i_account_id.LostFocus

        If o_login_credentials_changed.Checked = True Then
            o_tabs.TabPages.Remove(process_documents_tab)
            o_tabs.TabPages.Remove(setup_tab)
            o_tabs.TabPages.Remove(web_site_tab)
            l_account_info.Visible = False
            l_name.Visible = False
            i_name.Visible = False
            b_deactivate_2.Visible = False
            b_deactivate_2_disabled.Visible = True
        End If

        o_login_credentials_changed.Checked = False

    End Sub

    ''' <summary>
    ''' Text set by code also raises TextChanged and so sets this flag.
    ''' </summary>
    Private Sub i_account_id_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles i_account_id.TextChanged

        o_login_credentials_changed.Checked = True

    End Sub

    ''' <summary>
    ''' Works the same way as i_account_id_LostFocus, for the password field.
    ''' </summary>
    Private Sub i_account_password_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles i_account_password.LostFocus

        If o_login_credentials_changed.Checked = True Then
            o_tabs.TabPages.Remove(process_documents_tab)
            o_tabs.TabPages.Remove(setup_tab)
            o_tabs.TabPages.Remove(web_site_tab)
            l_account_info.Visible = False
            l_name.Visible = False
            i_name.Visible = False
            b_deactivate_2.Visible = False
            b_deactivate_2_disabled.Visible = True
        End If

        o_login_credentials_changed.Checked = False

    End Sub

    Private Sub i_account_password_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles i_account_password.TextChanged

        o_login_credentials_changed.Checked = True

    End Sub

    ''' <summary>
    ''' The site id sets the same flag that the account and password LostFocus handlers read.
    ''' </summary>
    Private Sub i_site_id_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles i_site_id.TextChanged

        o_login_credentials_changed.Checked = True

    End Sub

    Private Sub b_setup_update_normal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_setup_update_normal.Click

    End Sub

#End Region


#Region "Do Not Change"

    ''' <summary>
    ''' The first buttons forward to their second-button handlers, so both buttons run the same
    ''' code.
    ''' </summary>
    Private Sub b_login_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_login.Click

        b_login_2_Click(sender, e)

    End Sub

    Private Sub b_send_password_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_send_password.Click

        b_send_password_2_Click(sender, e)

    End Sub

    ''' <summary>
    ''' Deactivates only while b_deactivate_2 is visible, so after a deactivation or a credential
    ''' change this button does nothing.
    ''' </summary>
    Private Sub b_deactivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles b_deactivate.Click

        If b_deactivate_2.Visible = True Then
            deactivate_license()
        End If

    End Sub

#End Region


End Class
