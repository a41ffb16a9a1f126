Imports System.Xml

Partial Public Class frmMainPage
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starting an edit in the approval grid marks the setup as changed and swaps the update button
    ''' to its changed look. The end of login puts the button back to its normal look but does not
    ''' clear o_setup_has_changed, and process_documents calls save_setup while that box is checked.
    ''' </summary>
    Private Sub i_category_approval_list_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles i_category_approval_list.CellBeginEdit
        o_setup_has_changed.Checked = True
        b_setup_update.BackColor = button_background_updated
        b_setup_update_changed.Visible = True
        b_setup_update_normal.Visible = False
    End Sub

    ''' <summary>
    ''' Ending an edit sets the same changed state again, so the flag and the button look hold even
    ''' if something reset them while the cell was open.
    ''' </summary>
    Private Sub i_category_approval_list_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles i_category_approval_list.CellEndEdit
        o_setup_has_changed.Checked = True
        b_setup_update.BackColor = button_background_updated
        b_setup_update_changed.Visible = True
        b_setup_update_normal.Visible = False
    End Sub

    ''' <summary>
    ''' A value change only raises the flag and leaves the button look alone.
    ''' </summary>
    Private Sub i_category_approval_list_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles i_category_approval_list.CellValueChanged
        o_setup_has_changed.Checked = True
    End Sub

    Private Sub b_watch_folder_Click(sender As Object, e As EventArgs) Handles b_watch_folder.Click
        Dim my_folder_valid As Integer
        Dim ofDialog As New System.Windows.Forms.FolderBrowserDialog
        Dim result As DialogResult

        ofDialog.Description = "Select the Folder"
        ofDialog.ShowNewFolderButton = False
        result = ofDialog.ShowDialog()

        ' -1 means the chosen folder is still acceptable. 0 means it has been rejected.
        my_folder_valid = -1
        ' Cancelling the dialog leaves the watch folder as it was. Any other result goes on to
        ' validation.
        If Not result = Windows.Forms.DialogResult.Cancel Then
            ' The comparison is exact and case-sensitive, so the application folder typed with
            ' different letter case is not caught here.
            If ofDialog.SelectedPath = Application.StartupPath Then
                my_folder_valid = 0
                MsgBox("The selected path cannot be the same as the application folder.  Please select a different folder.", MsgBoxStyle.Information, "Invalid Folder Selection")
            End If

            If my_folder_valid = -1 Then
                ' And does not short-circuit, so validate_folder_selection runs even for an empty
                ' path. The path is accepted only when that call returns True and the path is not
                ' empty.
                If validate_folder_selection(ofDialog.SelectedPath) = True And Not ofDialog.SelectedPath = "" Then
                    ' The old watch folder is kept in o_previous_watch_folder before the new one
                    ' replaces it.
                    o_previous_watch_folder.Text = i_watch_folder.Text
                    i_watch_folder.Text = ofDialog.SelectedPath
                    ' The queue count is refreshed at once so it reflects the newly chosen folder.
                    i_queue.Text = count_files()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Adding rows to the approval grid also counts as a setup change.
    ''' </summary>
    Private Sub i_category_approval_list_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles i_category_approval_list.RowsAdded
        o_setup_has_changed.Checked = True
    End Sub

    ''' <summary>
    ''' Checks the entered site, account and password against the portal, then shows the user's name
    ''' and a panel for their permission level. A site ID not yet in the list gets an Account entry
    ''' in MDPFSCconfig.xml. The license then decides which tabs remain, or whether a processing
    ''' pass runs at once.
    ''' </summary>
    Private Sub login()
        Dim pass_phrase As String
        Dim rc As String
        Dim config_node As XmlNode
        Dim root_node As XmlNode
        Dim account_element As XmlElement
        Dim config_subitem As XmlElement
        Dim doc As XmlDocument

        Dim user_id As String
        Dim i_user_id As String
        Dim user_password As String
        Dim i_user_password As String
        Dim my_site_id As String
        Dim my_site_id_valid As Integer
        Dim my_sql As String

        Dim config_category_approval_element As XmlElement

        ' product_id is read from rc after this call and prefixes every log entry the routine
        ' writes.
        get_product_info(rc, pass_phrase)
        product_id = rc
        mdp_log(product_id & ", Login", "Routine Begin.")
        Dim i As Integer
        b_login.BackColor = button_background_updated
        ' All three fields must be non-empty. If any is blank, nothing is checked and only the
        ' button reset at the end runs.
        If i_site_id.Text <> "" Then
            If i_account_id.Text <> "" Then
                If i_account_password.Text <> "" Then

                    my_site_id = Trim(i_site_id.Text)

                    sanitize_data(my_site_id, 1)
                    mdp_log(product_id & ", Login", "Site ID = " & my_site_id)

                    user_id = Trim(i_account_id.Text)
                    sanitize_data(user_id, 3)
                    mdp_log(product_id & ", Login", "Email Address = " & user_id)

                    user_password = Trim(i_account_password.Text)
                    ' The password is sanitized like the site ID but, unlike the site ID and user
                    ' ID, it is never logged.
                    sanitize_data(user_password, 1)

                    ' The lookup is tried up to three times and stops at the first pass that
                    ' returns rows. Every empty pass sleeps 5 seconds, the third included, so a
                    ' failed login blocks the form for 15 seconds.
                    For i = 1 To 3
                        ' Like the other queries in this form, it returns the current time as
                        ' ROWDATE and the literal [ROWEND] as the last column. The [SID] token is
                        ' left in the text handed to webdata.
                        my_sql = "SELECT *,'[" & Now() & "]' as ROWDATE,'[ROWEND]' as ROWEND "
                        my_sql = my_sql & "from v_mdp_site_user "
                        my_sql = my_sql & "where site_id = '[SID]' and "
                        my_sql = my_sql & "user_id = '" & user_id & "' and "
                        my_sql = my_sql & "password = '" & user_password & "' and "
                        my_sql = my_sql & random_and_for_query()

                        ' The query is passed through webdata_sql. ShowDialog blocks until webdata
                        ' closes, and the results are then read from webdata_rowcnt and
                        ' webdata_fields.
                        webdata_sql = my_sql
                        webdata.ShowDialog()

                        If webdata_rowcnt > 0 Then
                            mdp_log(product_id & ", Login", "Pass " & i)
                            Exit For
                        Else
                            System.Threading.Thread.Sleep(5000)
                        End If
                    Next i

                    If webdata_rowcnt > 0 Then
                        ' Row 1 is taken as the user's record. The name is shown as last_name,
                        ' then a comma and a space, then first_name.
                        i_name.Text = webdata_fields(1, get_column_id("last_name")) & ", " & webdata_fields(1, get_column_id("first_name"))
                        l_site_name.Text = webdata_fields(1, get_column_id("site_name"))

                        mdp_log(product_id & ", Login", "Permission Level = " & webdata_fields(1, get_column_id("permission_level")))
                        ' Only the exact text Administrator shows the administrator panel. Any
                        ' other value, empty included, shows the contributor panel.
                        If webdata_fields(1, get_column_id("permission_level")) = "Administrator" Then
                            p_web_site_administrator.Visible = True
                            p_web_site_contributor.Visible = False

                        Else
                            p_web_site_administrator.Visible = False
                            p_web_site_contributor.Visible = True

                        End If

                        ' 0 means the typed site ID is not among the combo box items. -1 means it
                        ' was found.
                        my_site_id_valid = 0
                        For i = 0 To i_site_id.Items.Count - 1
                            ' The raw box text is compared, not the trimmed and sanitized
                            ' my_site_id.
                            If i_site_id.Text = i_site_id.Items(i) Then
                                my_site_id_valid = -1
                                Exit For
                            End If
                        Next

                        ' What is encrypted is the trimmed box text, not the sanitized user_id
                        ' used in the query. The password below is handled the same way.
                        i_user_id = Trim(i_account_id.Text)
                        i_user_id = RijndaelSimple.Encrypt(i_user_id, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, _
                                            RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, RijndaelSimple.initVector, RijndaelSimple.keySize)

                        i_user_password = Trim(i_account_password.Text)
                        i_user_password = RijndaelSimple.Encrypt(i_user_password, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, _
                                            RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, RijndaelSimple.initVector, RijndaelSimple.keySize)

                        ' Only a site ID not already in the list adds an Account to the config
                        ' file. A known site leaves the file untouched.
                        If my_site_id_valid = 0 Then
                            doc = New XmlDocument()
                            ' The config file must exist beside the executable, since
                            ' XmlDocument.Load throws when it cannot read it.
                            doc.Load(Application.StartupPath & "\MDPFSCconfig.xml")
                            root_node = doc.DocumentElement

                            config_node = doc.SelectSingleNode("Configuration")

                            'Create the parent account element and the Site_ID, ...
                            account_element = doc.CreateElement("Account")

                            'Create config Site_ID sub item
                            config_subitem = doc.CreateElement("Site_ID")
                            config_subitem.InnerText = i_site_id.Text
                            account_element.AppendChild(config_subitem)

                            'Create config Site_Name sub item
                            config_subitem = doc.CreateElement("Site_Name")
                            config_subitem.InnerText = l_site_name.Text
                            account_element.AppendChild(config_subitem)

                            'Create config User_ID sub item
                            config_subitem = doc.CreateElement("User_ID")
                            config_subitem.InnerText = i_user_id
                            account_element.AppendChild(config_subitem)

                            'Create config User_Password sub item
                            config_subitem = doc.CreateElement("User_Password")
                            config_subitem.InnerText = i_user_password
                            account_element.AppendChild(config_subitem)

                            config_category_approval_element = doc.CreateElement("Enable_Category_Approval")

                            ' The Account is appended to the document element, so each new site
                            ' adds one more Account child. doc.Save then rewrites the whole file.
                            root_node.AppendChild(account_element)

                            doc.Save(Application.StartupPath & "\MDPFSCconfig.xml")
                            mdp_log(product_id & ", Login", "Create FSC Config XML.")
                        Else
                        End If

                        'Added logic to let users work in stand-alone mode prior to subscribing to the service.
                        get_license_info(license_type, license_expiration_date, license_sw, cmd_instruction)

                        ' OK continues. NOTLICENSED gets the stand-alone message, and every other
                        ' value is treated as the license count being reached.
                        If license_sw = "OK" Then
                            mdp_log(product_id & ", Login", "License Check = OK.")


                            ' DateDiff counts calendar days from today to the expiration date. An
                            ' expiry of yesterday gives -1 and is refused, while an expiry of
                            ' today gives 0 and still passes.
                            If DateDiff(DateInterval.Day, Now(), license_expiration_date) < 0 Then
                                mdp_log(product_id & ", Login", "Expired License.")
                                ' The message box is shown only when the program was started
                                ' without command-line arguments. The same rule applies to the
                                ' other boxes in this form.
                                If Command() = "" Then MsgBox("Your license has expired for this product.  Please check with support to resolve or update license issues.", MsgBoxStyle.OkOnly, "License Has Expired")
                                ' Removing all four pages and adding back only the login page
                                ' leaves the login tab as the only one.
                                o_tabs.TabPages.Remove(process_documents_tab)
                                o_tabs.TabPages.Remove(setup_tab)
                                o_tabs.TabPages.Remove(web_site_tab)
                                o_tabs.TabPages.Remove(login_tab)
                                o_tabs.TabPages.Add(login_tab)

                            Else
                                i_category_approval_list.Rows.Clear()
                                mdp_log(product_id & ", Login", "Read Configuration.")
                                read_configuration()
                                get_site_id_list(Application.StartupPath & "\MDPFSCconfig.xml")

                                l_account_info.Visible = True
                                l_name.Visible = True
                                i_name.Visible = True


                                ' The command instruction process runs a pass straight away
                                ' instead of showing the working tabs.
                                If cmd_instruction = "process" Then
                                    ' system_check returns -1 or 0 as Object. -1 compares equal to
                                    ' True in Visual Basic, so the pass runs only when the watch
                                    ' folder is set.
                                    If system_check() = True Then
                                        mdp_log(product_id & ", Login", "Call Process Documents.")
                                        process_documents()

                                        mdp_log(product_id & ", Login", "Return from Process Documents.")
                                    End If


                                Else
                                    ' Removing all four pages and adding them back fixes the tab
                                    ' order as process, setup, web site, login, whatever was
                                    ' showing before.
                                    o_tabs.TabPages.Remove(process_documents_tab)
                                    o_tabs.TabPages.Remove(setup_tab)
                                    o_tabs.TabPages.Remove(web_site_tab)
                                    o_tabs.TabPages.Remove(login_tab)

                                    o_tabs.TabPages.Add(process_documents_tab)
                                    o_tabs.TabPages.Add(setup_tab)
                                    o_tabs.TabPages.Add(web_site_tab)
                                    o_tabs.TabPages.Add(login_tab)

                                    p_process_files.Enabled = True
                                    p_setup.Enabled = True
                                    o_tabs.SelectedTab = o_tabs_process_documents
                                End If
                                ' The active deactivate button appears in both the process branch
                                ' and the tab branch once the license is valid.
                                b_deactivate_2.Visible = True
                                b_deactivate_2_disabled.Visible = False
                            End If
                        Else
                            mdp_log(product_id & ", Login", "Not licensed.")
                            If license_sw = "NOTLICENSED" Then
                                mdp_log(product_id & ", Login", "Not licensed in standalone mode.")
                                MsgBox("You are not licensed to use this product in stand-a-lone mode.  Please check with support@softwarevendor.example if you feel this message is being displayed in error.", MsgBoxStyle.OkOnly, "Not Licensed")
                            Else
                                mdp_log(product_id & ", Login", "Maximum license count has been reached.")
                                If Command() = "" Then MsgBox("The current license count has been reached.  One license has to be removed before your account can be activated.  Please check with support@softwarevendor.example to resolve this issue or deactivate a license to proceed.", MsgBoxStyle.OkOnly, "Max License Count Reached")
                            End If

                            l_account_info.Visible = False
                            l_name.Visible = False
                            i_name.Visible = False
                        End If

                    Else
                        ' This branch is reached only after all three lookup passes came back
                        ' empty.
                        mdp_log(product_id & ", Login", "Invalid login.")
                        If Command() = "" Then MsgBox("Invalid login.  Please check your account credentials and try again.", MsgBoxStyle.SystemModal Or MsgBoxStyle.Exclamation, "Invalid Credentials")
                        l_account_info.Visible = False
                        l_name.Visible = False
                        i_name.Visible = False
                    End If

                End If
            End If
        End If

        ' This reset runs on every exit, including when a field was blank. o_setup_has_changed is
        ' left as it is.
        b_setup_update.BackColor = button_background_normal
        b_setup_update_normal.Visible = True
        b_setup_update_changed.Visible = False

        mdp_log(product_id & ", Login", "Routine End.")

    End Sub

    Private Sub i_site_id_LostFocus(sender As Object, e As System.EventArgs) Handles i_site_id.LostFocus
        ' Focus leaving the site box hides the working tabs and account details only when the
        ' credentials were marked as changed. The flag is then cleared whatever its value was.
        If o_login_credentials_changed.Checked = True Then
            o_tabs.TabPages.Remove(process_documents_tab)
            o_tabs.TabPages.Remove(setup_tab)
            o_tabs.TabPages.Remove(web_site_tab)

            l_account_info.Visible = False
            l_name.Visible = False
            i_name.Visible = False

            ' o_login_sw is checked only while b_login_2_Click runs, so the site name survives a
            ' focus change caused by the login itself.
            If o_login_sw.Checked = False Then l_site_name.Text = ""

            b_deactivate_2.Visible = False
            b_deactivate_2_disabled.Visible = True
        End If

        o_login_credentials_changed.Checked = False
    End Sub

    Private Sub i_site_id_SelectedIndexChanged(sender As Object, e As EventArgs) Handles i_site_id.SelectedIndexChanged
        Dim site_id As String = ""
        Dim user_id As String = ""
        Dim user_password As String = ""
        Dim site_name As String = ""

        'Reset tabs
        turn_off_monitoring()
        o_tabs.TabPages.Remove(process_documents_tab)
        o_tabs.TabPages.Remove(setup_tab)
        o_tabs.TabPages.Remove(web_site_tab)

        l_account_info.Visible = False
        l_name.Visible = False
        i_name.Visible = False
        l_site_name.Text = ""

        b_deactivate_2.Visible = False
        b_deactivate_2_disabled.Visible = True


        site_id = i_site_id.Text
        get_user_id_and_password(site_id, site_name, user_id, user_password)
        ' The stored credentials fill the form only when both the user ID and the password come
        ' back non-empty. Otherwise the previous account values stay in the boxes.
        If user_id <> "" And user_password <> "" Then
            l_site_name.Text = site_name

            i_account_id.Text = user_id
            i_account_password.Text = user_password

        Else
            If Command() = "" Then MsgBox("No account information found for the specified site id.", MsgBoxStyle.OkOnly, "No Account Information")

        End If
    End Sub

    ''' <summary>
    ''' Returns -1 when processing may go ahead and 0 when it may not. Callers compare the result
    ''' with True, which matches only -1.
    ''' </summary>
    Private Function system_check()
        Dim msg As String = ""
        Dim my_rc As Integer = -1

        ' A blank watch folder is the only condition checked. Each failure appends one line to
        ' msg.
        If i_watch_folder.Text = "" Then
            msg = msg & "- The Target Folder on the Setup Tab is blank" & vbCrLf
            my_rc = 0
        End If

        If Not (msg = "") And Command() = "" Then MsgBox("This function cannot be performed due to the following reason(s):" & vbCrLf & vbCrLf & msg, MsgBoxStyle.SystemModal, "Processing Error")
        Return my_rc
    End Function

    Private Sub t_folder_monitor_Tick(sender As Object, e As EventArgs) Handles t_folder_monitor.Tick
        Dim new_interval_text As String

        ' The timer is off while the pass runs, so process_documents records it as off and leaves
        ' it off. The handler switches it back on afterwards.
        t_folder_monitor.Enabled = False
        If system_check() = True Then
            process_documents()
        End If

        i_queue.Text = count_files()

        o_status.Items.Clear()
        o_status.Items.Add("Last Document Queue Update:  " & Now())

        t_folder_monitor.Enabled = True
        new_interval_text = i_monitor_interval.Text
        ' " Minutes" must be removed before " Minute", or "5 Minutes" would become "5s". "5
        ' Minutes" gives 5, which is 300000 ms, and "1 Minute" gives 60000 ms.
        new_interval_text = Replace(new_interval_text, " Minutes", "")
        new_interval_text = Replace(new_interval_text, " Minute", "")

        ' CDbl accepts fractions, so "0.5" gives 30000 ms. Text that is still not a number after
        ' the suffixes are removed makes CDbl throw.
        t_folder_monitor.Interval = CInt(CDbl(new_interval_text) * 60000)

    End Sub

    Private Sub b_refresh_count_Click(sender As Object, e As EventArgs) Handles b_refresh_count.Click
        i_queue.Text = count_files()
    End Sub

    Private Sub i_monitor_interval_SelectedIndexChanged(sender As Object, e As EventArgs) Handles i_monitor_interval.SelectedIndexChanged
        Dim new_interval_text As String

        ' The new interval is applied at once only while b_folder_monitor_off_2 is visible.
        ' Otherwise the timer keeps its old interval until the tick handler recomputes it.
        If b_folder_monitor_off_2.Visible = True Then
            new_interval_text = i_monitor_interval.Text
            new_interval_text = Replace(new_interval_text, " Minutes", "")
            new_interval_text = Replace(new_interval_text, " Minute", "")

            t_folder_monitor.Interval = CInt(CDbl(new_interval_text) * 60000)
        End If


    End Sub

    Private Sub b_login_2_Click(sender As Object, e As System.EventArgs) Handles b_login_2.Click
        o_status.Items.Add("Login in progress...")
        turn_off_monitoring()

        b_login.BackColor = button_background_updated
        ' o_login_sw stays checked for the whole login so the LostFocus handler keeps the site
        ' name.
        o_login_sw.Checked = True
        ' And does not short-circuit, so software_message runs even when user_message returns
        ' False. Login happens only when both return True.
        If user_message() = True And software_message() = True Then
            login()
            ' The credentials-changed flag is cleared only after a login was attempted.
            o_login_credentials_changed.Checked = False
        End If
        o_login_sw.Checked = False
        b_login.BackColor = button_background_normal
        o_status.Items.Clear()
    End Sub

    ''' <summary>
    ''' Fetches the active messages for SYSTEM and for this site and shows them in one box. It
    ''' returns False only when a SYSTEM message has user_lockout set to Y.
    ''' </summary>
    Private Function user_message()
        Dim my_sql As String
        Dim return_code As Integer
        Dim return_message As String

        Dim my_message As String
        Dim my_message_text As String
        Dim my_user_lockout As String
        Dim my_site_id As String
        Dim my_user_id As String
        Dim my_repeating As String

        my_sql = "SELECT *,'[" & Now() & "]' as ROWDATE,'[ROWEND]' as ROWEND " & _
             "from mdp_user_message " & _
             "where site_id in ('SYSTEM','[SID]') and active = 'Y' and product_id = '' and " & _
             random_and_for_query() & _
             " order by site_id desc"

        webdata_sql = my_sql
        webdata.ShowDialog()
        return_code = 0
        return_message = ""
        my_message_text = ""
        Dim i As Integer
        ' Rows 1 to webdata_rowcnt - 1 are read, the same range process_documents walks.
        For i = 1 To webdata_rowcnt - 1
            my_message = webdata_fields(i, get_column_id("message"))
            my_user_lockout = webdata_fields(i, get_column_id("user_lockout"))
            my_site_id = webdata_fields(i, get_column_id("site_id"))
            my_user_id = webdata_fields(i, get_column_id("user_id"))
            my_repeating = webdata_fields(i, get_column_id("repeating"))
            ' A SYSTEM message gets a SERVICE MESSAGE header. A site message is preceded by an
            ' underline only when text is already collected. SYSTEM A followed by site message B
            ' gives the header, A, a blank line, the underline, a blank line, then B.
            If my_site_id = "SYSTEM" Then
                If my_user_lockout = "Y" Then
                    ' A lockout row still adds its text, so the user sees why the login is
                    ' refused.
                    return_code = -1
                End If
                return_message = return_message & "SERVICE MESSAGE" & vbCrLf & my_message & vbCrLf & vbCrLf
                my_message_text = my_message_text & " - " & my_message
            Else
                If Not return_message = "" Then return_message = return_message & "_____________" & vbCrLf & vbCrLf
                return_message = return_message & my_message & vbCrLf
                my_message_text = my_message_text & " - " & my_message
            End If
        Next i

        If Not return_message = "" Then
            If Command() = "" Then
                mdp_log(product_id & ",  User Message", my_message_text)
                MsgBox(return_message, MsgBoxStyle.Exclamation, "Service Alert")
            End If

            ' my_site_id and my_repeating hold the values of the last row read, so that row alone
            ' decides whether messages are deactivated. This also happens on runs started with
            ' arguments, where nothing was shown.
            If Not my_site_id = "SYSTEM" Then
                If my_repeating = "Y" Then
                Else
                    ' The update matches only on site_id, so it deactivates every active message
                    ' for the site, not just the ones shown.
                    my_sql = "update mdp_user_message set active = 'N' "
                    my_sql = my_sql & "where site_id = '[SID]' "
                    my_sql = my_sql & "and " & random_and_for_query()
                    webdata_sql = my_sql
                    webdata.ShowDialog()
                End If
            End If
        End If

        If return_code = -1 Then
            Return (False)
        Else
            Return (True)
        End If


    End Function

End Class
