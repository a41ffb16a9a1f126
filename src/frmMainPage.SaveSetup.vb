Imports System.Xml
Imports System.IO

Partial Public Class frmMainPage
    Inherits Form

    ''' <summary>
    ''' Saves the setup form in a fixed order, and each step depends on the one before it. First it
    ''' checks the form. Then it rebuilds MDPFSCconfig.xml through a temporary file and moves files
    ''' out of any previous watch folder. Next it brings the DOCUMENT and PROFILE rows in
    ''' mdp_client_folder into line with the form. Last, it rewrites pending document XML files to
    ''' match the approval grid and clears the change flag.
    ''' </summary>
    Private Sub save_setup()
        'V3.2.0.0 - New version begin with this sub.
        '
        'Save the information collected in the setup form.
        '
        Dim sqltext As String
        mdp_log(product_id + ", Save Setup", "Routine Begin.")
        '
        'A directory is required in order to monitor new files.  The form should be filled in.
        '
        Dim proceed_is_ok As Integer = -1
        ' Flags in this routine use -1 for yes and 0 for no, as do log_sql_statements and
        ' approvals_deleted. A blank watch folder sends control to the "No change" branch at the
        ' bottom, even when o_setup_has_changed is checked, and that message then adds the
        ' blank-folder note.
        If i_watch_folder.Text = "" Then
            proceed_is_ok = 0
        End If
        '
        'The XML routine is checking for a certain XML 'entity' at all times.
        '   It is simpler to eliminate XML entities and rewrite it.  New entities can then
        '   be written accurately.
        '
        If o_setup_has_changed.Checked = True And proceed_is_ok = -1 Then

            '
            'Verify that each category requiring email approval has a approval Email Address.
            '
            Dim email_addresses_complete As Integer = -1
            ' Grid columns as used throughout: 0 is the Required checkbox, 1 is the category name,
            ' 2 is the approval email and 3 is Pending Review. A row needs an email only when
            ' Pending Review is off and Required is on. For example, a row of (True, "Invoices",
            ' "", False) fails the check, but the same row with column 3 True passes. The loop
            ' stops at the first failing row.
            For i = 0 To i_category_approval_list.RowCount - 1
                If i_category_approval_list.Rows.Item(i).Cells(3).Value = False Then
                    If i_category_approval_list.Rows.Item(i).Cells(0).Value = True Then
                        If i_category_approval_list.Rows.Item(i).Cells(2).Value = "" Then
                            email_addresses_complete = 0
                            Exit For
                        End If
                    End If
                End If
            Next
            '
            If email_addresses_complete = -1 Then
                ' Holds the Enable_Category_Approval text of the Account currently being copied.
                ' It is reset for each Account.
                Dim approval_required As String
                ' Has rows 0 to 100 and columns 0 to 4. It holds the Approval entries of one
                ' Account at a time, and column 4 is never filled by this routine.
                Dim category_array(100, 4) As String '(x,0)=category, (x,1)=required, (x,2)=email, (x,3)=review
                ' Array.Clear sets every slot to Nothing. VB string comparison treats Nothing as
                ' equal to "", so a cleared slot counts as empty in the check at 145.
                Array.Clear(category_array, category_array.GetLowerBound(0), category_array.Length)
                '
                'Open a new file to write to.
                '
                Dim xmlout As XmlTextWriter = New XmlTextWriter(Application.StartupPath + "\newconfig.xml", Nothing)
                ' Indentation only takes effect together with Formatting.Indented. Each nesting
                ' level of the new config is indented by two characters.
                xmlout.Indentation = 2
                xmlout.Formatting = Formatting.Indented
                ' Opens the root Configuration element. It and the document are closed at 232
                ' after the Try, so newconfig.xml is well formed even when reading the old config
                ' failed partway.
                xmlout.WriteStartDocument()
                xmlout.WriteStartElement("Configuration")

                '
                'Read the original file and copy all entities except the variables modified by this form.
                '
                Dim original_site_id As String = ""
                ' These original_* values are declared outside the Account loop and are not reset
                ' per Account. A missing child element keeps the value from the previous Account.
                ' The pending-files section near the end also reuses and overwrites them.
                Dim original_site_name As String = ""
                Dim original_user_id As String = ""
                Dim original_user_password As String = ""
                Dim xmldoc As XmlDocument
                ' Stays 0 unless the read-and-copy loop finishes without an exception. It decides
                ' at 238 whether the rebuilt file replaces the real one.
                Dim config_read As Integer = 0
                Try
                    xmldoc = New XmlDocument()
                    ' With no resolver, Load does not fetch external DTDs or entities referenced
                    ' by the file.
                    xmldoc.XmlResolver = Nothing
                    ' A missing or malformed MDPFSCconfig.xml throws here. The empty Catch then
                    ' leaves config_read at 0, so the existing file is not replaced.
                    xmldoc.Load(Application.StartupPath + "\MDPFSCconfig.xml")
                    Dim account_list As XmlNodeList
                    ' GetElementsByTagName returns every Account element in the file in document
                    ' order, wherever it sits.
                    account_list = xmldoc.GetElementsByTagName("Account")
                    Dim configrec As XmlNode
                    Dim j As Integer
                    Dim attribute_name As String = ""
                    Dim attribute_value As String = ""
                    Dim original_upload_folder As String = ""

                    For Each configrec In account_list
                        ' Per Account, j restarts at -1 so the first Approval lands in row 0. The
                        ' category table, approval flag and upload folder are also cleared so
                        ' nothing leaks between Accounts.
                        j = -1
                        Array.Clear(category_array, category_array.GetLowerBound(0), category_array.Length)
                        approval_required = ""
                        original_upload_folder = ""
                        If configrec.NodeType = XmlNodeType.XmlDeclaration Then
                            '
                            'Do not process the first config entry.
                            '
                        Else
                            '
                            'A site has been setup with categories.
                            '
                            For i = 0 To configrec.ChildNodes.Count - 1
                                ' Children are matched by exact element name. If a name repeats
                                ' within one Account, the last occurrence wins.
                                If configrec.ChildNodes.Item(i).Name.ToString = "Site_ID" Then
                                    original_site_id = configrec.ChildNodes.Item(i).InnerText
                                End If
                                If configrec.ChildNodes.Item(i).Name.ToString = "Site_Name" Then
                                    original_site_name = configrec.ChildNodes.Item(i).InnerText
                                End If
                                If configrec.ChildNodes.Item(i).Name.ToString = "User_ID" Then
                                    original_user_id = configrec.ChildNodes.Item(i).InnerText
                                End If
                                If configrec.ChildNodes.Item(i).Name.ToString = "User_Password" Then
                                    original_user_password = configrec.ChildNodes.Item(i).InnerText
                                End If
                                If configrec.ChildNodes.Item(i).Name.ToString = "Upload_Folder" Then
                                    original_upload_folder = configrec.ChildNodes.Item(i).InnerText
                                End If
                                If configrec.ChildNodes.Item(i).Name.ToString = "Enable_Category_Approval" Then
                                    approval_required = configrec.ChildNodes.Item(i).InnerText
                                End If
                                If configrec.ChildNodes.Item(i).Name.ToString = "Approval" Then
                                    ' Each Approval child takes the next row of category_array.
                                    ' Its attributes are matched by name, so their order in the
                                    ' file does not matter and unknown attributes are ignored. For
                                    ' example, two Approval elements fill rows 0 and 1, and row 2
                                    ' stays cleared.
                                    j = j + 1
                                    For attrib = 0 To configrec.ChildNodes.Item(i).Attributes.Count - 1
                                        attribute_name = configrec.ChildNodes.Item(i).Attributes.Item(attrib).Name.ToString
                                        attribute_value = configrec.ChildNodes.Item(i).Attributes.Item(attrib).Value.ToString
                                        If attribute_name = "Category" Then
                                            category_array(j, 0) = attribute_value
                                        End If
                                        If attribute_name = "Required" Then
                                            category_array(j, 1) = attribute_value
                                        End If
                                        If attribute_name = "Email_Address" Then
                                            category_array(j, 2) = attribute_value
                                        End If
                                        If attribute_name = "Pending_Review" Then
                                            category_array(j, 3) = attribute_value
                                        End If
                                    Next
                                End If
                            Next

                            ' An Account whose Site_ID differs from the form's site is copied
                            ' through unchanged. Only the Account matching i_site_id is rebuilt
                            ' from the form. An account for the form's site is therefore written
                            ' only when the file already contains one with that Site_ID.
                            If original_site_id <> i_site_id.Text Then
                                xmlout.WriteStartElement("Account")
                                xmlout.WriteElementString("Site_ID", original_site_id)
                                xmlout.WriteElementString("Site_Name", original_site_name)
                                xmlout.WriteElementString("User_ID", original_user_id)
                                xmlout.WriteElementString("User_Password", original_user_password)
                                ' The upload folder of other sites is preserved from the file, not
                                ' taken from i_watch_folder.
                                xmlout.WriteElementString("Upload_Folder", original_upload_folder)

                                xmlout.WriteElementString("Enable_Category_Approval", approval_required)

                                '
                                'Write the entries for approval_required.
                                '
                                For i = 0 To (category_array.Length)
                                    If category_array(i, 0) <> "" Then
                                        xmlout.WriteStartElement("Approval")
                                        xmlout.WriteAttributeString("Category", category_array(i, 0))
                                        xmlout.WriteAttributeString("Required", category_array(i, 1))
                                        xmlout.WriteAttributeString("Email_Address", category_array(i, 2))
                                        xmlout.WriteAttributeString("Pending_Review", category_array(i, 3))
                                        xmlout.WriteEndElement()
                                    Else
                                        Exit For
                                    End If
                                Next
                                ' Closes the copied Account element opened at 132.
                                xmlout.WriteEndElement()
                            Else
                                ' Site ID, site name and Upload_Folder come from the form. User_ID
                                ' and User_Password are carried over from the file, so credentials
                                ' are never edited here.
                                xmlout.WriteStartElement("Account")
                                xmlout.WriteElementString("Site_ID", i_site_id.Text)
                                xmlout.WriteElementString("Site_Name", l_site_name.Text)
                                xmlout.WriteElementString("User_ID", original_user_id)
                                xmlout.WriteElementString("User_Password", original_user_password)
                                xmlout.WriteElementString("Upload_Folder", i_watch_folder.Text)

                                '
                                'Write the entries for approval_required.
                                '
                                For i = 0 To i_category_approval_list.RowCount - 1
                                    ' Grid rows with a blank category, such as an unused last row,
                                    ' produce no Approval element and trigger no database work.
                                    If i_category_approval_list.Rows.Item(i).Cells(1).Value <> "" Then
                                        xmlout.WriteStartElement("Approval")
                                        xmlout.WriteAttributeString("Category", CType(i_category_approval_list.Rows.Item(i).Cells(1).Value, String))
                                        ' The checkbox values are stored in the file as the text
                                        ' "Yes" or "No", not as booleans.
                                        If i_category_approval_list.Rows.Item(i).Cells(0).Value = True Then
                                            xmlout.WriteAttributeString("Required", "Yes")
                                        Else
                                            xmlout.WriteAttributeString("Required", "No")
                                        End If
                                        xmlout.WriteAttributeString("Email_Address", CType(i_category_approval_list.Rows.Item(i).Cells(2).Value, String))
                                        ' A category marked for Pending Review is written as "Yes"
                                        ' and passed to create_category_email. A category not
                                        ' marked triggers the two cleanup deletes below.
                                        If i_category_approval_list.Rows.Item(i).Cells(3).Value = True Then
                                            xmlout.WriteAttributeString("Pending_Review", "Yes")
                                            '
                                            'Create an email to each approver.
                                            '
                                            Call create_category_email(i_category_approval_list.Rows.Item(i).Cells(1).Value)
                                        Else
                                            ' Runs on every save for each unmarked category,
                                            ' whether or not its setting actually changed.
                                            xmlout.WriteAttributeString("Pending_Review", "No")


                                            '
                                            'If exists, delete the entry in Tools/Approval that would be created
                                            '  because the pending review setting changed to 'no'.
                                            '
                                            sqltext = "delete mdp_approval where site_id = '[SID]' and category_name = '" + Replace(CStr(i_category_approval_list.Rows.Item(i).Cells(1).Value), "'", "''") + "' and "
                                            ' The category name has each apostrophe doubled by
                                            ' Replace before it goes between quotes, so O'Neil
                                            ' becomes O''Neil. Every statement in this routine
                                            ' ends with the condition returned by
                                            ' generic_functions.random_and_for_query.
                                            sqltext &= generic_functions.random_and_for_query()
                                            ' Only the logged copy has "mdp_" replaced by
                                            ' "table_name_". The sqltext that is executed keeps
                                            ' the real table names.
                                            If log_sql_statements = -1 Then
                                                mdp_log(product_id + ", Save Setup", ">>>>>QUERY(11):  " + Replace(sqltext, "mdp_", "table_name_"))
                                            End If
                                            ' Queries go through shared state: the statement is
                                            ' placed in webdata_functions.webdata_sql and then the
                                            ' webdata dialog is shown modally. Each statement must
                                            ' be assigned just before its ShowDialog, because the
                                            ' field holds only the latest one.
                                            webdata_functions.webdata_sql = sqltext
                                            webdata.ShowDialog()
                                            ' Pauses the UI thread for 500 milliseconds between
                                            ' the two delete statements.
                                            System.Threading.Thread.Sleep(500)

                                            '
                                            'If exists, remove an outstanding message for pending 
                                            '  approval.  The category may have been made optional
                                            '  or not seledcted for collaborative review.
                                            '
                                            sqltext = "delete epe_email_messages "
                                            ' The delete is limited to this site's unprocessed
                                            ' messages whose subject ends with the fixed text and
                                            ' whose content contains the category name. The
                                            ' category name is quote-doubled as above.
                                            sqltext += "where site_id = '[SID]' "
                                            sqltext += "and subject like '%sample-portal.example - A New Category Pending Review/Approval' "
                                            sqltext += "and content like '%" + Replace(CStr(i_category_approval_list.Rows.Item(i).Cells(1).Value), "'", "''") + "%' "
                                            sqltext += "and processed = 'N'"
                                            sqltext = sqltext & "and " & generic_functions.random_and_for_query()
                                            If log_sql_statements = -1 Then
                                                mdp_log(product_id + ", Save Setup", ">>>>>QUERY(12):  " + Replace(sqltext, "mdp_", "table_name_"))
                                            End If
                                            ' Same hand-off as at 197. The next grid row is
                                            ' processed only after the dialog closes.
                                            webdata_functions.webdata_sql = sqltext
                                            webdata.ShowDialog()
                                        End If
                                        ' Closes the Approval element for this grid row in both
                                        ' the Yes and No cases.
                                        xmlout.WriteEndElement()
                                    End If
                                Next
                                ' Closes the rebuilt Account for the form's site.
                                xmlout.WriteEndElement()

                            End If

                        End If
                    Next
                    ' Reached only when every Account was read and written without an exception.
                    config_read = -1
                Catch ex As Exception

                End Try

                ' Closes Configuration and the document. Close then flushes the writer and
                ' releases newconfig.xml so it can be copied and deleted.
                xmlout.WriteEndElement()
                xmlout.WriteEndDocument()
                xmlout.Close()
                '
                'A config that could not be read whole is kept as it is.
                '
                If config_read = -1 Then FileCopy(Application.StartupPath + "\newconfig.xml", Application.StartupPath + "\MDPFSCconfig.xml")
                ' The temporary file is deleted in both cases, so no newconfig.xml is left beside
                ' the program.
                Kill(Application.StartupPath + "\newconfig.xml")

                '
                'If the target folder changed, move all files from the original folder to the new folder.
                '
                Try
                    ' Files move only when a previous folder is recorded and differs from the new
                    ' one. Each file is copied and then deleted. Only files directly in the old
                    ' folder are moved, not subfolders. An exception on any file ends the loop and
                    ' leaves the files already moved in the new folder.
                    If o_previous_watch_folder.Text <> "" Then
                        If o_previous_watch_folder.Text <> i_watch_folder.Text Then
                            Dim previous_folder As New DirectoryInfo(o_previous_watch_folder.Text)
                            Dim files() As FileInfo = previous_folder.GetFiles()
                            Dim file As FileInfo
                            For Each file In files
                                ' The file keeps its name and is placed directly under
                                ' i_watch_folder.
                                FileCopy(file.FullName, i_watch_folder.Text + "\" + System.IO.Path.GetFileName(file.ToString))
                                Kill(file.FullName)
                            Next file
                        End If
                    End If
                Catch ex As Exception

                End Try

                '
                'Single document folder profiles.
                '
                sqltext = "SELECT *,'[" + Now + "]' as ROWDATE,'[ROWEND]' as ROWEND "
                ' Fetches every DOCUMENT folder row for this site, machine and Windows user. The
                ' machine and user names are taken from Environment.
                sqltext += "from mdp_client_folder "
                sqltext += "where site_id = '[SID]' "
                sqltext += "and computer_id = '" + Environment.MachineName.ToString + "' "
                sqltext += "and client_application = 'FSC' "
                sqltext += "and folder_type = 'DOCUMENT' "
                sqltext += "and security_id = '" + Environment.UserName.ToString + "' "
                sqltext = sqltext & "and " & generic_functions.random_and_for_query() & " "
                ' Newest row_id first, so the row read at index 1 is the newest one and the ones
                ' after it are the extras deleted below.
                sqltext += "order by row_id desc"
                If log_sql_statements = -1 Then
                    mdp_log(product_id + ", Save Setup", ">>>>>QUERY(13):  " + Replace(sqltext, "mdp_", "table_name_"))
                End If
                webdata_functions.webdata_sql = sqltext
                webdata.ShowDialog()
                mdp_log(product_id + ", Save Setup(a)", webdata_rowcnt)
                ' Saved before the delete query, because that query replaces webdata_rowcnt and
                ' webdata_fields.
                Dim document_rows As Integer = webdata_rowcnt
                Try
                    ' Index 1 is treated as the first result row, as the count checks below also
                    ' do. A count above 2 therefore means more than one matching row. For example,
                    ' a count of 4 gives rows 1 to 3; row 1 is kept and the row_ids of rows 2 and
                    ' 3 are joined as "r2,r3" for deletion.
                    If webdata_rowcnt > 2 Then
                        Dim v_row_id As String = ""
                        For i = 2 To webdata_rowcnt - 1
                            v_row_id = v_row_id + webdata_fields(i, get_column_id("row_id"))
                            ' A comma goes after every id except the last, so the IN list never
                            ' ends with a trailing comma.
                            If i <> webdata_rowcnt - 1 Then
                                v_row_id = v_row_id + ","
                            End If
                        Next
                        ' The row_id values are placed in the IN list without quotes, as returned
                        ' by the select.
                        sqltext = "delete mdp_client_folder where site_id = '[SID]' and row_id in (" + v_row_id + ") and " & generic_functions.random_and_for_query()
                        If log_sql_statements = -1 Then
                            mdp_log(product_id + ", Save Setup", ">>>>>QUERY(13a):  " + Replace(sqltext, "mdp_", "table_name_"))
                        End If
                        webdata_functions.webdata_sql = sqltext
                        webdata.ShowDialog()
                    End If
                Catch ex As Exception

                End Try

                ' A count of zero means no DOCUMENT row exists, so one is inserted. Any other
                ' count updates the folder on the rows that match, which after the delete at 288
                ' is normally just the newest one.
                Select Case document_rows
                    Case 0
                        mdp_log(product_id + ", Save Setup", "Document - Insert Folder = .")
                        sqltext = "insert into mdp_client_folder (site_id,  computer_id, security_id,folder,client_application,folder_type) "
                        sqltext += "select "
                        sqltext += "'[SID]',"
                        sqltext += "'" + Environment.MachineName.ToString + "',"
                        sqltext += "'" + Environment.UserName.ToString + "',"
                        ' The watch folder has its apostrophes doubled so a path such as C:\Bob's
                        ' Files stays inside one literal.
                        sqltext += "'" + Replace(i_watch_folder.Text, "'", "''") + "', "
                        sqltext += "'FSC', "
                        sqltext += "'DOCUMENT' "
                        ' The insert uses a SELECT with a WHERE clause, so the row is added only
                        ' when that condition holds for the statement.
                        sqltext = sqltext & "where " & generic_functions.random_and_for_query()
                        If log_sql_statements = -1 Then
                            mdp_log(product_id + ", Save Setup", ">>>>>QUERY(14):  " + Replace(sqltext, "mdp_", "table_name_"))
                        End If
                        webdata_functions.webdata_sql = sqltext
                        ' Runs the insert. The count query below then checks that a row with
                        ' exactly this folder now exists.
                        webdata.ShowDialog()

                        'Confirm the INSERT.
                        sqltext = "SELECT count(*) as cnt,'[" + Now + "]' as ROWDATE,'[ROWEND]' as ROWEND "
                        sqltext += "from mdp_client_folder "
                        sqltext += "where site_id = '[SID]' "
                        sqltext += "and computer_id = '" + Environment.MachineName.ToString + "' "
                        sqltext += "and security_id = '" + Environment.UserName.ToString + "' "
                        sqltext += "and folder = '" + Replace(i_watch_folder.Text, "'", "''") + "' "
                        sqltext += "and client_application = 'FSC' "
                        sqltext += "and folder_type = 'DOCUMENT' "
                        sqltext = sqltext & "and " & generic_functions.random_and_for_query()
                        If log_sql_statements = -1 Then
                            mdp_log(product_id + ", Save Setup", ">>>>>QUERY(15):  " + Replace(sqltext, "mdp_", "table_name_"))
                        End If
                        webdata_functions.webdata_sql = sqltext
                        webdata.ShowDialog()
                        Try
                            ' Reads the "cnt" column of result row 1. A zero is logged as a failed
                            ' confirmation. A missing row or column throws and is also logged as
                            ' failed. The user is not told in either case.
                            If webdata_fields(1, get_column_id("cnt")) = 0.0 Then
                                mdp_log(product_id + ", Save Setup", "DOCUMENT - INSERT CONFIRMATION FAILED.")
                            Else
                                mdp_log(product_id + ", Save Setup", "Document - Insert successful.")
                            End If
                        Catch ex As Exception
                            mdp_log(product_id + ", Save Setup", "DOCUMENT - INSERT CONFIRMATION FAILED.  " + ex.ToString)
                        End Try
                        ' Clearing the previous folder means a later save skips the file move at
                        ' 245 unless the field is filled in again.
                        o_previous_watch_folder.Text = ""
                    Case Else
                        ' Sets the folder on every DOCUMENT row for this site, machine and user,
                        ' then confirms by counting rows that carry the new folder.
                        sqltext = "update mdp_client_folder set folder = '" + Replace(i_watch_folder.Text, "'", "''") + "' "
                        sqltext += "where site_id = '[SID]' "
                        sqltext += "and computer_id = '" + Environment.MachineName.ToString + "' "
                        sqltext += "and security_id = '" + Environment.UserName.ToString + "' "
                        sqltext += "and client_application = 'FSC' "
                        sqltext += "and folder_type = 'DOCUMENT' "
                        sqltext = sqltext & "and " & generic_functions.random_and_for_query()
                        If log_sql_statements = -1 Then
                            mdp_log(product_id + ", Save Setup", ">>>>>QUERY(16):  " + Replace(sqltext, "mdp_", "table_name_"))
                        End If
                        webdata_functions.webdata_sql = sqltext
                        webdata.ShowDialog()

                        'Confirm the UPDATE.
                        sqltext = "SELECT count(*) as cnt,'[" + Now + "]' as ROWDATE,'[ROWEND]' as ROWEND "
                        sqltext += "from mdp_client_folder "
                        sqltext += "where site_id = '[SID]' "
                        sqltext += "and computer_id = '" + Environment.MachineName.ToString + "' "
                        sqltext += "and security_id = '" + Environment.UserName.ToString + "' "
                        sqltext += "and folder = '" + Replace(i_watch_folder.Text, "'", "''") + "' "
                        sqltext += "and client_application = 'FSC' "
                        sqltext += "and folder_type = 'DOCUMENT' "
                        sqltext = sqltext & "and " & generic_functions.random_and_for_query()
                        If log_sql_statements = -1 Then
                            mdp_log(product_id + ", Save Setup", ">>>>>QUERY(17):  " + Replace(sqltext, "mdp_", "table_name_"))
                        End If
                        webdata_functions.webdata_sql = sqltext
                        webdata.ShowDialog()
                        Try
                            ' Same check as at 333: a zero count or an exception is logged as a
                            ' failed update, and nothing else is done.
                            If webdata_fields(1, get_column_id("cnt")) = 0.0 Then
                                mdp_log(product_id + ", Save Setup", "DOCUMENT - UPDATE CONFIRMATION FAILED.")
                            Else
                                mdp_log(product_id + ", Save Setup", "Document - Update successful.")
                            End If
                        Catch ex As Exception
                            mdp_log(product_id + ", Save Setup", "DOCUMENT - UPDATE CONFIRMATION FAILED.  " + ex.ToString)
                        End Try
                End Select


                '
                'Profile folder profile.
                '
                sqltext = "SELECT *,'[" + Now + "]' as ROWDATE,'[ROWEND]' as ROWEND "
                ' The PROFILE row uses the same duplicate cleanup and insert-or-update steps as
                ' the DOCUMENT row. Its folder is always Application.StartupPath, not the watch
                ' folder.
                sqltext += "from mdp_client_folder "
                sqltext += "where site_id = '[SID]' "
                sqltext += "and folder_type = 'PROFILE' "
                sqltext += "and computer_id = '" + Environment.MachineName.ToString + "' "
                sqltext += "and security_id = '" + Environment.UserName.ToString + "' "
                sqltext += "and client_application = 'FSC' "
                sqltext = sqltext & "and " & generic_functions.random_and_for_query() & " "
                sqltext += "order by row_id desc"
                If log_sql_statements = -1 Then
                    mdp_log(product_id + ", Save Setup", ">>>>>QUERY(18):  " + Replace(sqltext, "mdp_", "table_name_"))
                End If
                webdata_functions.webdata_sql = sqltext
                webdata.ShowDialog()
                mdp_log(product_id + ", Save Setup(b)", webdata_rowcnt)
                ' Saved before the delete for the same reason as document_rows.
                Dim profile_rows As Integer = webdata_rowcnt
                Try
                    ' Same rule as at 280: rows after index 1 are extras and are deleted by
                    ' row_id.
                    If webdata_rowcnt > 2 Then
                        Dim v_row_id As String = ""
                        For i = 2 To webdata_rowcnt - 1
                            v_row_id = v_row_id + webdata_fields(i, get_column_id("row_id"))
                            If i <> webdata_rowcnt - 1 Then
                                v_row_id = v_row_id + ","
                            End If
                        Next
                        sqltext = "delete mdp_client_folder where site_id = '[SID]' and row_id in (" + v_row_id + ") and " & generic_functions.random_and_for_query()
                        If log_sql_statements = -1 Then
                            mdp_log(product_id + ", Save Setup", ">>>>>QUERY(18a):  " + Replace(sqltext, "mdp_", "table_name_"))
                        End If
                        webdata_functions.webdata_sql = sqltext
                        webdata.ShowDialog()
                    End If
                Catch ex As Exception

                End Try

                ' A count of zero inserts a PROFILE row pointing at the program folder. Otherwise
                ' the existing rows are updated to it.
                Select Case profile_rows
                    Case 0
                        mdp_log(product_id + ", Save Setup", "Profile - Insert Folder = .")
                        sqltext = "insert into mdp_client_folder (site_id, folder_type,  computer_id, security_id, folder, client_application) "
                        sqltext += "select "
                        sqltext += "'[SID]',"
                        sqltext += "'PROFILE', "
                        sqltext += "'" + Environment.MachineName.ToString + "',"
                        sqltext += "'" + Environment.UserName.ToString + "',"
                        ' Application.StartupPath is placed between quotes without doubling
                        ' apostrophes, unlike the watch folder.
                        sqltext += "'" + Application.StartupPath + "', "
                        sqltext += "'FSC' "
                        sqltext = sqltext & "where " & generic_functions.random_and_for_query()
                        If log_sql_statements = -1 Then
                            mdp_log(product_id + ", Save Setup", ">>>>>QUERY(19):  " + Replace(sqltext, "mdp_", "table_name_"))
                        End If
                        webdata_functions.webdata_sql = sqltext
                        webdata.ShowDialog()

                        'Confirm the INSERT.
                        sqltext = "SELECT count(*) as cnt,'[" + Now + "]' as ROWDATE,'[ROWEND]' as ROWEND "
                        sqltext += "from mdp_client_folder "
                        sqltext += "where site_id = '[SID]' "
                        sqltext += "and computer_id = '" + Environment.MachineName.ToString + "' "
                        sqltext += "and security_id = '" + Environment.UserName.ToString + "' "
                        sqltext += "and folder = '" + Application.StartupPath + "' "
                        sqltext += "and client_application = 'FSC' "
                        sqltext += "and folder_type = 'PROFILE' "
                        sqltext = sqltext & "and " & generic_functions.random_and_for_query()
                        If log_sql_statements = -1 Then
                            mdp_log(product_id + ", Save Setup", ">>>>>QUERY(20):  " + Replace(sqltext, "mdp_", "table_name_"))
                        End If
                        webdata_functions.webdata_sql = sqltext
                        webdata.ShowDialog()
                        Try
                            ' Same confirmation rule as at 333, applied to the PROFILE insert.
                            If webdata_fields(1, get_column_id("cnt")) = 0.0 Then
                                mdp_log(product_id + ", Save Setup", "PROFILE - INSERT CONFIRMATION FAILED.")
                            Else
                                mdp_log(product_id + ", Save Setup", "Profile - Insert successful.")
                            End If
                        Catch ex As Exception
                            mdp_log(product_id + ", Save Setup", "PROFILE - INSERT CONFIRMATION FAILED.  " + ex.ToString)
                        End Try
                    Case Else
                        ' Updates every PROFILE row for this site, machine and user to the program
                        ' folder, then confirms by count.
                        sqltext = "update mdp_client_folder set folder = '" + Application.StartupPath + "' "
                        sqltext += "where site_id = '[SID]' "
                        sqltext += "and folder_type = 'PROFILE' "
                        sqltext += "and computer_id = '" + Environment.MachineName.ToString + "' "
                        sqltext += "and security_id = '" + Environment.UserName.ToString + "' "
                        sqltext += "and client_application = 'FSC' "
                        sqltext = sqltext & "and " & generic_functions.random_and_for_query()
                        If log_sql_statements = -1 Then
                            mdp_log(product_id + ", Save Setup", ">>>>>QUERY(21):  " + Replace(sqltext, "mdp_", "table_name_"))
                        End If
                        webdata_functions.webdata_sql = sqltext
                        webdata.ShowDialog()

                        'Confirm the UPDATE.
                        sqltext = "SELECT count(*) as cnt,'[" + Now + "]' as ROWDATE,'[ROWEND]' as ROWEND "
                        sqltext += "from mdp_client_folder "
                        sqltext += "where site_id = '[SID]' "
                        sqltext += "and computer_id = '" + Environment.MachineName.ToString + "' "
                        sqltext += "and security_id = '" + Environment.UserName.ToString + "' "
                        sqltext += "and folder = '" + Application.StartupPath + "' "
                        sqltext += "and client_application = 'FSC' "
                        sqltext += "and folder_type = 'PROFILE' "
                        sqltext = sqltext & "and " & generic_functions.random_and_for_query()
                        If log_sql_statements = -1 Then
                            mdp_log(product_id + ", Save Setup", ">>>>>QUERY(22):  " + Replace(sqltext, "mdp_", "table_name_"))
                        End If
                        webdata_functions.webdata_sql = sqltext
                        webdata.ShowDialog()
                        Try
                            ' Same confirmation rule as at 333, applied to the PROFILE update.
                            If webdata_fields(1, get_column_id("cnt")) = 0.0 Then
                                mdp_log(product_id + ", Save Setup", "PROFILE - UPDATE CONFIRMATION FAILED.")
                            Else
                                mdp_log(product_id + ", Save Setup", "Profile - Update successful.")
                            End If
                        Catch ex As Exception
                            mdp_log(product_id + ", Save Setup", "PROFILE - UPDATE CONFIRMATION FAILED.  " + ex.ToString)
                        End Try
                End Select
                '
                'In case a category change does not force the update of pending files,
                '   update all pending files with the current approval category list.
                '   It is triggered after all setup changes regardless of whether any category changes.
                '
                Dim di As DirectoryInfo = New DirectoryInfo(i_watch_folder.Text)
                ' The pending-file pass runs after every save that reached this point. It brings
                ' document XML files in the watch folder into line with the approval grid.
                mdp_log(product_id + ", Save Setup", "Update pending files - Begin.")
                Try
                    ' Lists only files directly in the watch folder. A missing folder throws here,
                    ' and the outer Catch logs it as ERROR(1), skipping the whole pass.
                    Dim watch_files As FileInfo() = di.GetFiles()
                    Dim cntr As Integer
                    Dim doc_xmlin As XmlDocument
                    Dim attribute_name As String = ""
                    Dim attribute_value As String = ""
                    Dim approvals_deleted As Integer
                    ' Rows 0 to 4 hold up to five Meta elements of one Document. Columns 0 to 2
                    ' are DisplayName, StaticName and Content.
                    Dim v_meta(0 To 4, 0 To 3) As Object
                    Dim orig_application As String = ""
                    Dim orig_status As String = ""
                    Dim orig_approval_email_address As String = ""
                    Dim orig_category_name As String = ""
                    Dim orig_file_name As String = ""
                    Dim orig_source As String = ""
                    Dim orig_process As String = ""
                    Dim orig_display_start As String = ""
                    Dim orig_display_end As String = ""
                    Dim orig_display As String = ""
                    Dim orig_active As String = ""
                    For i = 0 To i_category_approval_list.RowCount - 1
                        ' Only grid rows with Pending Review off and a category name drive this
                        ' pass. Every file is reloaded for each such row, so three rows and ten
                        ' files mean thirty loads.
                        If i_category_approval_list.Rows.Item(i).Cells(3).Value = False And i_category_approval_list.Rows.Item(i).Cells(1).Value <> "" Then
                            ' Reset for each category, so the approval delete at 656 runs at most
                            ' once per category in one save.
                            approvals_deleted = 0
                            For Each watch_file In watch_files
                                ' LCase makes the extension check case-insensitive, so .XML files
                                ' are included too.
                                If LCase(Path.GetExtension(watch_file.FullName)) = ".xml" Then
                                    ' A file that fails to load or rewrite is skipped silently,
                                    ' and the loop moves on to the next file.
                                    Try
                                        doc_xmlin = New XmlDocument()
                                        doc_xmlin.XmlResolver = Nothing
                                        doc_xmlin.Load(watch_file.FullName)
                                        Dim document_list As XmlNodeList
                                        ' Every Document element in the file is examined, in
                                        ' document order.
                                        document_list = doc_xmlin.GetElementsByTagName("Document")
                                        Dim configrec As XmlNode
                                        Dim j As Integer
                                        For Each configrec In document_list
                                            j = -1
                                            If configrec.NodeType = XmlNodeType.XmlDeclaration Then
                                                '
                                                'Do not process the first config entry.
                                                '
                                            Else
                                                '
                                                'A site has been setup with categories.
                                                '
                                                cntr = -1
                                                ' Meta rows restart at index 0 for each Document,
                                                ' and values left from the previous Document are
                                                ' cleared.
                                                Array.Clear(v_meta, v_meta.GetLowerBound(0), v_meta.Length)
                                                ' The orig_* fields live outside the file loop, so a
                                                ' Document lacking an element keeps the value read
                                                ' from an earlier file. Site and user values
                                                ' overwrite the original_* variables used in the
                                                ' config section.
                                                For z = 0 To configrec.ChildNodes.Count - 1
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Application" Then
                                                        orig_application = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Site_ID" Then
                                                        original_site_id = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Site_Name" Then
                                                        original_site_name = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "User_ID" Then
                                                        original_user_id = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "User_Password" Then
                                                        original_user_password = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Status" Then
                                                        orig_status = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Approval_Email_Address" Then
                                                        orig_approval_email_address = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "File_Name" Then
                                                        orig_file_name = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Source" Then
                                                        orig_source = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Category" Then
                                                        orig_category_name = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Process" Then
                                                        orig_process = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Display_Start" Then
                                                        orig_display_start = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Display_End" Then
                                                        orig_display_end = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Display" Then
                                                        orig_display = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Active" Then
                                                        orig_active = configrec.ChildNodes.Item(z).InnerText
                                                    End If
                                                    If configrec.ChildNodes.Item(z).Name.ToString = "Meta" Then
                                                        ' Each Meta element takes the next v_meta row. A
                                                        ' sixth Meta would index past row 4 and throw, and
                                                        ' the per-file Catch would then skip that file.
                                                        cntr = cntr + 1
                                                        For attrib = 0 To configrec.ChildNodes.Item(z).Attributes.Count - 1
                                                            attribute_name = configrec.ChildNodes.Item(z).Attributes.Item(attrib).Name.ToString
                                                            attribute_value = configrec.ChildNodes.Item(z).Attributes.Item(attrib).Value.ToString
                                                            If attribute_name = "DisplayName" Then
                                                                v_meta(cntr, 0) = attribute_value
                                                            End If
                                                            If attribute_name = "StaticName" Then
                                                                v_meta(cntr, 1) = attribute_value
                                                            End If
                                                            If attribute_name = "Content" Then
                                                                v_meta(cntr, 2) = attribute_value
                                                            End If
                                                        Next
                                                    End If

                                                Next
                                                ' A file is rewritten only when it belongs to the
                                                ' form's site and its Category equals this grid
                                                ' row's category. Other files are left untouched.
                                                If original_site_id = i_site_id.Text And orig_category_name = i_category_approval_list.Rows.Item(i).Cells(1).Value Then
                                                    ' The XmlDocument is already fully loaded in memory,
                                                    ' so the file can be overwritten from scratch at the
                                                    ' same path.
                                                    Dim xmldit As New XmlTextWriter(watch_file.FullName, Nothing)
                                                    xmldit.Indentation = 2
                                                    xmldit.Formatting = Formatting.Indented

                                                    xmldit.WriteStartDocument()
                                                    xmldit.WriteStartElement("Document")
                                                    ' Application is always written as "FSC", whatever
                                                    ' the file held before.
                                                    xmldit.WriteElementString("Application", "FSC")
                                                    xmldit.WriteElementString("Site_ID", original_site_id)
                                                    xmldit.WriteElementString("Site_Name", original_site_name)
                                                    xmldit.WriteElementString("User_ID", original_user_id)
                                                    xmldit.WriteElementString("User_Password", original_user_password)
                                                    ' A Required category puts the file in PENDING
                                                    ' APPROVAL. An mdp_approval row is inserted only
                                                    ' when the file's status changes into that state, so
                                                    ' re-saving does not add duplicates.
                                                    If i_category_approval_list.Rows.Item(i).Cells(0).Value = True Then
                                                        xmldit.WriteElementString("Status", "PENDING APPROVAL")
                                                        If orig_status = "PENDING APPROVAL" Then
                                                        Else
                                                            sqltext = "insert into mdp_approval (site_id,  file_name, approved, type, approval_email_address, category_name, date_time_stamp) "
                                                            sqltext += "select "
                                                            sqltext += "'[SID]',"
                                                            ' Each value goes through sanitize_data(work_var,
                                                            ' mode) before being placed between quotes. The file
                                                            ' name and email use mode 3, and the category uses
                                                            ' mode 1.
                                                            Dim work_var As String = orig_file_name : sanitize_data(work_var, 3) : sqltext += "'" + work_var + "',"
                                                            sqltext += "'N',"
                                                            sqltext += "'UPLOAD',"
                                                            work_var = i_category_approval_list.Rows.Item(i).Cells(2).Value : sanitize_data(work_var, 3) : sqltext += "'" + work_var + "',"
                                                            work_var = i_category_approval_list.Rows.Item(i).Cells(1).Value : sanitize_data(work_var, 1) : sqltext += "'" + work_var + "',"
                                                            ' Now is turned into text using the current
                                                            ' culture's date format, then quoted as the time
                                                            ' stamp.
                                                            sqltext += "'" + Now + "'"
                                                            sqltext += " where "
                                                            sqltext &= generic_functions.random_and_for_query()
                                                            If log_sql_statements = -1 Then
                                                                mdp_log(product_id + ", Save Setup", ">>>>>QUERY(23):  " + Replace(sqltext, "mdp_", "table_name_"))
                                                            End If
                                                            webdata_functions.webdata_sql = sqltext
                                                            webdata.ShowDialog()
                                                        End If
                                                    Else
                                                        ' A category that is no longer Required makes the
                                                        ' file READY. When the file's status changes to
                                                        ' READY, that category's approval rows for its email
                                                        ' are deleted, at most once per category because of
                                                        ' approvals_deleted.
                                                        xmldit.WriteElementString("Status", "READY")
                                                        If orig_status = "READY" Then
                                                        Else
                                                            If approvals_deleted = 0 Then
                                                                sqltext = "delete mdp_approval "
                                                                sqltext += "where site_id = '[SID]' "
                                                                Dim work_var As String = i_category_approval_list.Rows.Item(i).Cells(1).Value : sanitize_data(work_var, 1) : sqltext += "and category_name = '" + work_var + "' "
                                                                work_var = i_category_approval_list.Rows.Item(i).Cells(2).Value : sanitize_data(work_var, 1) : sqltext += "and approval_email_address = '" + work_var + "' "
                                                                sqltext = sqltext & "and " & generic_functions.random_and_for_query()
                                                                ' The flag is set before the statement runs, so a
                                                                ' failed delete is not retried for the other files
                                                                ' of the same category.
                                                                approvals_deleted = -1
                                                                If log_sql_statements = -1 Then
                                                                    mdp_log(product_id + ", Save Setup", ">>>>>QUERY(24):  " + Replace(sqltext, "mdp_", "table_name_"))
                                                                End If
                                                                webdata_functions.webdata_sql = sqltext
                                                                webdata.ShowDialog()
                                                            End If
                                                        End If
                                                    End If
                                                    ' The file's approval email is replaced with the one
                                                    ' in the grid, even when the status did not change.
                                                    xmldit.WriteElementString("Approval_Email_Address", CType(i_category_approval_list.Rows.Item(i).Cells(2).Value, String))
                                                    xmldit.WriteElementString("File_Name", orig_file_name)
                                                    xmldit.WriteElementString("Source", orig_source)
                                                    xmldit.WriteElementString("Category", orig_category_name)
                                                    xmldit.WriteElementString("Process", orig_process)
                                                    xmldit.WriteElementString("Display_Start", orig_display_start)
                                                    xmldit.WriteElementString("Display_End", orig_display_end)
                                                    ' Display and Active are always written as "Y".
                                                    xmldit.WriteElementString("Display", "Y")
                                                    xmldit.WriteElementString("Active", "Y")
                                                    ' Exactly four Meta elements are written, from
                                                    ' v_meta rows 0 to 3, whatever the file held. A
                                                    ' fifth Meta read into row 4 is not written back.
                                                    For z = 0 To 3 '(3 includes header row)
                                                        xmldit.WriteStartElement("Meta")
                                                        xmldit.WriteAttributeString("DisplayName", v_meta(z, 0))
                                                        xmldit.WriteAttributeString("StaticName", v_meta(z, 1))
                                                        xmldit.WriteAttributeString("Content", v_meta(z, 2))
                                                        xmldit.WriteEndElement()
                                                    Next
                                                    xmldit.WriteEndElement()
                                                    xmldit.WriteEndDocument()
                                                    ' Close flushes the rewritten document to disk and
                                                    ' releases the file before the next Document or file
                                                    ' is handled.
                                                    xmldit.Close()
                                                End If
                                            End If
                                        Next
                                    Catch ex As Exception

                                    End Try
                                End If

                            Next
                        End If
                    Next
                Catch ex As Exception
                    ' Only failures outside the per-file Try reach here, such as a missing watch
                    ' folder.
                    mdp_log(product_id + ", Save Setup", "ERROR(1):  " + ex.ToString + ".")
                End Try
                mdp_log(product_id + ", Save Setup", "Update pending files - End.")

                ' Clearing the flag means the next save, with no further edits, takes the "No
                ' change" branch and writes nothing.
                o_setup_has_changed.Checked = False

            Else
                ' Nothing has been written at this point, because the email check runs before the
                ' config file is touched. The change flag therefore stays set so the user can fix
                ' the grid and save again.
                mdp_log(product_id + ", Save Setup", "One or more categories is missing the required email address for approvals.")
                MsgBox("One or more categories is missing the required email address for approvals.", MsgBoxStyle.SystemModal, "Missing Approval Email Address")
            End If
        Else
            ' This branch covers both an unchanged setup and a blank watch folder, so the message
            ' may add the blank-folder note.
            mdp_log(product_id + ", Save Setup", "No change in setup information.")
            Dim info_not_saved As String = "No changes have been made to the Setup information.  No changes were saved." + vbCrLf + vbCrLf
            If i_watch_folder.Text = "" Then
                info_not_saved += "- The Target Folder cannot be blank."
            End If
            ' Command() returns the program's command-line arguments. The message box appears only
            ' when the program was started without arguments, but the outcome is logged either
            ' way.
            If Command() = "" Then
                MsgBox(info_not_saved, MsgBoxStyle.OkOnly, "No Change In Setup Information")
            End If
        End If
        ' Logged on every path, including the validation failure and the "No change" branch.
        mdp_log(product_id + ", Save Setup", "Routine End.")

    End Sub


End Class
