' Keeps the category approval grid and the local file bookkeeping of the main form.
' read_configuration picks the watch folder from a database row or a default under the startup
' path. It then fills the grid from Approval elements in MDPFSCconfig.xml through
' add_category_to_list, which calls create_category_email for each category marked pending review;
' get_document_status later reads the same grid cells by position. Every database step follows one
' pattern: the SQL text goes into webdata_sql, webdata.ShowDialog() runs it, and results come back
' in webdata_rowcnt and webdata_fields. count_files, check_file_history and writeXMLValue work on
' XML files and folders on disk and catch their exceptions, so failures show up only as low
' counts, empty outputs or False.
Imports System.Xml

Partial Public Class frmMainPage
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Inserts a review email only when the SELECT finds no unprocessed epe_email_messages row
    ''' whose subject ends with the review subject and whose content contains the category name.
    ''' Repeated calls for one category therefore add nothing while an earlier email is still
    ''' unprocessed. Because the content test is a substring match, a pending email for "Invoices
    ''' Old" also suppresses a new one for "Invoices".
    ''' </summary>
    Private Sub create_category_email(ByVal category)
        Dim email_to, email_content, email_subject As String
        Dim sqlstmt As String = "SELECT *,'[" & Now() & "]' as ROWDATE,'[ROWEND]' as ROWEND from epe_email_messages "
        sqlstmt &= "where site_id = '[SID]' "
        sqlstmt &= "and subject like '%sample-portal.example - A New Category Pending Review/Approval' "
        ' Doubling single quotes keeps a name such as "Men's Files" inside the SQL string literal.
        sqlstmt &= "and content like '%" & Replace(category, "'", "''") & "%' "
        sqlstmt &= "and processed = 'N'"
        sqlstmt &= "and " & random_and_for_query()
        If log_sql_statements = True Then
            ' Only the logged copy swaps mdp_ for table_name_; the statement that runs keeps the
            ' real table names.
            mdp_log(product_id & ", Create Category Email", ">>>>>QUERY(7):  " & Replace(sqlstmt, "mdp_", "table_name_"))
        End If
        webdata_sql = sqlstmt
        webdata.ShowDialog()
        ' Zero rows means no unprocessed email for this category exists yet, so one is queued.
        If webdata_rowcnt = 0 Then
            ' INSERT ... SELECT is used instead of VALUES so that the same random_and_for_query()
            ' condition can follow as a WHERE clause. Values map by position: site placeholder,
            ' address, 'HTML', subject, content, empty cc and reply_to, 'C', 'UTF-8', 'N' for
            ' send_from_user_machine, 'N' for processed, then the current time.
            sqlstmt = "insert into epe_email_messages (site_id, email_address, format, subject, [content], cc, reply_to, edit_mode, character_set, send_from_user_machine, processed, date_created) "
            sqlstmt &= "select "
            sqlstmt &= "'[SID]',"
            ' Two fixed account ids mail a fixed address with a DEMO-prefixed subject; every other
            ' account mails the account id itself. The DEMO subject still ends with the text the
            ' SELECT matches, and both contents contain the category, so duplicate suppression
            ' works in both branches.
            If i_account_id.Text = "demo1@sample-service.example" Or i_account_id.Text = "demo2@sample-service.example" Then
                email_to = "5550100123@vtext.com"
                email_content = "The following MDP category needs to be reviewed and updated:  " & category & "<p>&nbsp;</p>"
                email_content &= "To approve the category, log into your sample-service.example File Share Collector Application for this category."
                email_subject = "DEMO Account - sample-portal.example - A New Category Pending Review/Approval"
            Else
                email_to = i_account_id.Text
                email_content = "The following MDP category needs to be reviewed and updated:  " & category & "<p>&nbsp;</p>"
                email_content &= "To approve the category, log into your sample-service.example File Share Collector Application for this category."
                email_subject = "sample-portal.example - A New Category Pending Review/Approval"
            End If
            sqlstmt &= "'" & Replace(email_to, "'", "''") & "', "
            sqlstmt &= "'HTML',"
            sqlstmt &= "'" & email_subject & "',"
            sqlstmt &= "'" & Replace(email_content, "'", "''") & "', "
            sqlstmt &= "'', "
            sqlstmt &= "'', "
            sqlstmt &= "'C', "
            sqlstmt &= "'UTF-8', "
            sqlstmt &= "'N', "
            sqlstmt &= "'N', "
            ' Now() becomes text through the machine's current culture formatting.
            sqlstmt &= "'" & Now() & "' "
            sqlstmt &= "where " & random_and_for_query()
            If log_sql_statements = True Then
                mdp_log(product_id & ", Create Category Email", ">>>>>QUERY(8):  " & Replace(sqlstmt, "mdp_", "table_name_"))
            End If
            webdata_sql = sqlstmt
            webdata.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Returns how many files wait in the upload folders named by this user's profile XML files.
    ''' Each PROFILE row for this machine gives an admin folder. In that folder only
    ''' mdpfsca_&lt;site id&gt;_&lt;Windows user&gt;.xml is read, case ignored. Every Profile
    ''' element in it names an Upload_Folder whose files are counted, except MDPFSCconfig.xml and
    ''' files located directly in the startup folder.
    ''' </summary>
    Private Function count_files()
        Dim file_excluded, profile_rows, fileCnt As Integer
        Dim folder_name, node_name, profile_xml_file, security_id As String
        folder_name = ""
        security_id = ""
        profile_xml_file = ""
        mdp_log(product_id & ", Count Files", "Routine Begin")
        Dim sqlstmt As String = "SELECT *,'[" & Now() & "]' as ROWDATE,'[ROWEND]' as ROWEND "
        sqlstmt &= "from mdp_client_folder "
        sqlstmt &= "where site_id = '[SID]' "
        sqlstmt &= "and computer_id = '" & System.Environment.MachineName.ToString & "' "
        sqlstmt &= "and folder_type = 'PROFILE' "
        sqlstmt &= "and client_application = 'FSCA' "
        sqlstmt &= "and " & random_and_for_query()
        If log_sql_statements = True Then
            mdp_log(product_id & ", Count Files", ">>>>>QUERY(9):  " & Replace(sqlstmt, "mdp_", "table_name_"))
        End If
        webdata_sql = sqlstmt
        webdata.ShowDialog()
        ' Single Profile Record for each user/machine
        mdp_log(product_id & ", Count Files", "Profile Count:  " & webdata_rowcnt - 1)
        fileCnt = 0
        ' Rows 1 to webdata_rowcnt - 1 are visited, matching the logged profile count: with
        ' webdata_rowcnt 3, rows 1 and 2 are read, and 1 or less reads none.
        For profile_rows = 1 To webdata_rowcnt - 1
            ' Search watch folder for mdpfsca_<siteid>_<windows id>.xml file, process that file and ignore the rest
            fs_collector_admin_folder = webdata_fields(profile_rows, get_column_id("folder"))
            mdp_log(product_id & ", Count Files", "FS Admin Folder:  " & fs_collector_admin_folder)
            Dim di2 As New IO.DirectoryInfo(fs_collector_admin_folder)
            ' An admin folder that cannot be listed is logged and counts nothing.
            Dim aryFi2 As IO.FileInfo() = {}
            Try
                aryFi2 = di2.GetFiles()
            Catch ex As Exception
                mdp_log(product_id & ", Count Files", "Invalid:  " & fs_collector_admin_folder)
            End Try
            Dim fi2 As IO.FileInfo
            For Each fi2 In aryFi2
                mdp_log(product_id & ", Count Files", "File Search:  " & LCase(System.IO.Path.GetFileName(fi2.FullName)) & " - " & "mdpfsca_" & i_site_id.Text & "_" & System.Environment.UserName.ToString & ".xml")
                If LCase(System.IO.Path.GetFileName(fi2.FullName)) = LCase("mdpfsca_" & i_site_id.Text & "_" & System.Environment.UserName.ToString & ".xml") Then
                    mdp_log(product_id & ", Count Files", "File Search:  FOUND")
                    ' Any failure from here on, such as malformed XML or an Upload_Folder that
                    ' cannot be listed, silently ends work on this profile file; files already
                    ' counted stay in fileCnt.
                    Try
                        Dim xmlDoc As New XmlDocument()
                        xmlDoc.Load(fi2.FullName)
                        Dim nodelist As XmlNodeList = xmlDoc.GetElementsByTagName("Profile")
                        Dim node As XmlNode
                        ' folder_name and security_id are not reset between Profile elements, so a
                        ' Profile without Upload_Folder lists the previous Profile's folder and
                        ' counts its files again.
                        For Each node In nodelist
                            Dim lp As Integer
                            For lp = 0 To node.ChildNodes.Count - 1
                                node_name = node.ChildNodes.Item(lp).Name.ToString
                                Select Case node_name
                                    Case "Upload_Folder"
                                        folder_name = node.ChildNodes.Item(lp).InnerText
                                    Case "Security_ID"
                                        security_id = node.ChildNodes.Item(lp).InnerText
                                    Case Else
                                        ' nothing
                                End Select
                            Next
                            mdp_log(product_id & ", Count Files", "Security ID:  " & security_id)
                            mdp_log(product_id & ", Count Files", "Upload Folder:  " & folder_name)
                            Dim di As New IO.DirectoryInfo(folder_name)
                            mdp_log(product_id & ", Count Files", "Get File List")
                            ' GetFiles lists only the top level, so files in subfolders are not
                            ' counted.
                            Dim aryFi As IO.FileInfo() = di.GetFiles()
                            Dim fi As IO.FileInfo
                            For Each fi In aryFi
                                mdp_log(product_id & ", Count Files", "File(a):  " & fi.FullName)
                                file_excluded = 0
                                If LCase(System.IO.Path.GetFileName(fi.FullName)) = "mdpfscconfig.xml" Then file_excluded = -1
                                If LCase(System.IO.Path.GetFileName(fi.FullName)) = LCase(profile_xml_file) Then file_excluded = -1
                                ' Files whose folder is the startup folder are skipped, so an
                                ' Upload_Folder pointing at the application folder adds nothing.
                                If LCase(System.Windows.Forms.Application.StartupPath) = LCase(System.IO.Path.GetDirectoryName(fi.FullName)) Then file_excluded = -1
                                If file_excluded = -1 Then
                                    mdp_log(product_id & ", Count Files", "Skip this file:  " & fi.FullName)
                                Else
                                    fileCnt = fileCnt + 1
                                End If
                            Next
                        Next
                    Catch ex As Exception
                    End Try
                End If
            Next

        Next
        mdp_log(product_id & ", Count Files", "Total Count:  " & fileCnt)
        mdp_log(product_id & ", Count Files", "Routine End")
        Return fileCnt
    End Function

    ''' <summary>
    ''' Checks the first grid row whose category cell (column 1) equals category, using the layout
    ''' from add_category_to_list. If the pending-review box (column 3) is ticked, the result is
    ''' PENDING CATEGORY REVIEW. Otherwise a ticked required box (column 0) gives PENDING APPROVAL
    ''' and a clear one gives READY. A category with no row gives ERROR.
    ''' </summary>
    Private Function get_document_status(ByVal category)
        Dim found As Integer
        Dim loop1 As Integer
        Dim file_status As Object
        For loop1 = 0 To i_category_approval_list.RowCount - 1
            If i_category_approval_list.Rows(loop1).Cells(1).Value = category Then
                ' Assigning True to this Integer stores -1; the later test only checks that it is
                ' not 0.
                found = True
                If i_category_approval_list.Rows(loop1).Cells(3).Value = False Then
                    If i_category_approval_list.Rows(loop1).Cells(0).Value = True Then
                        file_status = "PENDING APPROVAL"
                    Else
                        file_status = "READY"
                    End If
                Else
                    file_status = "PENDING CATEGORY REVIEW"
                End If
                ' The jump skips the ERROR check, so the first matching row decides and later
                ' duplicates are ignored.
                GoTo exitloop
            End If
        Next
        If found = False Then
            file_status = "ERROR"
        End If
exitloop:
        Return file_status
    End Function

    Function QueryFileSecurity(ByVal fileName As String)
        'Returns the username of the owner of the specified file.
        Dim fileAccess As System.Security.AccessControl.FileSecurity
        Dim User As String
        Try
            ' On Windows the owner is read from the access control list; exceptions other than
            ' PlatformNotSupportedException, such as a missing file, reach the caller.
            fileAccess = System.IO.File.GetAccessControl(fileName)
        Catch ex As PlatformNotSupportedException
            ' Mono on Linux has no access control lists; Mono.Unix (Mono.Posix) names the owner.
            Return Activator.CreateInstance(Type.GetType("Mono.Unix.UnixFileInfo, Mono.Posix, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756"), fileName).OwnerUser.UserName
        End Try
        User = fileAccess.GetOwner(GetType(System.Security.Principal.NTAccount)).Value
        ' Drops everything up to the first backslash: for "PC\ann", InStr gives 3, so Substring(3,
        ' 6 - 3) returns "ann". Without a backslash, InStr is 0 and the whole name is kept.
        User = User.Substring(InStr(User, "\"), Len(User) - InStr(User, "\"))
        Return User
    End Function

    ''' <summary>
    ''' Sets the watch folder first, then loads category approvals for the selected site into the
    ''' grid.
    ''' </summary>
    Private Sub read_configuration()

        Dim account_site_id As String = ""
        Dim sqlstmt As String = "SELECT *,'[" & Now() & "]' as ROWDATE,'[ROWEND]' as ROWEND "
        sqlstmt &= "from mdp_client_folder "
        sqlstmt &= "where site_id = '[SID]' "
        sqlstmt &= "and computer_id = '" & System.Environment.MachineName.ToString & "' "
        sqlstmt &= "and client_application = 'FSC' "
        sqlstmt &= "and folder_type = 'DOCUMENT' "
        ' The security_id filter is the Windows user name, with its quotes doubled.
        sqlstmt &= "and security_id = '" & Replace(System.Environment.UserName.ToString, "'", "''") & "' "
        sqlstmt &= "and " & random_and_for_query()
        If log_sql_statements = True Then
            mdp_log(product_id & ", Read Configuration", ">>>>>QUERY(10):  " & Replace(sqlstmt, "mdp_", "table_name_"))
        End If
        webdata_sql = sqlstmt
        webdata.ShowDialog()
        If webdata_rowcnt > 0 Then
            i_watch_folder.Text = webdata_fields(1, get_column_id("folder"))
        Else
            i_watch_folder.Text = System.Windows.Forms.Application.StartupPath & "\upload"
            Try
                ' MkDir raises an error when the folder already exists; the empty Catch lets later
                ' runs pass through.
                MkDir(i_watch_folder.Text)
            Catch ex As Exception
            End Try
            save_setup()
        End If
        ' One Try covers the whole config load, so a missing or malformed MDPFSCconfig.xml, or any
        ' later error, skips the rest of the grid and populate_approver_list without a message.
        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(System.Windows.Forms.Application.StartupPath & "\MDPFSCconfig.xml")
            Dim nodelist As XmlNodeList = xmlDoc.GetElementsByTagName("Account")
            Dim node As XmlNode
            Dim attribute As String
            Dim category, value, required, email_address, pending_review As String
            Dim found As Integer
            For Each node In nodelist
                ' account_site_id restarts for each Account. Only Approval elements that come after
                ' a Site_ID equal to the selected site, within the same Account, are read.
                account_site_id = ""
                Dim lp As Integer
                For lp = 0 To node.ChildNodes.Count - 1
                    ' Debug.Print writes only in debug builds.
                    Debug.Print(node.ChildNodes.Item(lp).Name.ToString & " - " & node.ChildNodes.Item(lp).InnerText)
                    If node.ChildNodes.Item(lp).Name.ToString = "Site_ID" Then account_site_id = node.ChildNodes.Item(lp).InnerText
                    If account_site_id = i_site_id.Text Then
                        If node.ChildNodes.Item(lp).Name.ToString = "Approval" Then
                            category = "" : required = "" : email_address = "" : pending_review = ""
                            Dim attindexlp As Integer
                            For attindexlp = 0 To node.ChildNodes.Item(lp).Attributes.Count - 1
                                attribute = node.ChildNodes.Item(lp).Attributes.Item(attindexlp).Name.ToString
                                value = node.ChildNodes.Item(lp).Attributes.Item(attindexlp).Value.ToString
                                If attribute = "Category" Then category = value
                                If attribute = "Required" Then required = value
                                If attribute = "Email_Address" Then email_address = value
                                If attribute = "Pending_Review" Then pending_review = value
                            Next
                            ' An Approval without a Category attribute is ignored. Missing other
                            ' attributes stay empty strings, which add_category_to_list treats as
                            ' not "Yes".
                            If category <> "" Then
                                found = 0
                                ' A category already in the grid, from an earlier Account or a
                                ' repeated Approval, is not added again, so the first one read
                                ' keeps its Required, Email_Address and Pending_Review.
                                For attindexlp = 0 To i_category_approval_list.RowCount - 1
                                    If i_category_approval_list.Rows(attindexlp).Cells(1).Value = category Then
                                        found = True
                                        Exit For
                                    End If
                                Next
                                If found = 0 Then
                                    add_category_to_list(required, category, email_address, pending_review, account_site_id)
                                End If
                            End If
                        End If
                        ' The setup-changed box is cleared after each child of a matching Account,
                        ' so it reads False after a load that met any such child.
                        o_setup_has_changed.Checked = False
                    Else
                        ' this record is for a different site
                    End If
                Next
            Next
            Call populate_approver_list()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds one row with cells in column order: required checkbox, category, email address,
    ''' pending-review checkbox, site id. get_document_status and read_configuration read cells 0, 1
    ''' and 3 by these positions, so the order must not change. Only "Yes" ticks a checkbox; "No" or
    ''' an empty string leaves it clear.
    ''' </summary>
    Private Sub add_category_to_list(ByVal required, ByVal category, ByVal email_address, ByVal pending_review, ByVal site_id)
        Dim row As New DataGridViewRow()
        Dim cbCell As New DataGridViewCheckBoxCell()
        If required = "Yes" Then
            cbCell.Value = True
        Else
            cbCell.Value = False
        End If
        row.Cells.Add(cbCell)
        Dim tbCell As New DataGridViewTextBoxCell()
        tbCell.Value = category
        row.Cells.Add(tbCell)
        tbCell = New DataGridViewTextBoxCell()
        tbCell.Value = email_address
        row.Cells.Add(tbCell)
        cbCell = New DataGridViewCheckBoxCell()
        If pending_review = "Yes" Then
            cbCell.Value = True
            ' A category loaded as pending review also queues its review email at once; the lookup
            ' in create_category_email keeps this from adding a second unprocessed email.
            create_category_email(category)
        Else
            cbCell.Value = False
        End If
        row.Cells.Add(cbCell)
        tbCell = New DataGridViewTextBoxCell()
        tbCell.Value = site_id
        row.Cells.Add(tbCell)
        'Add the row to the DataGrid View.
        i_category_approval_list.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Adds two fixed entries to the drop-down items of column 2 on every call, so a second call
    ''' lists them twice. The implicit conversion throws InvalidCastException unless column 2 is a
    ''' combo box column.
    ''' </summary>
    Private Sub populate_approver_list()
        Dim combo As DataGridViewComboBoxColumn = _
             i_category_approval_list.Columns(2)
        combo.Items.Add("Item1")
        combo.Items.Add("Item2")
    End Sub

    ''' <summary>
    ''' Looks up srcfle in the history file xml_file and returns that entry's fields through the
    ''' ByRef arguments; all of them are empty when nothing matches. Each child of History is an
    ''' entry whose attributes may carry Original_Name, OBREREN_Name, Category, Size, Date, Owner
    ''' and Source.
    ''' </summary>
    Private Sub check_file_history(ByVal srcfle As Object, ByRef mfname As Object, ByRef fsize As Object, ByRef fdate As Object, ByRef fowner As Object, ByRef fsource As Object, ByVal xml_file As Object, ByRef fcategory As Object)
        Try
            Dim attribute_name, attribute_value As String
            Dim sfname As String = ""
            Dim myfile As String
            myfile = xml_file
            ' Outputs are cleared before any file access, so a failure while creating or loading
            ' the file returns them empty.
            mfname = ""
            fsize = ""
            fdate = ""
            fowner = ""
            fsource = ""
            fcategory = ""
            Try
                ' Dir returns an empty string when no file exists at the path. A new history file
                ' starts as an empty History element, so the first lookup returns empties instead
                ' of failing.
                If Dir(xml_file) = "" Then
                    Dim writer As New XmlTextWriter(myfile, Nothing)
                    writer.Indentation = 2
                    writer.Formatting = Formatting.Indented
                    writer.WriteStartDocument()
                    writer.WriteStartElement("History")
                    writer.WriteEndElement()
                    writer.WriteEndDocument()
                    writer.Close()
                End If
            Catch ex As Exception
            End Try
            Dim doc As XmlDocument = New XmlDocument()
            doc.Load(xml_file)
            Dim node As XmlNode
            Dim nodelist As XmlNodeList = doc.GetElementsByTagName("History")
            For Each node In nodelist
                Dim lp As Integer
                For lp = 0 To node.ChildNodes.Count - 1
                    Dim attindexlp As Integer
                    For attindexlp = 0 To node.ChildNodes.Item(lp).Attributes.Count - 1
                        attribute_name = node.ChildNodes.Item(lp).Attributes.Item(attindexlp).Name.ToString
                        attribute_value = node.ChildNodes.Item(lp).Attributes.Item(attindexlp).Value.ToString
                        If attribute_name = "Original_Name" Then sfname = attribute_value
                        If attribute_name = "OBREREN_Name" Then mfname = attribute_value
                        If attribute_name = "Category" Then fcategory = attribute_value
                        If attribute_name = "Size" Then fsize = attribute_value
                        If attribute_name = "Date" Then fdate = attribute_value
                        If attribute_name = "Owner" Then fowner = attribute_value
                        If attribute_name = "Source" Then fsource = attribute_value
                    Next
                    ' An entry matches when its OBREREN_Name equals the source file's name, or when
                    ' Source & "\" & Original_Name equals the full path. For example, Source
                    ' "C:\in" with Original_Name "a.pdf" matches "C:\in\a.pdf", "/" and "\" counting
                    ' as one separator. A match leaves that entry's values in the ByRef outputs.
                    If mfname = System.IO.Path.GetFileName(srcfle) Or Replace(fsource & "\" & sfname, "/", "\") = Replace(srcfle, "/", "\") Then
                        ' Exit For leaves only the entry loop; with a single History element, as a
                        ' created file has, the first matching entry wins.
                        Exit For
                    Else
                        ' Clearing after a mismatch keeps a non-matching entry's values out of the
                        ' outputs, and out of the next entry if that entry lacks some attributes.
                        sfname = "" : mfname = "" : fcategory = "" : fsize = "" : fdate = "" : fowner = "" : fsource = ""
                    End If
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Sets the value attribute of the element at /Details/mySettings/&lt;key&gt; and saves the
    ''' file, returning True only after the save. key goes into the XPath as given, so "a/b" reaches
    ''' a nested element. A missing element returns False without saving. A missing value attribute,
    ''' an unreadable file or a failed save also returns False, through the Catch.
    ''' </summary>
    Public Function writeXMLValue(ByVal filePath As String, ByVal key As String, ByVal NewValue As String) As Boolean
        Try
            Dim xDoc As New Xml.XmlDocument()
            xDoc.Load(filePath)
            Dim node As Xml.XmlElement = DirectCast(xDoc.DocumentElement.SelectSingleNode("/Details/mySettings/" & key), Xml.XmlElement)
            If node IsNot Nothing Then
                node.Attributes.GetNamedItem("value").Value = NewValue
                xDoc.Save(filePath)
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function


    Private Sub other_xml_examples()

    End Sub
End Class
