''' <summary>
''' Tests the process_documents routine, run through CallForm, on files put in a profile's upload or
''' delete folder. The routine stages each file into the watch folder as a copy named
''' name@site-number plus a metadata file of the same name with ".xml" added, and keeps a history
''' file of the sources it has staged. The tests play the portal's part by deleting staged files
''' from the watch folder and inserting the rows the portal would hold, then run the routine again
''' and check what it stages, the metadata's Process and Status, the history entries and the
''' portal's tables. The last two tests drive the folder monitor and the queue count through the
''' form's buttons.
''' </summary>
Public Class ProcessTest
    Inherits ProgramTest

    ''' <summary>
    ''' One File node per history entry; its Original_Name attribute holds the source file's name.
    ''' </summary>
    Private Function History() As Xml.XmlNodeList
        Dim doc As New Xml.XmlDocument()
        doc.Load(HistoryFile())
        Return doc.SelectNodes("/History/File")
    End Function

    ''' <summary>Stages a new file of the upload folder, then the portal takes it from the watch folder; returns its staged name.</summary>
    Private Function StageAndTake(ByVal watch_folder As String, ByVal upload_folder As String, ByVal name As String) As String
        File.WriteAllText(Path.Combine(upload_folder, name), name)
        CallForm("process_documents")
        Dim staged As String = WatchFolderFiles(watch_folder)(0)
        Array.ForEach(Directory.GetFiles(watch_folder), AddressOf File.Delete)
        Return staged
    End Function

    <Fact>
    Public Sub J5_process_stages_a_new_file_once_and_a_changed_one_again_under_its_first_name()
        Dim watch_folder As String = SignIn(READY_CATEGORY)
        Dim upload_folder As String = AddProfile("Reports", "Y")
        File.WriteAllText(Path.Combine(upload_folder, "Plan.txt"), "first")

        CallForm("process_documents")
        ' Single fails on zero or several matches, so this proves the file was staged once; the
        ' "*" matches the number after the site id.
        Dim staged As String = Path.GetFileName(Directory.GetFiles(watch_folder, "Plan@" & SITE & "-*.txt").Single())
        Assert.Equal("ADD", Metadata(Path.Combine(watch_folder, staged & ".xml"), "Process"))
        Assert.Equal("READY", Metadata(Path.Combine(watch_folder, staged & ".xml"), "Status"))

        ' The portal takes the staged file and holds it active: an unchanged source is left alone.
        File.Delete(Path.Combine(watch_folder, staged))
        File.Delete(Path.Combine(watch_folder, staged & ".xml"))
        ' The portal's record of the staged file, active and displayed, which is what the routine
        ' compares the source against.
        Sql("insert into mdp_document (site_id, file_name, display, active) values (@p0, @p1, 'Y', 'Y')", SITE, staged)
        CallForm("process_documents")
        ' With the source unchanged nothing is staged again and the history still holds its one
        ' entry.
        Assert.Empty(Directory.GetFiles(watch_folder))
        Assert.Equal(1, History().Count)

        ' New content makes the routine stage it again under the first staged name rather than a
        ' new number, with Process UPDATE and the new text.
        File.WriteAllText(Path.Combine(upload_folder, "Plan.txt"), "second version")
        CallForm("process_documents")
        Assert.Equal({staged, staged & ".xml"}, WatchFolderFiles(watch_folder))
        Assert.Equal("UPDATE", Metadata(Path.Combine(watch_folder, staged & ".xml"), "Process"))
        Assert.Equal("second version", File.ReadAllText(Path.Combine(watch_folder, staged)))
    End Sub

    <Fact>
    Public Sub Process_leaves_excluded_names_renames_ampersands_and_filters_types_in_sync_mode()
        Dim watch_folder As String = SignIn(READY_CATEGORY)
        Dim upload_folder As String = AddProfile("Reports", "Y", "txt")
        ' Of the five files only R&D.txt is staged: Skip.txt by this exclude list, Photo.jpg by
        ' the txt type filter, and neither the "~$" name nor the config name is staged.
        File.WriteAllText(Path.Combine(program_folder, "file_excludes.xml"), "<Documents><File>Skip.txt</File></Documents>")
        For Each name In {"Skip.txt", "~$Draft.txt", "MDPFSCconfig.xml", "Photo.jpg", "R&D.txt"}
            File.WriteAllText(Path.Combine(upload_folder, name), name)
        Next

        CallForm("process_documents")
        Dim staged_names() As String = WatchFolderFiles(watch_folder)
        Assert.Equal(2, staged_names.Length)
        ' The ampersand becomes "and" both in the staged name and in the source, which is renamed
        ' in place to RandD.txt.
        Assert.Matches("^RandD@" & SITE & "-\d+\.txt$", staged_names(0))
        Assert.Equal(staged_names(0) & ".xml", staged_names(1))
        Assert.True(File.Exists(Path.Combine(upload_folder, "RandD.txt")))
    End Sub

    <Fact>
    Public Sub Process_turns_a_file_in_the_delete_folder_into_a_delete_request_unless_the_portal_has_no_record_of_it()
        Dim watch_folder As String = SignIn(READY_CATEGORY)
        Dim delete_folder As String = Directory.CreateDirectory(Path.Combine(work_folder, "delete")).FullName
        Dim upload_folder As String = AddProfile("Reports", "N", "", delete_folder)
        Dim staged As String = StageAndTake(watch_folder, upload_folder, "Old.txt")
        ' Only Old's staged name gets a portal meta row, owned by the current user; Unknown's
        ' staged name has no record.
        Sql("insert into mdp_document_meta (site_id, file_name, column_name, value) values (@p0, @p1, 'Owner', @p2)", SITE, staged, Environment.UserName)
        StageAndTake(watch_folder, upload_folder, "Unknown.txt")

        File.WriteAllText(Path.Combine(delete_folder, "Old.txt"), "delete")
        File.WriteAllText(Path.Combine(delete_folder, "Unknown.txt"), "delete")
        File.WriteAllText(Path.Combine(upload_folder, "New.txt"), "new")
        CallForm("process_documents")
        Dim new_staged As String = WatchFolderFiles(watch_folder)(0)
        ' Old in the delete folder becomes a DELETE request staged under its first staged name,
        ' while Unknown, with no record, is not staged; the history keeps New and Unknown but no
        ' longer Old.
        Assert.Equal({new_staged, new_staged & ".xml", staged, staged & ".xml"}, WatchFolderFiles(watch_folder))
        Assert.Equal("ADD", Metadata(Path.Combine(watch_folder, new_staged & ".xml"), "Process"))
        Assert.Equal("DELETE", Metadata(Path.Combine(watch_folder, staged & ".xml"), "Process"))
        Assert.Equal({"New.txt", "Unknown.txt"}, History().Cast(Of Xml.XmlNode).Select(Function(entry) entry.Attributes("Original_Name").Value).OrderBy(Function(name) name))
    End Sub

    <Fact>
    Public Sub Process_leaves_the_history_file_of_a_profile_whose_folder_is_its_upload_folder()
        Dim watch_folder As String = SignIn(READY_CATEGORY)
        Dim upload_folder As String = AddProfile("Reports", "Y")
        Dim profile_file As String = HistoryFile().Replace("_history.xml", ".xml")
        ' The profile file sits beside the history file, named by dropping "_history"; pointing
        ' its upload folder at that folder puts the history file inside the folder being
        ' processed.
        File.WriteAllText(profile_file, File.ReadAllText(profile_file).Replace(upload_folder, Path.GetDirectoryName(profile_file)))
        CallForm("process_documents")
        ' The first run writes the history file, so only the second run could pick it up.
        CallForm("process_documents")
        Assert.DoesNotContain(WatchFolderFiles(watch_folder), Function(name) name.Contains("_history"))
    End Sub

    <Fact>
    Public Sub Sync_inactivates_the_document_of_a_source_gone_from_the_upload_folder()
        Dim watch_folder As String = SignIn(READY_CATEGORY)
        Dim upload_folder As String = AddProfile("Reports", "Y")
        Dim staged As String = StageAndTake(watch_folder, upload_folder, "Gone.txt")
        ' Marks the staged file active on the portal; once its source is deleted the routine must
        ' set active to N and drop its history entry, leaving none.
        Sql("insert into mdp_document (site_id, file_name, display, active) values (@p0, @p1, 'Y', 'Y')", SITE, staged)

        File.Delete(Path.Combine(upload_folder, "Gone.txt"))
        CallForm("process_documents")
        Assert.Equal("N", Sql("select active from mdp_document where file_name = @p0", staged)(1, 0))
        Assert.Equal(0, History().Count)
    End Sub

    <Fact>
    Public Sub Process_records_pending_approvals_and_new_categories_on_the_portal()
        ' Contracts requires approval, so the lease is staged as PENDING APPROVAL and a portal
        ' approval row records its staged name and the approver's address.
        Dim watch_folder As String = SignIn("<Approval Category=""Contracts"" Required=""Yes"" Email_Address=""approver@sample-site.example"" Pending_Review=""No"" />")
        File.WriteAllText(Path.Combine(AddProfile("Contracts", "Y"), "Lease.txt"), "lease")
        CallForm("process_documents")
        Dim lease As String = WatchFolderFiles(watch_folder).Single(Function(name) name.StartsWith("Lease") And name.EndsWith(".txt"))
        Assert.Equal("PENDING APPROVAL", Metadata(Path.Combine(watch_folder, lease & ".xml"), "Status"))
        Dim approval As String(,) = Sql("select file_name, approval_email_address from mdp_approval where category_name = 'Contracts'")
        Assert.Equal(lease, approval(1, 0))
        Assert.Equal("approver@sample-site.example", approval(1, 1))

        ' Invoices is not among the signed-in site's categories, so the bill is staged as PENDING
        ' CATEGORY REVIEW and exactly one review mail naming Invoices is stored.
        File.WriteAllText(Path.Combine(AddProfile("Invoices", "Y"), "Bill.txt"), "bill")
        CallForm("process_documents")
        Dim bill As String = WatchFolderFiles(watch_folder).Single(Function(name) name.StartsWith("Bill") And name.EndsWith(".txt"))
        Assert.Equal("PENDING CATEGORY REVIEW", Metadata(Path.Combine(watch_folder, bill & ".xml"), "Status"))
        Assert.Equal("1", Sql("select count(*) from epe_email_messages where content like '%Invoices%' and subject like '%A New Category Pending Review/Approval'")(1, 0))
    End Sub

    <Fact>
    Public Sub J6_folder_monitoring_processes_on_each_tick_until_turned_off()
        SignIn(READY_CATEGORY)
        ' A profile folder that is gone is passed over.
        AddClientFolder(Path.Combine(work_folder, "gone"), "FSCA", "PROFILE")
        File.WriteAllText(Path.Combine(AddProfile("Reports", "Y"), "Plan.txt"), "plan")
        ' Turning monitoring on processes at once; the loop below pumps messages on the STA thread
        ' for up to 5 seconds until the queue count shows 1.
        Raise(Function(f) f.b_folder_monitor_on_2, "OnClick")
        Desktop.Run(Sub()
                        Dim until As Date = Now.AddSeconds(5)
                        Do While Now < until And Not form.i_queue.Text = "1"
                            Application.DoEvents()
                            Thread.Sleep(50)
                        Loop
                        Assert.True(form.t_folder_monitor.Enabled)
                        ' The timer then repeats every 15 × 60000 = 900000 ms, fifteen minutes.
                        Assert.Equal(15 * 60000, form.t_folder_monitor.Interval)
                    End Sub)
        Assert.Contains("Process Documents, Routine End.", Log())
        Raise(Function(f) f.b_folder_monitor_off_2, "OnClick")
        Desktop.Run(Sub() Assert.False(form.t_folder_monitor.Enabled))
    End Sub

    <Fact>
    Public Sub J7_refresh_counts_the_files_waiting_in_the_upload_folders()
        SignIn(READY_CATEGORY)
        Dim upload_folder As String = AddProfile("Reports", "Y")
        File.WriteAllText(Path.Combine(upload_folder, "One.txt"), "1")
        File.WriteAllText(Path.Combine(upload_folder, "Two.txt"), "2")
        ' Refresh counts the two files waiting in the upload folder without staging them, so the
        ' queue shows 2.
        Raise(Function(f) f.b_refresh_count, "OnClick")
        Desktop.Run(Sub() Assert.Equal("2", form.i_queue.Text))
    End Sub

End Class
