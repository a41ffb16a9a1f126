''' <summary>
''' Tests of saving the setup tab and of read_configuration, each against the test's own portal.
''' Most start from SignIn, which saves the account, adds the DOCUMENT row and runs
''' read_configuration. They then edit the approval grid or the folder boxes on the program's thread
''' and click b_setup_update_changed. Results are checked in MDPFSCconfig.xml, the log,
''' Desktop.Boxes and the portal tables. Every Sql result has column names in row 0, so the first
''' value is always read at row 1.
''' </summary>
Public Class SetupTest
    Inherits ProgramTest

    ''' <summary>
    ''' Counts the unprocessed messages whose content mentions the category, read from cell (1, 0)
    ''' because row 0 is the header; the count comes back as text, such as "1".
    ''' </summary>
    Private Function EmailsFor(ByVal category As String) As String
        Return Sql("select count(*) from epe_email_messages where content like @p0 and processed = 'N'", "%" & category & "%")(1, 0)
    End Function

    <Fact>
    Public Sub J8_save_setup_rewrites_the_config_keeps_one_row_each_and_restamps_waiting_files()
        ' Two categories for this site, both Required="No", so only Reports changes during the
        ' save.
        Dim old_watch_folder As String = SignIn(READY_CATEGORY & "<Approval Category=""Contracts"" Required=""No"" Email_Address="""" Pending_Review=""No"" />")
        ' Another site's account, saved after this one, with fewer categories.
        Dim config_file As String = Path.Combine(program_folder, "MDPFSCconfig.xml")
        File.WriteAllText(config_file, File.ReadAllText(config_file).Replace("</Configuration>", "<Account><Site_ID>555</Site_ID>" & READY_CATEGORY & "</Account></Configuration>"))
        ' A Sync "Y" profile with one file, so process_documents leaves a document in the old
        ' watch folder. Sorted, its name comes before its own name & ".xml", so element 0 is the
        ' document.
        File.WriteAllText(Path.Combine(AddProfile("Reports", "Y"), "Plan.txt"), "plan")
        CallForm("process_documents")
        Dim waiting As String = WatchFolderFiles(old_watch_folder)(0)
        AddClientFolder(old_watch_folder, "FSC", "DOCUMENT")
        Dim new_watch_folder As String = Directory.CreateDirectory(Path.Combine(work_folder, "new-watch")).FullName

        ' Grid cells as these tests use them: 0 is Required, 1 is the category, 2 is the email, 3
        ' is Pending_Review. The old and new folder boxes make the save move the waiting files.
        Desktop.Run(Sub()
                        Assert.Equal("Reports", form.i_category_approval_list.Rows(0).Cells(1).Value)
                        form.o_previous_watch_folder.Text = old_watch_folder
                        form.i_watch_folder.Text = new_watch_folder
                        form.i_category_approval_list.Rows(0).Cells(0).Value = True
                        form.i_category_approval_list.Rows(0).Cells(2).Value = "approver@sample-site.example"
                    End Sub)
        Raise(Function(f) f.b_setup_update_changed, "OnClick")

        Dim config As New Xml.XmlDocument()
        config.Load(config_file)
        Assert.Equal(1, config.SelectNodes("/Configuration/Account[Site_ID='555']/Approval").Count)
        Dim approval As Xml.XmlNode = config.SelectSingleNode("/Configuration/Account[Site_ID='" & SITE & "']/Approval[@Category='Reports']")
        Assert.Equal("Yes", approval.Attributes("Required").Value)
        Assert.Equal("approver@sample-site.example", approval.Attributes("Email_Address").Value)
        ' Once Reports is required, the waiting file moves to the new folder, is restamped PENDING
        ' APPROVAL and gets an mdp_approval row.
        Assert.Empty(Directory.GetFiles(old_watch_folder))
        Assert.Equal("PENDING APPROVAL", Metadata(Path.Combine(new_watch_folder, waiting & ".xml"), "Status"))
        Assert.Equal(waiting, Sql("select file_name from mdp_approval where category_name = 'Reports'")(1, 0))
        Dim rows As String(,) = Sql("select folder_type, folder from mdp_client_folder where client_application = 'FSC' and computer_id = @p0 order by folder_type", Environment.MachineName)
        ' The rows are ordered by folder_type, so row 1 is DOCUMENT and row 2 is the FSC PROFILE
        ' row naming the program folder.
        Assert.Equal(3, rows.GetLength(0))
        Assert.Equal({"DOCUMENT", new_watch_folder}, {rows(1, 0), rows(1, 1)})
        Assert.Equal({"PROFILE", program_folder}, {rows(2, 0), rows(2, 1)})
    End Sub

    <Fact>
    Public Sub Save_setup_refuses_an_unchanged_setup_and_a_required_category_without_email()
        SignIn(READY_CATEGORY)
        ' Called directly, with nothing edited, it only logs; it shows no box.
        CallForm("save_setup")
        Assert.Contains("No change in setup information.", Log())

        Desktop.Run(Sub() form.i_category_approval_list.Rows(0).Cells(0).Value = True)
        Raise(Function(f) f.b_setup_update_changed, "OnClick")
        Assert.Contains(Desktop.Boxes, Function(box) box.StartsWith("Missing Approval Email Address"))
        ' The refused save leaves the config file as it was.
        Assert.Contains("Required=""No""", File.ReadAllText(Path.Combine(program_folder, "MDPFSCconfig.xml")))
    End Sub

    <Fact>
    Public Sub Saving_a_category_no_longer_pending_review_removes_its_unsent_email()
        ' With Pending_Review="Yes", sign-in leaves one unsent message, which is checked before
        ' the save.
        SignIn("<Approval Category=""Reports"" Required=""No"" Email_Address="""" Pending_Review=""Yes"" />")
        Assert.Equal("1", EmailsFor("Reports"))
        Desktop.Run(Sub() form.i_category_approval_list.Rows(0).Cells(3).Value = False)
        Raise(Function(f) f.b_setup_update_changed, "OnClick")
        Assert.Equal("0", EmailsFor("Reports"))
    End Sub

    <Fact>
    Public Sub J9_read_configuration_makes_and_saves_an_upload_folder_when_the_portal_has_none()
        ' No DOCUMENT row is seeded, so read_configuration falls back to the program folder's
        ' upload folder. The text is compared with a "\" join, while the folder's existence is
        ' checked with Path.Combine.
        SaveAccount()
        EnterAccount()
        CallForm("read_configuration")
        Dim upload_folder As String = program_folder & "\upload"
        Desktop.Run(Sub() Assert.Equal(upload_folder, form.i_watch_folder.Text))
        Assert.True(Directory.Exists(Path.Combine(program_folder, "upload")))
        Assert.Equal(upload_folder, Sql("select folder from mdp_client_folder where folder_type = 'DOCUMENT'")(1, 0))
    End Sub

End Class
