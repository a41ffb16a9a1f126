' Collects documents from the client folders named in this computer's profiles and stages each
' one, with an XML sidecar, in the watch folder for the web site. process_documents first loads a
' file-name exclude list, pauses the folder monitor timer, and asks the webdata form for this
' computer's PROFILE folders. Every query goes through the shared webdata_sql, webdata.ShowDialog,
' webdata_rowcnt and webdata_fields members, so each result must be read before the next query
' replaces it. For each matching profile it runs three passes: new or changed upload-folder files
' are staged as ADD or UPDATE, files dropped in the delete folder are staged as DELETE, and, with
' syncing on, history entries whose files are gone are made inactive. A per-profile history XML,
' read and written through check_file_history, add_file_history, update_file_history and
' delete_file_history, decides which case applies.
Imports System.IO
Imports System.Xml

Partial Public Class frmMainPage
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs to completion on the calling thread. The manual button and both monitor buttons are
    ''' disabled for the run and enabled again at the end. Values read from a profile (category,
    ''' folders, filter, display dates, security_id, approval address) are not reset between
    ''' profiles. An element missing from one profile therefore keeps the value from the profile
    ''' read before it, or its initial empty string for the first profile.
    ''' </summary>
    Public Sub process_documents()
        Dim category As String = ""
        Dim email As String = ""

        Dim client_folder_sync As String = ""
        Dim client_folder_file_type As String = ""

        Dim document_history_file_name As String = ""
        Dim history_attribute_value As String
        Dim history_attribute_name As String

        Dim document_file_size As String = ""
        Dim document_file_date As String = ""
        Dim document_file_owner As String
        Dim document_file_source As String
        Dim display_end_date As String = ""
        Dim client_folder_delete As String = ""
        Dim display_end As String = ""
        Dim display_start_date As String = ""
        Dim display_start As String = ""
        Dim security_id As String = ""
        Dim site_id As String = ""

        Dim target_file As String = ""
        Dim original_file As String = ""
        Dim original_category As String
        Dim original_file_name As String = ""
        ' Flags in this method use -1 for true and 0 for false, matching the numeric value of VB's
        ' True. The same convention applies to file_upload, category_is_new, category_in_setup and
        ' folder_monitor_timer_off.
        Dim file_excluded As Integer
        Dim file_upload As Integer
        Dim file_process As String = ""
        Dim generator As New Random
        Dim mdp_number_string As String
        Dim file_age As String
        Dim random_number As Integer

        ' Holds the exclude names, trimmed and lower-cased, at indices 0 to 100. k is the last
        ' filled index.
        Dim mdp_client_folder_excludes(100) As String
        Dim k As Integer
        Dim x1 As Integer
        Dim x2 As Integer
        Dim f As Integer
        Dim file_exclude_loop As Integer
        Dim category_list_reported As Integer
        Dim client_folder_fields As Integer

        Dim fileList() As FileInfo
        Dim folder_file_list As System.IO.DirectoryInfo
        Dim profile_file As System.IO.FileInfo

        Dim mdp_client_upload_folder_info As System.IO.DirectoryInfo
        Dim upload_files() As System.IO.FileInfo
        Dim response_mdp_client_upload_file_info As System.IO.FileInfo
        Dim mdp_client_delete_folder_info As System.IO.DirectoryInfo
        Dim response_folder_file_list() As System.IO.FileInfo

        Dim xml_node As System.Xml.XmlNode
        Dim xml_node_list As System.Xml.XmlNodeList
        Dim xmlDoc As System.Xml.XmlDocument

        Dim xml_sync_node As System.Xml.XmlNode
        Dim xml_sync_node_list As System.Xml.XmlNodeList
        Dim xmlSyncDoc As System.Xml.XmlDocument
        Dim response_mdp_category As Integer
        Dim sync_category As String

        Dim xmlWriter As System.Xml.XmlTextWriter

        Dim sql_statement As String
        Dim temp_mdp_current_file As String
        Dim temp_date As String

        Dim busy_check_reader As StreamReader
        Dim sync_file_name As String
        Dim source_file_rename As String
        Dim process_email As String = ""

        'COUNTS NUMBER OF FILES ON UPLOAD FOLDER
        Dim file_list As Integer

        Dim file_exclude As System.Xml.XmlDocument
        Dim file_excludes As XmlNodeList
        Dim file_exclude_reported As System.Xml.XmlNode

        Dim category_is_new As Integer = 0
        Dim category_in_setup As Integer
        Dim category_in_setup_loop As Integer
        Dim folder_monitor_timer_off As Integer
        Dim file_query_loop As Integer

        mdp_log(product_id + ", Process Documents", "Routine Begin.")
        ' The status list shows the run's progress. It is cleared and rewritten for each uploaded
        ' file and cleared again when the run ends.
        o_status.Items.Add("Processing documents...")
        o_status.Refresh()
        b_process_manual.Enabled = False
        b_folder_monitor_on_2.Enabled = False
        b_folder_monitor_off_2.Enabled = False

        'FIRST LOAD EXCLUDED FILES
        Try
            ' The exclude list is read from file_excludes.xml in the program's startup folder. If
            ' it cannot be loaded, the error is only logged and the run continues without name
            ' excludes.
            file_exclude = New System.Xml.XmlDocument
            file_exclude.Load(Application.StartupPath + "\file_excludes.xml")
            file_excludes = file_exclude.GetElementsByTagName("Documents")
            ' k starts at -1, so when the file has no File children the per-file exclude loop (For
            ' 0 To k) runs zero times.
            k = -1
            For Each file_exclude_reported In file_excludes
                For x1 = 0 To file_exclude_reported.ChildNodes.Count() - 1
                    ' Only children named File are taken, and their text is compared later against
                    ' the lower-cased file name, so matching is case-insensitive. For example, "
                    ' Thumbs.DB " is stored as thumbs.db.
                    If file_exclude_reported.ChildNodes.Item(x1).Name.ToString() = "File" Then
                        k = k + 1
                        mdp_client_folder_excludes(k) = Trim(LCase(file_exclude_reported.ChildNodes.Item(x1).InnerText))
                    End If
                Next
            Next
        Catch ex1 As Exception
            mdp_log(product_id + ", Process Documents", "Exclude File List Missing")
        End Try

        'CHECK IF FOLDER MONITOR IS ON OR OFF WHEN THIS ROUTINE IS CALLED
        If t_folder_monitor.Enabled = True Then
            folder_monitor_timer_off = -1
            mdp_log(product_id + ", Process Documents", "Timer On")
        Else
            folder_monitor_timer_off = 0
            mdp_log(product_id + ", Process Documents", "Timer Off")
        End If

        ' The monitor timer is off for the whole run. It is switched back on at the end only when
        ' it was on here, so a monitor that was already stopped stays stopped.
        If folder_monitor_timer_off = -1 Then
            t_folder_monitor.Enabled = False
        End If

        ' Selects the distinct PROFILE folders registered under this computer's name for client
        ' application FSCA. The current time goes into a literal ROWDATE column, a constant ROWEND
        ' column is added, and the [SID] token is written as is. The statement ends with the
        ' clause from random_and_for_query.
        sql_statement = "SELECT distinct site_id, computer_id, security_id, folder, client_application, folder_type," + "'[" + Now() + "]' as ROWDATE,'[ROWEND]' as ROWEND "
        sql_statement = sql_statement + "from mdp_client_folder "
        sql_statement = sql_statement + "where site_id = '[SID]' "
        sql_statement = sql_statement + "and folder_type = 'PROFILE' "
        sql_statement = sql_statement + "and computer_id = '" + Environment.MachineName.ToString + "' "
        sql_statement = sql_statement + "and client_application = 'FSCA' "
        sql_statement = sql_statement + "and " & random_and_for_query()
        ' When statement logging is on, the logged text has each mdp_ replaced by table_name_. The
        ' statement stored in webdata_sql is not changed.
        If log_sql_statements = -1 Then
            mdp_log("FSC, Load", ">>>>>QUERY(2):  " + Replace(sql_statement, "mdp_", "table_name_"))
        End If
        mdp_log(product_id + ", Process Documents", "Select Client Folder Profile+FSCA+" + Environment.MachineName.ToString)
        ' A query runs by storing its text in webdata_sql and showing the webdata form modally.
        ' The results are then read from webdata_rowcnt and webdata_fields, which the next query
        ' overwrites.
        webdata_sql = sql_statement
        webdata.ShowDialog()

        category_in_setup = 0
        category_is_new = 0
        mdp_log(product_id + ", Process Documents", "Select Client Folder Count:  " + (webdata_rowcnt - 1).ToString)
        ' Rows are read from index 1 through webdata_rowcnt - 1, the same count logged above. With
        ' a row count of 3, rows 1 and 2 are processed, and with a count of 1 nothing is.
        For client_folder_fields = 1 To webdata_rowcnt - 1
            ' fs_collector_admin_folder is not a local. It keeps the last profile folder after
            ' this method returns, and the history file for the profile is placed in it.
            fs_collector_admin_folder = webdata_fields(client_folder_fields, get_column_id("folder"))
            folder_file_list = New System.IO.DirectoryInfo(fs_collector_admin_folder)
            ' A profile folder that cannot be listed is logged and skipped.
            Try
                fileList = folder_file_list.GetFiles()
            Catch invalid_directory_exception As Exception
                mdp_log(product_id + ", Process Documents", "Invalid:  " + fs_collector_admin_folder)
                fileList = New FileInfo() {}
            End Try
            For Each profile_file In fileList
                ' Only the profile named mdpfsca_<site id>_<Windows user name>.xml is loaded,
                ' compared case-insensitively. For site 12 that is mdpfsca_12_<user>.xml. Every
                ' other file in the profile folder is ignored.
                If LCase(System.IO.Path.GetFileName(profile_file.FullName)) = LCase("mdpfsca_" + i_site_id.Text + "_" + Environment.UserName.ToString + ".xml") Then
                    'File found, do something
                    mdp_log(product_id + ", Process Documents", "Loading XML - " + profile_file.FullName)
                    ' Any error while processing this profile is logged with its full exception,
                    ' and the loop moves on to the next file in the folder. That includes loading
                    ' the profile, listing the delete folder or loading the history in the sync
                    ' pass.
                    Try
                        xmlDoc = New System.Xml.XmlDocument
                        xmlDoc.Load(profile_file.FullName)
                        xml_node_list = xmlDoc.GetElementsByTagName("Profile")

                        ' Each Profile element is handled on its own, so a file with several
                        ' Profile elements runs all three passes once per element. Children are
                        ' matched by exact name and unknown names are ignored. A repeated child
                        ' overrides the earlier one.
                        For Each xml_node In xml_node_list
                            For f = 0 To xml_node.ChildNodes.Count() - 1
                                Select Case xml_node.ChildNodes.Item(f).Name.ToString
                                    Case "Site_ID"
                                        site_id = xml_node.ChildNodes.Item(f).InnerText
                                        ' The Site_ID text is replaced by the site id entered on
                                        ' the form, so the comparison below passes whenever a
                                        ' Site_ID child was present. Without one, site_id keeps
                                        ' its value from an earlier profile, or stays empty at
                                        ' first, and the profile is skipped.
                                        site_id = i_site_id.Text
                                    Case "Category"
                                        category = xml_node.ChildNodes.Item(f).InnerText
                                    Case "Upload_Folder"
                                        ' upload_file_server_name is a shared member, not a local.
                                        ' It names the folder whose files are uploaded, and its
                                        ' paths are the ones handed to the history routines.
                                        upload_file_server_name = xml_node.ChildNodes.Item(f).InnerText
                                    Case "Sync_Folder"
                                        ' Later code tests only the exact values Y and N. Y turns
                                        ' on the file type filter and the inactivation pass. N
                                        ' makes the run delete each staged source file and each
                                        ' delete request. Any other value does neither.
                                        client_folder_sync = xml_node.ChildNodes.Item(f).InnerText
                                    Case "File_Type_Filter"
                                        client_folder_file_type = xml_node.ChildNodes.Item(f).InnerText
                                    Case "Delete_Folder"
                                        client_folder_delete = xml_node.ChildNodes.Item(f).InnerText
                                    Case "Approval_Email_Address"
                                        email = xml_node.ChildNodes.Item(f).InnerText
                                    Case "Display_Start"
                                        display_start = xml_node.ChildNodes.Item(f).InnerText
                                    Case "Display_Start_Date"
                                        display_start_date = xml_node.ChildNodes.Item(f).InnerText
                                    Case "Display_End"
                                        display_end = xml_node.ChildNodes.Item(f).InnerText
                                    Case "Display_End_Date"
                                        display_end_date = xml_node.ChildNodes.Item(f).InnerText
                                    Case "Security_ID"
                                        security_id = xml_node.ChildNodes.Item(f).InnerText
                                End Select
                            Next
                            mdp_log(product_id + ", Process Documents", "Site Compare: " + site_id + " - " + i_site_id.Text)
                            If site_id = i_site_id.Text Then
                                mdp_log(product_id + ", Process Documents", "Processing Site ID = " + site_id)
                                ' response_mdp_category becomes -1 once the profile's category is
                                ' found in column 1 of the approval grid.
                                response_mdp_category = 0
                                ' Category bookkeeping runs only when cmd_source is not fsca. In
                                ' fsca mode the sidecar status is always READY, so the grid is not
                                ' consulted here.
                                If cmd_source <> "fsca" Then
                                    mdp_log(product_id + ", Process Documents", "Source is FSCA")
                                    ' The scan stops at the first row whose column 1 equals the
                                    ' category. Only rows up to and including that match can set
                                    ' category_in_setup from a checked column 3.
                                    For category_in_setup_loop = 0 To i_category_approval_list.RowCount - 1
                                        If i_category_approval_list.Rows(category_in_setup_loop).Cells(3).Value = True Then
                                            category_in_setup = -1
                                        End If
                                        If i_category_approval_list.Rows(category_in_setup_loop).Cells(1).Value = category Then
                                            response_mdp_category = -1
                                            Exit For
                                        End If
                                    Next
                                    ' A category not yet in the grid is added with approval Yes
                                    ' when the profile gives an approval address, and No with an
                                    ' empty address otherwise. create_category_email is then
                                    ' called, and category_is_new makes the end-of-run message
                                    ' report the new category.
                                    If response_mdp_category = 0 Then

                                        If email <> "" Then
                                            add_category_to_list("Yes", category, email, "Yes", site_id)
                                        Else
                                            add_category_to_list("No", category, "", "Yes", site_id)
                                        End If

                                        create_category_email(category)
                                        category_is_new = -1
                                    End If
                                End If
                                ' The history file sits next to the profile and takes its name.
                                ' mdpfsca_12_<user>.xml has its history in
                                ' mdpfsca_12_<user>_history.xml in the same folder.
                                document_history_file_name = fs_collector_admin_folder + "\" + System.IO.Path.GetFileNameWithoutExtension(profile_file.FullName) + "_history.xml"
                                mdp_log(product_id + ", Process Documents", "History File:  " + document_history_file_name)
                                mdp_log(product_id + ", Process Documents", "Upload Folder:  " + upload_file_server_name)
                                '==================================================================================
                                '==================CHECK IF VALIDATION NEEDED======================================
                                '==================================================================================
                                '1-CHECK TO SEE IF FILE IS ON EXCLUDE LIST

                                mdp_client_upload_folder_info = New System.IO.DirectoryInfo(upload_file_server_name)
                                mdp_log(product_id + ", Process Documents", "Get Files")
                                Try
                                    ' The first pass only renames: every & in a file name becomes
                                    ' "and". A failed rename is logged and the file keeps its
                                    ' name. An error listing the folder goes to the handler around
                                    ' both passes, which skips this upload folder.
                                    upload_files = mdp_client_upload_folder_info.GetFiles
                                    For Each response_mdp_client_upload_file_info In upload_files
                                        ' check file name
                                        If InStr(response_mdp_client_upload_file_info.FullName, "&") > 0 Then
                                            Try
                                                source_file_rename = Replace(response_mdp_client_upload_file_info.FullName, "&", "and")
                                                ' RenameFile takes only the new file name, so the
                                                ' replaced path is cut down to its last part. For
                                                ' example, R&D.doc becomes RandD.doc in the same
                                                ' folder.
                                                My.Computer.FileSystem.RenameFile(response_mdp_client_upload_file_info.FullName, Path.GetFileName(source_file_rename))
                                                mdp_log(product_id + ", Process Documents", "Renamed File:  From " + response_mdp_client_upload_file_info.FullName + " TO " + source_file_rename)
                                            Catch ex3 As Exception
                                                mdp_log(product_id + ", Process Documents", "Error Renaming File:  " + response_mdp_client_upload_file_info.FullName)
                                            End Try
                                        End If
                                    Next
                                    'Now Process files
                                    file_list = 0
                                    ' The folder is listed again so that renamed files are seen
                                    ' under their new names. file_list gives the position for the
                                    ' status line, for example "(3 of 10)".
                                    upload_files = mdp_client_upload_folder_info.GetFiles
                                    For Each response_mdp_client_upload_file_info In upload_files
                                        file_list = file_list + 1
                                        o_status.Items.Clear()
                                        o_status.Items.Add("Processing document:" + response_mdp_client_upload_file_info.FullName + " (" + file_list.ToString + " of " + upload_files.Count.ToString + ")")
                                        mdp_log(product_id + ", Process Documents", "")
                                        mdp_log(product_id + ", Process Documents", "Processing file = " + response_mdp_client_upload_file_info.FullName)
                                        ' The exclusion tests below are independent, and each can
                                        ' only set file_excluded, never clear it. Any single match
                                        ' keeps the file out.
                                        file_excluded = 0
                                        'CHECK FOR EXCLUDES EXE
                                        If LCase(System.IO.Path.GetFileName(response_mdp_client_upload_file_info.FullName)) = "mdpfscconfig.xml" Then
                                            mdp_log(product_id + ", Process Documents", "Excluded(0A) = mdpfscconfig.xml")
                                            ' The config file is never staged, whatever the case
                                            ' of its name.
                                            file_excluded = -1
                                        End If
                                        'CHECK FOR EXCLUDED FILES
                                        If LCase(System.IO.Path.GetFileName(response_mdp_client_upload_file_info.FullName)) = LCase(System.IO.Path.GetFileName(document_history_file_name)) Then
                                            ' This matches by file name only, so any upload-folder
                                            ' file with the same name as this profile's history
                                            ' file is skipped.
                                            mdp_log(product_id + ", Process Documents", "Excluded(0B) = " + document_history_file_name)
                                            file_excluded = -1
                                        End If
                                        'CHECK FOR EXCLUDED FILES
                                        If LCase(System.Windows.Forms.Application.StartupPath) = LCase(System.IO.Path.GetDirectoryName(response_mdp_client_upload_file_info.FullName)) Then
                                            ' Files whose own folder is the program's startup
                                            ' folder, compared case-insensitively, are skipped.
                                            ' This covers an upload folder that points at the
                                            ' program directory.
                                            mdp_log(product_id + ", Process Documents", "Excluded(0C) = Startup Path")
                                            file_excluded = -1
                                        End If
                                        ' Compared against the lower-cased exclude names. Exit For
                                        ' stops at the first match.
                                        For file_exclude_loop = 0 To k
                                            If LCase(System.IO.Path.GetFileName(response_mdp_client_upload_file_info.FullName)) = mdp_client_folder_excludes(file_exclude_loop) Then
                                                mdp_log(product_id + ", Process Documents", "Excluded(0D) = Excluded File Name")
                                                file_excluded = -1
                                                Exit For
                                            End If
                                        Next
                                        If file_excluded = 0 Then
                                            ' These two are cleared before the history lookup so
                                            ' that a file without a history entry is not judged on
                                            ' the previous file's category or source if the lookup
                                            ' leaves them untouched. original_file, size, date and
                                            ' owner are passed in as they stand.
                                            original_category = ""
                                            document_file_source = ""
                                            check_file_history(response_mdp_client_upload_file_info.FullName, original_file, document_file_size, document_file_date, document_file_owner, document_file_source, document_history_file_name, original_category)
                                        End If

                                        ' A history entry recorded under a different category,
                                        ' compared case-insensitively, keeps the file out of this
                                        ' profile. An empty history category never excludes. The
                                        ' test runs even for files already excluded, which can
                                        ' only keep them excluded.
                                        If LCase(original_category) <> LCase(category) And original_category <> "" Then
                                            mdp_log(product_id + ", Process Documents", "Excluded(0E) = Category")
                                            file_excluded = -1
                                        End If

                                        If file_excluded = 0 Then
                                            mdp_log(product_id + ", Process Documents", "File Excluded = False")
                                            'Check if file is available for processing, sometimes it is busy
                                            Try
                                                ' Only a file accessed less than a minute ago is
                                                ' probed. Opening a reader fails while another
                                                ' process holds the file exclusively, and that marks
                                                ' the file excluded for this run. A successful probe
                                                ' waits half a second. Files accessed earlier are
                                                ' taken without a probe.
                                                If DateDiff(DateInterval.Minute, response_mdp_client_upload_file_info.LastAccessTime, Now) < 1 Then
                                                    busy_check_reader = New StreamReader(response_mdp_client_upload_file_info.FullName)
                                                    busy_check_reader.Close()
                                                    System.Threading.Thread.Sleep(500)
                                                End If
                                                mdp_log(product_id + ", Process Documents", "File Available For Processing")
                                            Catch ex4 As Exception
                                                mdp_log(product_id + ", Process Documents", "File Unavailable At This Time")
                                                file_excluded = -1
                                            End Try
                                        End If

                                        'FOR WORD DOCUMENTS BEING OPENED
                                        If Len(response_mdp_client_upload_file_info.Name) > 2 Then
                                            ' The length check keeps Substring in range. Names
                                            ' starting with ~$ are skipped whatever the earlier
                                            ' tests decided, while a name exactly two characters
                                            ' long is not tested.
                                            If response_mdp_client_upload_file_info.Name.Substring(0, 2) = "~$" Then
                                                file_excluded = -1
                                            End If
                                        End If

                                        'APPLYING FILTERS IF SELECTED SYNC OR DONT SYNC CLIENT DOCUMENTS
                                        If file_excluded = 0 Then
                                            ' The type filter applies only when syncing is Y. With
                                            ' any other sync value every extension is accepted.
                                            If client_folder_sync = "Y" Then
                                                mdp_log(product_id + ", Process Documents", "Sync'ing Folder")
                                                If client_folder_file_type <> "" Then
                                                    mdp_log(product_id + ", Process Documents", "File Filter: >" + client_folder_file_type + "<")
                                                    'Take out "." from file name and compare to file filter.
                                                    sync_file_name = LCase(System.IO.Path.GetExtension(response_mdp_client_upload_file_info.FullName))
                                                    ' The extension is lower-cased, its dot removed, and
                                                    ' it is searched for inside the lower-cased filter
                                                    ' text, so matching is by substring. With filter
                                                    ' PDF,DOC, a.doc gives doc, which is found, so the
                                                    ' file is kept. a.xls gives xls, which is not found,
                                                    ' so it is excluded. A file with no extension gives
                                                    ' an empty string, which InStr reports at position
                                                    ' 1, so it is kept.
                                                    sync_file_name = sync_file_name.Replace(".", "")
                                                    If InStr(LCase(client_folder_file_type), sync_file_name) = 0 Then
                                                        mdp_log(product_id + ", Process Documents", "File Filter Match: " + sync_file_name + " IN " + client_folder_file_type)
                                                        file_excluded = -1
                                                    End If
                                                Else
                                                    mdp_log(product_id + ", Process Documents", "File Filter: BLANK")
                                                End If
                                            End If

                                        End If


                                        If file_excluded = -1 Then
                                            mdp_log(product_id + ", Process Documents", "File Excluded")
                                        Else
                                            mdp_log(product_id + ", Process Documents", "File Included")

                                            ' A file with no staged name gets a new one in the
                                            ' watch folder: its base name, then @, the site id, a
                                            ' dash and a random number from 0 to 99998, then its
                                            ' extension. For report.pdf at site 12 drawing 4711
                                            ' that is report@12-4711.pdf. The loop draws again as
                                            ' long as Dir finds a file with that name.
                                            If original_file = "" Then
                                                random_number = generator.Next(99999)
                                                mdp_number_string = "@" + i_site_id.Text + "-" + random_number.ToString
                                                target_file = i_watch_folder.Text + "\" + System.IO.Path.GetFileNameWithoutExtension(response_mdp_client_upload_file_info.FullName) + mdp_number_string + System.IO.Path.GetExtension(response_mdp_client_upload_file_info.FullName)
                                                Do While Dir(target_file) <> ""
                                                    random_number = generator.Next(99999)
                                                    mdp_number_string = "@" + i_site_id.Text + "-" + random_number.ToString
                                                    target_file = i_watch_folder.Text + "\" + System.IO.Path.GetFileNameWithoutExtension(response_mdp_client_upload_file_info.FullName) + mdp_number_string + System.IO.Path.GetExtension(response_mdp_client_upload_file_info.FullName)
                                                Loop
                                            Else
                                                ' A file already known to the history reuses its
                                                ' staged name, so the same watch-folder file name is
                                                ' written again.
                                                target_file = i_watch_folder.Text + "\" + original_file
                                            End If

                                            mdp_log(product_id + ", Process Documents", "Target File = " + target_file)
                                            file_upload = 0
                                            file_process = ""

                                            mdp_log(product_id + ", Process Documents", "Checking file date - size - owner.")
                                            mdp_log(product_id + ", Process Documents", "File Name = " + response_mdp_client_upload_file_info.FullName)
                                            mdp_log(product_id + ", Process Documents", "File Size = " + response_mdp_client_upload_file_info.Length.ToString + " - History File Size = " + document_file_size)
                                            mdp_log(product_id + ", Process Documents", "File Date = " + document_file_date + " - History File Date = " + response_mdp_client_upload_file_info.LastWriteTime)
                                            mdp_log(product_id + ", Process Documents", "File Owner = " + document_file_owner + " - History File Owner = " & QueryFileSecurity(response_mdp_client_upload_file_info.FullName))

                                            ' When all four history values are present, the file
                                            ' is compared with its history in order: size, last
                                            ' write time as text, owner from QueryFileSecurity,
                                            ' then source folder. The first difference makes it an
                                            ' UPDATE. If any value is missing, there is no usable
                                            ' entry and the file is an ADD.
                                            If document_file_size <> "" And document_file_date <> "" And document_file_owner <> "" And document_file_source <> "" Then

                                                mdp_log(product_id + ", Process Documents", "Process This File = Y")
                                                mdp_log(product_id + ", Process Documents", "File Size:  " + document_file_size + " - " + response_mdp_client_upload_file_info.Length.ToString)
                                                ' document_file_size is text and Length is a Long,
                                                ' so VB converts for the comparison. A recorded 2048
                                                ' and 2048 bytes on disk match.
                                                If document_file_size = response_mdp_client_upload_file_info.Length Then
                                                    ' LastWriteTime is turned into text with the current
                                                    ' culture. The match needs the recorded date text to
                                                    ' equal this conversion exactly, seconds included.
                                                    file_age = response_mdp_client_upload_file_info.LastWriteTime
                                                    mdp_log(product_id + ", Process Documents", "File Date:  " + document_file_date + " - " + file_age)
                                                    If document_file_date = file_age Then
                                                        mdp_log(product_id + ", Process Documents", "File Owner:  " + document_file_owner + " - " & QueryFileSecurity(response_mdp_client_upload_file_info.FullName))
                                                        If document_file_owner = QueryFileSecurity(response_mdp_client_upload_file_info.FullName) Then
                                                            'CHECK Current File Location
                                                            mdp_log(product_id + ", Process Documents", "File Source:  " + LCase(document_file_source) + " - " + LCase(System.IO.Path.GetDirectoryName(response_mdp_client_upload_file_info.FullName)))
                                                            ' The source folder matches case-insensitively, so
                                                            ' nothing has changed locally. The database is then
                                                            ' asked whether an active document row with the
                                                            ' staged name exists.
                                                            If LCase(document_file_source) = LCase(System.IO.Path.GetDirectoryName(response_mdp_client_upload_file_info.FullName)) Then
                                                                'NO INSERT REQUIRED
                                                                file_query_loop = 1
                                                                ' This makes up to five attempts. A positive count
                                                                ' ends the loop at once. An error reading the count
                                                                ' waits two seconds before the next attempt. A zero
                                                                ' count tries again without waiting.
                                                                Do
                                                                    mdp_log(product_id + ", Process Documents", "Query Loop #" + file_query_loop.ToString)
                                                                    sql_statement = "SELECT count(*) as cnt," + "'[" + Now() + "]' as ROWDATE,'[ROWEND]' as ROWEND "
                                                                    sql_statement = sql_statement + "from mdp_document "
                                                                    sql_statement = sql_statement + "where site_id = '[SID]' "
                                                                    temp_mdp_current_file = original_file
                                                                    ' Each value placed inside quotes passes through
                                                                    ' sanitize_data on a temporary copy first. Because
                                                                    ' strings are immutable, original_file itself keeps
                                                                    ' its value.
                                                                    sanitize_data(temp_mdp_current_file, 3)
                                                                    sql_statement = sql_statement + "and file_name  = '" + temp_mdp_current_file + "' "
                                                                    sql_statement = sql_statement + "and active  = 'Y' "
                                                                    sql_statement = sql_statement + "and " & random_and_for_query() & " "
                                                                    sql_statement = sql_statement + "and " & random_and_for_query()
                                                                    If log_sql_statements = -1 Then
                                                                        mdp_log("FSC, Load", ">>>>>QUERY(3):  " + Replace(sql_statement, "mdp_", "table_name_"))
                                                                    End If
                                                                    webdata_sql = sql_statement
                                                                    webdata.ShowDialog()
                                                                    Try
                                                                        If webdata_fields(1, get_column_id("cnt")) > 0 Then
                                                                            Exit Do
                                                                        End If
                                                                    Catch ex6 As Exception
                                                                        System.Threading.Thread.Sleep(2000)
                                                                    End Try
                                                                    file_query_loop = file_query_loop + 1
                                                                Loop Until file_query_loop > 5
                                                                ' The last result decides. Zero active rows makes
                                                                ' the file an ADD again under its existing staged
                                                                ' name: it is copied if absent and described anew,
                                                                ' without a new history entry. A non-zero count
                                                                ' leaves it alone. If the count cannot be read, the
                                                                ' file is neither staged nor changed.
                                                                Try
                                                                    If webdata_fields(1, get_column_id("cnt")) = 0 Then
                                                                        file_upload = -1
                                                                        file_process = "ADD"
                                                                        mdp_log(product_id + ", Process Documents", "Document is not in database - Process = Update")
                                                                    Else
                                                                        mdp_log(product_id + ", Process Documents", "No change in file attributes - Document is in database - Process = No")
                                                                    End If
                                                                Catch ex7 As Exception
                                                                End Try
                                                            Else
                                                                file_upload = -1
                                                                ' The same size, date and owner in a different
                                                                ' folder still counts as a change, and the file is
                                                                ' staged again under its staged name.
                                                                file_process = "UPDATE"
                                                                mdp_log(product_id + ", Process Documents", "History File Name <> File Name - Process = Update")
                                                            End If
                                                        Else
                                                            file_upload = -1
                                                            file_process = "UPDATE"
                                                            mdp_log(product_id + ", Process Documents", "History File Owner <> File Owner - Process = Update")
                                                        End If
                                                    Else
                                                        file_upload = -1
                                                        file_process = "UPDATE"
                                                        mdp_log(product_id + ", Process Documents", "History File Date <> File Date - Process = Update")
                                                    End If
                                                Else
                                                    file_upload = -1
                                                    file_process = "UPDATE"
                                                    mdp_log(product_id + ", Process Documents", "History File Size <> File Size - Process = Update")
                                                End If
                                            Else
                                                file_upload = -1
                                                ' No usable history entry exists, so the file is
                                                ' treated as new, with the name chosen above.
                                                file_process = "ADD"
                                                mdp_log(product_id + ", Process Documents", "File has not been uploaded previously - Process = Add")
                                            End If
                                            'THIS IS WHERE WE MAKE ADD OR UPDATES OF HISTORY FILE
                                            If file_upload = -1 Then

                                                mdp_log(product_id + ", Process Documents", "Process This File = Y")
                                                ' For an ADD, a file without a staged name first
                                                ' gets a history entry linking its upload path to
                                                ' target_file, category, size and write time. The
                                                ' copy is skipped when the watch folder already
                                                ' holds a file with the target name.
                                                If file_process = "ADD" Then

                                                    If original_file = "" Then
                                                        mdp_log(product_id + ", Process Documents", "Add History")
                                                        add_file_history(response_mdp_client_upload_file_info.FullName, target_file, category, response_mdp_client_upload_file_info.Length, response_mdp_client_upload_file_info.LastWriteTime, document_history_file_name)
                                                    End If

                                                    If Dir(target_file) = "" Then
                                                        mdp_log(product_id + ", Process Documents", "Copy Document:  " + response_mdp_client_upload_file_info.FullName + " TO " + target_file)
                                                        FileCopy(response_mdp_client_upload_file_info.FullName, target_file)
                                                    End If
                                                End If
                                                ' For an UPDATE, the history entry is rewritten,
                                                ' then target_file is rebuilt from original_file
                                                ' before the copy into the watch folder.
                                                If file_process = "UPDATE" Then
                                                    mdp_log(product_id + ", Process Documents", "Update History")
                                                    update_file_history(response_mdp_client_upload_file_info.FullName, target_file, category, response_mdp_client_upload_file_info.Length, response_mdp_client_upload_file_info.LastWriteTime, document_history_file_name)

                                                    target_file = i_watch_folder.Text + "\" + original_file

                                                    mdp_log(product_id + ", Process Documents", "Copy Document:  " + response_mdp_client_upload_file_info.FullName + " TO " + target_file)
                                                    FileCopy(response_mdp_client_upload_file_info.FullName, target_file)
                                                End If

                                                '2-NOW CREATE FILE.XML
                                                xmlWriter = New XmlTextWriter(target_file + ".xml", Nothing)
                                                xmlWriter.Indentation = 2
                                                xmlWriter.Formatting = Formatting.Indented
                                                ' Each staged document gets a sidecar named after it
                                                ' plus .xml, for example report@12-4711.pdf.xml. The
                                                ' whole element is written and the writer closed
                                                ' before the next file is handled.
                                                xmlWriter.WriteStartDocument()
                                                xmlWriter.WriteStartElement("Document")
                                                xmlWriter.WriteElementString("Application", "FSC")
                                                xmlWriter.WriteElementString("Site_ID", i_site_id.Text)
                                                xmlWriter.WriteElementString("Site_Name", l_site_name.Text)
                                                ' The account id and password are written only in
                                                ' their RijndaelSimple-encrypted form, using the
                                                ' settings held by that class.
                                                xmlWriter.WriteElementString("User_ID", RijndaelSimple.Encrypt(i_account_id.Text, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, RijndaelSimple.initVector, RijndaelSimple.keySize))
                                                xmlWriter.WriteElementString("User_Password", RijndaelSimple.Encrypt(i_account_password.Text, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, RijndaelSimple.initVector, RijndaelSimple.keySize))
                                                ' In fsca mode the status is always READY. Otherwise
                                                ' get_document_status decides from the category.
                                                If cmd_source = "fsca" Then
                                                    xmlWriter.WriteElementString("Status", "READY")
                                                Else
                                                    xmlWriter.WriteElementString("Status", get_document_status(category))
                                                End If

                                                ' The approval address comes from column 2 of the
                                                ' grid row whose column 1 is the category. With no
                                                ' match it stays empty. With several matches the
                                                ' last one wins, because the loop does not stop
                                                ' early.
                                                process_email = ""
                                                For category_list_reported = 0 To i_category_approval_list.RowCount - 1
                                                    If i_category_approval_list.Rows(category_list_reported).Cells(1).Value = category Then
                                                        process_email = i_category_approval_list.Rows(category_list_reported).Cells(2).Value
                                                    End If
                                                Next

                                                ' For a PENDING APPROVAL category outside fsca mode,
                                                ' an approval row is inserted with approved N and
                                                ' type UPLOAD. It is then counted back by site,
                                                ' staged file name, category and timestamp. The
                                                ' outcome is only logged, and the sidecar is written
                                                ' either way.
                                                If get_document_status(category) = "PENDING APPROVAL" And cmd_source <> "fsca" Then
                                                    mdp_log(product_id + ", Process Documents", "Insert Pending Approval")
                                                    sql_statement = "insert into mdp_approval (site_id,  file_name, approved, type, approval_email_address, category_name, date_time_stamp) "
                                                    sql_statement = sql_statement + "select "
                                                    sql_statement = sql_statement + "'[SID]',"
                                                    temp_mdp_current_file = System.IO.Path.GetFileName(target_file)
                                                    sanitize_data(temp_mdp_current_file, 3)
                                                    sql_statement = sql_statement + "'" + temp_mdp_current_file + "',"
                                                    sql_statement = sql_statement + "'N',"
                                                    sql_statement = sql_statement + "'UPLOAD',"
                                                    temp_mdp_current_file = process_email
                                                    sanitize_data(temp_mdp_current_file, 3)
                                                    sql_statement = sql_statement + "'" + temp_mdp_current_file + "',"
                                                    temp_mdp_current_file = category
                                                    sanitize_data(temp_mdp_current_file, 1)
                                                    sql_statement = sql_statement + "'" + temp_mdp_current_file + "',"
                                                    ' temp_date is taken once and reused in the
                                                    ' confirming query, so the insert and the check
                                                    ' carry the same timestamp text.
                                                    temp_date = Now
                                                    sql_statement = sql_statement + "'" + temp_date + "'"
                                                    sql_statement = sql_statement + " where " & random_and_for_query()
                                                    If log_sql_statements = -1 Then
                                                        mdp_log("FSC, Load", ">>>>>QUERY(3):  " + Replace(sql_statement, "mdp_", "table_name_"))
                                                    End If
                                                    webdata_sql = sql_statement
                                                    webdata.ShowDialog()

                                                    sql_statement = "SELECT count(*) as cnt," + "'[" + Now() + "]' as ROWDATE,'[ROWEND]' as ROWEND "
                                                    sql_statement = sql_statement + "from mdp_approval "
                                                    sql_statement = sql_statement + "where site_id = '[SID]' "
                                                    temp_mdp_current_file = System.IO.Path.GetFileName(target_file)
                                                    sanitize_data(temp_mdp_current_file, 3)
                                                    sql_statement = sql_statement + "and file_name = '" + temp_mdp_current_file + "' "
                                                    temp_mdp_current_file = category
                                                    sanitize_data(temp_mdp_current_file, 1)
                                                    sql_statement = sql_statement + "and category_name = '" + temp_mdp_current_file + "' "
                                                    sql_statement = sql_statement + "and date_time_stamp = '" + temp_date + "' "
                                                    sql_statement = sql_statement + "and " & random_and_for_query()
                                                    If log_sql_statements = -1 Then
                                                        mdp_log("FSC, Load", ">>>>>QUERY(4):  " + Replace(sql_statement, "mdp_", "table_name_"))
                                                    End If
                                                    webdata_sql = sql_statement
                                                    webdata.ShowDialog()
                                                    If webdata_fields(1, get_column_id("cnt")) = 0 Then
                                                        mdp_log(product_id + ", Process Documents", "INSERT FAILED.")
                                                    Else
                                                        mdp_log(product_id + ", Process Documents", "Insert successful.")
                                                    End If
                                                End If
                                                ' The address written here is the one chosen from
                                                ' the grid above, not the profile's
                                                ' Approval_Email_Address, and it may be empty.
                                                xmlWriter.WriteElementString("Approval_Email_Address", process_email)
                                                xmlWriter.WriteElementString("File_Name", System.IO.Path.GetFileName(target_file))
                                                ' Source records the computer name and the file's
                                                ' folder, for example PC01\D:\Upload.
                                                xmlWriter.WriteElementString("Source", Environment.MachineName.ToString + "\" + System.IO.Path.GetDirectoryName(response_mdp_client_upload_file_info.FullName))
                                                xmlWriter.WriteElementString("Category", category)
                                                xmlWriter.WriteElementString("Process", file_process)
                                                xmlWriter.WriteElementString("Display_Start", display_start_date)
                                                xmlWriter.WriteElementString("Display_End", display_end_date)
                                                ' Display and Active are always Y for staged
                                                ' uploads. Only the DELETE sidecar leaves them
                                                ' empty.
                                                xmlWriter.WriteElementString("Display", "Y")
                                                xmlWriter.WriteElementString("Active", "Y")
                                                ' Each Meta element carries a display name, a static
                                                ' name and its value in the Content attribute. Size
                                                ' and write time are converted to text, the write
                                                ' time with the same conversion used in the history
                                                ' comparison.
                                                xmlWriter.WriteStartElement("Meta")
                                                xmlWriter.WriteAttributeString("DisplayName", "Title")
                                                xmlWriter.WriteAttributeString("StaticName", "Title")
                                                xmlWriter.WriteAttributeString("Content", System.IO.Path.GetFileName(target_file))
                                                xmlWriter.WriteEndElement()
                                                xmlWriter.WriteStartElement("Meta")
                                                xmlWriter.WriteAttributeString("DisplayName", "File Size")
                                                xmlWriter.WriteAttributeString("StaticName", "File Size")
                                                xmlWriter.WriteAttributeString("Content", response_mdp_client_upload_file_info.Length)
                                                xmlWriter.WriteEndElement()
                                                xmlWriter.WriteStartElement("Meta")
                                                xmlWriter.WriteAttributeString("DisplayName", "Create Date")
                                                xmlWriter.WriteAttributeString("StaticName", "Create Date")
                                                xmlWriter.WriteAttributeString("Content", response_mdp_client_upload_file_info.LastWriteTime)
                                                xmlWriter.WriteEndElement()
                                                xmlWriter.WriteStartElement("Meta")
                                                xmlWriter.WriteAttributeString("DisplayName", "Owner")
                                                xmlWriter.WriteAttributeString("StaticName", "Owner")
                                                xmlWriter.WriteAttributeString("Content", QueryFileSecurity(response_mdp_client_upload_file_info.FullName))
                                                xmlWriter.WriteEndElement()

                                                ' Closes Document after the four Meta elements.
                                                ' WriteEndDocument then closes anything still open
                                                ' before the writer is closed.
                                                xmlWriter.WriteEndElement()

                                                xmlWriter.WriteEndDocument()
                                                xmlWriter.Close()
                                                mdp_log(product_id + ", Process Documents", "Document's Meta XML Closed.")
                                            Else
                                                mdp_log(product_id + ", Process Documents", "Skip this file = " + response_mdp_client_upload_file_info.FullName + ".")
                                            End If
                                            'Wait a half second and then try to delete file
                                            System.Threading.Thread.Sleep(500)
                                            Try
                                                ' Only an included file is deleted, and only when
                                                ' syncing is exactly N. With Y the source stays in
                                                ' place for the inactivation pass, and excluded
                                                ' files are never touched. A failed delete is logged
                                                ' with its full exception.
                                                If client_folder_sync = "N" Then
                                                    Kill(response_mdp_client_upload_file_info.FullName)
                                                    mdp_log(product_id + ", Process Documents", "Deleting Source Document:  " + response_mdp_client_upload_file_info.FullName)
                                                End If
                                            Catch delete_exception As Exception
                                                mdp_log(product_id + ", Process Documents", "ERROR(1):  " + delete_exception.ToString)
                                            End Try
                                        End If

                                    Next
                                    ' Clears the per-file status line. An error while renaming,
                                    ' copying or writing a sidecar stops the remaining files of
                                    ' this upload folder and is logged, and the delete and sync
                                    ' passes still run.
                                    o_status.Items.Clear()
                                Catch invalid_directory_exception As Exception
                                    mdp_log(product_id + ", Process Documents", "Invalid:  " + invalid_directory_exception.ToString)
                                    mdp_log(product_id + ", Process Documents", "Invalid:  " + upload_file_server_name)
                                End Try
                                '==================================================================================
                                '==================END CHECK IF VALIDATION NEEDED==================================
                                '==================================================================================
                                '================================DELETE DOCUMENT APPROVED==========================
                                mdp_log(product_id + ", Process Documents", "")
                                ' In the delete pass, each file placed in the profile's delete
                                ' folder is a request to take the matching upload-folder document
                                ' off the web site. The request is matched by file name to its
                                ' history entry.
                                If client_folder_delete <> "" Then
                                    mdp_log(product_id + ", Process Documents", "Delete Document")
                                    mdp_client_delete_folder_info = New System.IO.DirectoryInfo(client_folder_delete)
                                    ' An error listing the delete folder is caught by the handler
                                    ' around this profile, so the sync pass for this profile is
                                    ' not reached.
                                    response_folder_file_list = mdp_client_delete_folder_info.GetFiles
                                    For Each response_mdp_client_upload_file_info In response_folder_file_list
                                        mdp_log(product_id + ", Process Documents", "Document:  " + response_mdp_client_upload_file_info.FullName)
                                        file_excluded = 0
                                        If LCase(System.IO.Path.GetFileName(response_mdp_client_upload_file_info.FullName)) = "mdpfscconfig.xml" Then
                                            file_excluded = -1
                                        End If
                                        ' Unlike the upload pass, this checks the fixed name
                                        ' mdpfschistory.xml and does not consult the exclude list.
                                        If LCase(System.IO.Path.GetFileName(response_mdp_client_upload_file_info.FullName)) = "mdpfschistory.xml" Then
                                            file_excluded = -1
                                        End If
                                        If LCase(System.Windows.Forms.Application.StartupPath) = LCase(System.IO.Path.GetDirectoryName(response_mdp_client_upload_file_info.FullName)) Then
                                            file_excluded = -1
                                        End If
                                        ' A request is honoured only when the file's owner, as
                                        ' reported by QueryFileSecurity, equals the profile's
                                        ' Security_ID. With no Security_ID in the profile, that is
                                        ' compared with an empty string.
                                        If QueryFileSecurity(response_mdp_client_upload_file_info.FullName) <> security_id Then
                                            file_excluded = -1
                                        End If
                                        If file_excluded = -1 Then
                                            mdp_log(product_id + ", Process Documents", "File Excluded")
                                        Else
                                            mdp_log(product_id + ", Process Documents", "File Included")
                                            ' The history is looked up under the upload-folder
                                            ' path with the request's file name, the same path the
                                            ' upload pass used. A request file named report.pdf
                                            ' looks up <upload folder>\report.pdf.
                                            check_file_history(upload_file_server_name + "\" + System.IO.Path.GetFileName(response_mdp_client_upload_file_info.FullName), original_file, document_file_size, document_file_date, document_file_owner, document_file_source, document_history_file_name, original_category)
                                            'Create website reference file names
                                            ' With no meta row on the portal, target_file stays empty
                                            ' and nothing is staged for this request.
                                            target_file = ""
                                            mdp_log(product_id + ", Process Documents", "Selecting Meta for document - " + original_file)
                                            ' Looks for the Owner meta row whose value is LIKE the
                                            ' recorded owner and whose file name is the staged
                                            ' name. A match supplies the watch-folder name for the
                                            ' delete.
                                            sql_statement = "SELECT *," + "'[" + Now() + "]' as ROWDATE,'[ROWEND]' as ROWEND "
                                            sql_statement = sql_statement + "from mdp_document_meta "
                                            temp_mdp_current_file = document_file_owner
                                            sanitize_data(temp_mdp_current_file, 3)
                                            sql_statement = sql_statement + "where site_id = '[SID]' and column_name = 'Owner' and value like '" + temp_mdp_current_file + "' and "
                                            temp_mdp_current_file = original_file
                                            sanitize_data(temp_mdp_current_file, 3)
                                            sql_statement = sql_statement + "file_name =  '" + temp_mdp_current_file + "'"
                                            If log_sql_statements = -1 Then
                                                mdp_log("FSC, Load", ">>>>>QUERY(5):  " + Replace(sql_statement, "mdp_", "table_name_"))
                                            End If
                                            webdata_sql = sql_statement
                                            webdata.ShowDialog()
                                            ' Any returned row counts as found, and the file_name
                                            ' of row 1 becomes target_file.
                                            If webdata_rowcnt > 0 Then
                                                mdp_log(product_id + ", Process Documents", "Meta Found = Y")
                                                mdp_log(product_id + ", Process Documents", "Target File:  " + target_file)
                                                target_file = i_watch_folder.Text + "\" + webdata_fields(1, get_column_id("file_name"))
                                            End If
                                            'Get Information
                                            If target_file <> "" Then
                                                file_upload = 0
                                                file_process = ""

                                                ' A DELETE is staged only when the history has all
                                                ' four values. Otherwise file_process stays empty
                                                ' and no sidecar is written, though the request file
                                                ' is still removed below when syncing is N.
                                                If document_file_size <> "" And document_file_date <> "" And document_file_owner <> "" And document_file_source <> "" Then

                                                    file_process = "DELETE"
                                                    file_upload = -1

                                                End If
                                                mdp_log(product_id + ", Process Documents", "Process ID = " + file_process)
                                                If file_upload = -1 Then
                                                    If file_process = "DELETE" Then
                                                        mdp_log(product_id + ", Process Documents", "Delete History")
                                                        ' The history entry is removed under the
                                                        ' upload-folder path. The request file itself is
                                                        ' then copied to the staged name, so a file sits
                                                        ' beside its DELETE sidecar.
                                                        delete_file_history(upload_file_server_name + "\" + System.IO.Path.GetFileName(response_mdp_client_upload_file_info.FullName), document_history_file_name)
                                                        mdp_log(product_id + ", Process Documents", "Copying Source Document " + response_mdp_client_upload_file_info.FullName + " TO " + target_file)
                                                        FileCopy(response_mdp_client_upload_file_info.FullName, target_file)
                                                    End If
                                                    mdp_log(product_id + ", Process Documents", "Opening Document XML:  " + target_file + ".xml")
                                                    ' The DELETE sidecar repeats the identity fields but
                                                    ' leaves the display dates, Display and Active empty
                                                    ' and has no Meta entries. Each grid row matching
                                                    ' the category adds its own Approval_Email_Address
                                                    ' element.
                                                    xmlWriter = New XmlTextWriter(target_file + ".xml", Nothing)
                                                    xmlWriter.Indentation = 2
                                                    xmlWriter.Formatting = Formatting.Indented
                                                    xmlWriter.WriteStartDocument()
                                                    xmlWriter.WriteStartElement("Document")
                                                    xmlWriter.WriteElementString("Application", "FSC")
                                                    xmlWriter.WriteElementString("Site_ID", i_site_id.Text)
                                                    xmlWriter.WriteElementString("Site_Name", l_site_name.Text)
                                                    xmlWriter.WriteElementString("User_ID", RijndaelSimple.Encrypt(i_account_id.Text, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, RijndaelSimple.initVector, RijndaelSimple.keySize))
                                                    xmlWriter.WriteElementString("User_Password", RijndaelSimple.Encrypt(i_account_password.Text, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, RijndaelSimple.initVector, RijndaelSimple.keySize))
                                                    If cmd_source = "fsca" Then
                                                        mdp_log(product_id + ", Process Documents", "Document status = READY.")
                                                        xmlWriter.WriteElementString("Status", "READY")
                                                    Else
                                                        mdp_log(product_id + ", Process Documents", "Document status = " & get_document_status(category) & ".")
                                                        xmlWriter.WriteElementString("Status", get_document_status(category))
                                                    End If
                                                    For category_list_reported = 0 To i_category_approval_list.RowCount - 1
                                                        If i_category_approval_list.Rows(category_list_reported).Cells(1).Value = category Then
                                                            xmlWriter.WriteElementString("Approval_Email_Address", i_category_approval_list.Rows(category_list_reported).Cells(2).Value)
                                                        End If
                                                    Next

                                                    xmlWriter.WriteElementString("File_Name", System.IO.Path.GetFileName(target_file))
                                                    xmlWriter.WriteElementString("Source", Environment.MachineName.ToString + "\" + System.IO.Path.GetDirectoryName(response_mdp_client_upload_file_info.FullName))
                                                    xmlWriter.WriteElementString("Category", category)
                                                    xmlWriter.WriteElementString("Process", file_process)
                                                    xmlWriter.WriteElementString("Display_Start", "")
                                                    xmlWriter.WriteElementString("Display_End", "")
                                                    xmlWriter.WriteElementString("Display", "")
                                                    xmlWriter.WriteElementString("Active", "")
                                                    xmlWriter.WriteEndElement()
                                                    xmlWriter.WriteEndDocument()
                                                    xmlWriter.Close()
                                                    mdp_log(product_id + ", Process Documents", "Closing Document XML")
                                                End If
                                            Else
                                                mdp_log(product_id + ", Process Documents", "This document is not on the web site.")
                                                ' Command() is non-empty only when the program was
                                                ' started with arguments, and only then is the user
                                                ' told that the file is not yet on the web site.
                                                If Command() <> "" Then
                                                    MsgBox("There is no record of this file on the web site.  Please give the upload process for this file time to finish before requesting to delete it from the web site.", MsgBoxStyle.OkOnly, "File Not Available For Delete")
                                                End If
                                            End If
                                            'DELETE FILE
                                            If client_folder_sync = "N" Then
                                                ' The request file is removed when syncing is N,
                                                ' whether or not a DELETE was staged. A failure here
                                                ' goes to the handler around this profile.
                                                mdp_log(product_id + ", Process Documents", "Deleting Source Document:  " + response_mdp_client_upload_file_info.FullName)
                                                Kill(response_mdp_client_upload_file_info.FullName)
                                            End If

                                        End If
                                    Next
                                Else
                                    ' No delete folder is configured, so the delete pass is
                                    ' skipped.
                                    mdp_log(product_id + ", Process Documents", "Delete Folder:  {NULL}")
                                End If
                                '================================END DELETE DOCUMENT APPROVED======================

                                '==================================================================================
                                '==================START SYNC FOLDER DELETE (DELETE ON SERVER BOX IF DELETED OFF SERVER)DOCUMENT APPROVED====================
                                mdp_log(product_id + ", Process Documents", "")
                                mdp_log(product_id + ", Process Documents", "Sync Folder:  " + client_folder_sync)

                                ' In the sync pass, with syncing Y, each history entry of this
                                ' profile's category is checked. If its upload file is gone and
                                ' its staged copy is no longer in the watch folder, the document
                                ' is marked not displayed, inactive and ready to delete, and its
                                ' history entry is removed.
                                If client_folder_sync = "Y" Then
                                    mdp_log(product_id + ", Process Documents", "Check documents in the Sync folder.")
                                    xmlSyncDoc = New System.Xml.XmlDocument
                                    ' A missing or unreadable history file raises into the handler
                                    ' around this profile, which logs it and ends this profile's
                                    ' processing.
                                    xmlSyncDoc.Load(document_history_file_name)
                                    xml_sync_node_list = xmlSyncDoc.GetElementsByTagName("History")
                                    sync_category = ""

                                    For Each xml_sync_node In xml_sync_node_list
                                        ' Each child of History is one entry, read from its
                                        ' Original_Name, OBREREN_Name and Category attributes. An
                                        ' attribute missing from an entry keeps the previous
                                        ' entry's value.
                                        For f = 0 To xml_sync_node.ChildNodes.Count() - 1
                                            For x2 = 0 To xml_sync_node.ChildNodes.Item(f).Attributes.Count - 1
                                                history_attribute_name = xml_sync_node.ChildNodes.Item(f).Attributes.Item(x2).Name.ToString
                                                history_attribute_value = xml_sync_node.ChildNodes.Item(f).Attributes.Item(x2).Value.ToString
                                                If history_attribute_name = "Original_Name" Then
                                                    original_file_name = history_attribute_value
                                                End If
                                                If history_attribute_name = "OBREREN_Name" Then
                                                    original_file = history_attribute_value
                                                End If
                                                If history_attribute_name = "Category" Then
                                                    sync_category = history_attribute_value
                                                End If
                                            Next
                                            ' Only entries whose category matches this profile's
                                            ' category, compared case-insensitively, are checked.
                                            ' The others are left for the profile they belong to.
                                            If LCase(sync_category) = LCase(category) Then
                                                mdp_log(product_id + ", Process Documents", "Checking File Existence(1):  " + upload_file_server_name + "\" + original_file_name)
                                                If Dir(upload_file_server_name + "\" + original_file_name) = "" Then
                                                    mdp_log(product_id + ", Process Documents", "Document Not Found(1):  " + upload_file_server_name + "\" + original_file_name)
                                                    ' A staged copy still in the watch folder counts as
                                                    ' present, so a document whose staged copy is still
                                                    ' there is left alone in this run.
                                                    target_file = i_watch_folder.Text + "\" + original_file
                                                    mdp_log(product_id + ", Process Documents", "Checking File Existence(2):  " + target_file)
                                                    If Dir(target_file) = "" Then
                                                        mdp_log(product_id + ", Process Documents", "Document Not Found(2):  " + target_file)
                                                        mdp_log(product_id + ", Process Documents", "Inactivating document = " + original_file + ".")
                                                        temp_mdp_current_file = original_file
                                                        sanitize_data(temp_mdp_current_file, 3)
                                                        ' The document row is kept but marked with display
                                                        ' N, active N and ready_to_delete Y for every row
                                                        ' with this staged name on the site.
                                                        sql_statement = "update mdp_document set display = 'N', active = 'N', ready_to_delete = 'Y' where site_id='[SID]' and file_name = '" + temp_mdp_current_file + "'"
                                                        If log_sql_statements = -1 Then
                                                            mdp_log("FSC, Load", ">>>>>QUERY(6):  " + Replace(sql_statement, "mdp_", "table_name_"))
                                                        End If
                                                        webdata_sql = sql_statement
                                                        webdata.ShowDialog()
                                                        ' The loop walks the history already loaded in
                                                        ' memory, so removing the entry from the file does
                                                        ' not change which entries this pass visits.
                                                        delete_file_history(upload_file_server_name + "\" + original_file_name, document_history_file_name)
                                                    Else
                                                        mdp_log(product_id + ", Process Documents", "Document Found(2)")
                                                    End If
                                                Else
                                                    mdp_log(product_id + ", Process Documents", "Document Found(1)")
                                                End If
                                            End If
                                        Next
                                    Next
                                Else
                                    mdp_log(product_id + ", Process Documents", "Skipping Sync")
                                End If
                                '==================================================================================
                                '==================END SYNC FOLDER DELETE (DELETE ON SERVER BOX IF DELETED OFF SERVER)DOCUMENT APPROVED====================
                                '==================================================================================
                            Else
                                mdp_log(product_id + ", Process Documents", "Skipping this site id.")
                            End If
                        Next
                    Catch ex1 As Exception
                        ' Logs the full exception. Processing then continues with the next file in
                        ' the profile folder and the next profile folder.
                        mdp_log(product_id + ", Process Documents", "ERROR:" + ex1.ToString)
                    End Try
                End If

            Next
        Next

        ' Messages appear only when the program was started without arguments. A newly added
        ' category takes precedence: the pending-review message shows only when no category was
        ' added and some scanned grid row had column 3 checked.
        If Command() = "" Then
            If category_is_new = -1 Then
                mdp_log(product_id + ", Process Documents", "New category added and pending review.")
                MsgBox("A new document category has been added and has a PENDING REVIEW status." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "Documents in categories that are 'PENDING REVIEW' will not be processed until the pending option is unchecked on the 'Setup' tab.", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, "New Category Is Pending Review")
            Else
                If category_in_setup = -1 Then
                    mdp_log(product_id + ", Process Documents", "One or more documents needs to be approved.")
                    MsgBox("One or more document categories are in 'PENDING REVIEW' state and need to be approved." + Chr(13) + Chr(10) + Chr(13) + Chr(10) + "Documents in categories that are PENDING REVIEW will not be processed until the pending option is unchecked on the 'Setup' tab.", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, "Category Pending Review")
                End If
            End If
        End If

        ' Setup is saved only when o_setup_has_changed is checked at this point.
        If o_setup_has_changed.Checked = True Then
            save_setup()
        End If

        ' Turns the monitor back on only if it was running when the method began.
        If folder_monitor_timer_off = -1 Then
            t_folder_monitor.Enabled = True
        End If

        o_status.Items.Clear()

        ' Re-enables the buttons disabled at the start. i_queue is then refreshed from count_files
        ' once everything has been staged.
        b_process_manual.Enabled = True
        b_folder_monitor_on_2.Enabled = True
        b_folder_monitor_off_2.Enabled = True

        i_queue.Text = count_files()
        mdp_log(product_id + ", Process Documents", "Routine End.")
    End Sub
End Class
