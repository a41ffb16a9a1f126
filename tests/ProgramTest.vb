''' <summary>
''' Each test gets a portal stand-in of its own (a free port, a new database made from portal.sql)
''' that webdata_url points at, a program folder without the program's files, and a new main form:
''' the default instance the program's start creates, shown so that its Load runs.
''' </summary>
Public MustInherit Class ProgramTest
    Implements IDisposable

    Protected Const SITE As String = "123456789"
    Protected Const USER As String = "admin@sample-site.example"
    Protected Const PASSWORD As String = "Collect1"
    Protected Const READY_CATEGORY As String = "<Approval Category=""Reports"" Required=""No"" Email_Address="""" Pending_Review=""No"" />"

    Protected ReadOnly work_folder As String = Path.Combine(Path.GetTempPath(), "fsc-test-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly program_folder As String = Application.StartupPath
    Protected ReadOnly portal_url As String
    Private Shared ReadOnly program_files() As String = {"MDPFSCconfig.xml", "MDPFSClog.txt", "MDPFShistory.xml", "file_excludes.xml", "upload"}

    Protected Sub New()
        Directory.CreateDirectory(work_folder)
        remove_program_files()
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        portal_url = "http://localhost:" & CType(probe.LocalEndpoint, Net.IPEndPoint).Port & "/"
        probe.Stop()
        Dim portal As New Thread(Sub() Global.Portal.Portal.Main({portal_url, Path.Combine(work_folder, "portal.db")})) With {.IsBackground = True}
        portal.Start()
        FSCollector.webdata_functions.webdata_url = portal_url & "dbquery/dbquery_mdp.aspx"
        Desktop.Boxes.Clear()
        Desktop.Answer = DialogResult.OK
        For attempt As Integer = 1 To 100
            Try
                Using client As New Net.WebClient()
                    client.DownloadString(portal_url)
                End Using
            Catch ex As Net.WebException When ex.Response IsNot Nothing
                Exit For
            Catch ex As Net.WebException
                Thread.Sleep(100)
            End Try
        Next
        Desktop.Run(Sub() form.Show())
    End Sub

    ''' <summary>The main form: the default instance, as My.Application's start makes it.</summary>
    Protected ReadOnly Property form As FSCollector.frmMainPage
        Get
            Return FSCollector.My.MyProject.Forms.frmMainPage
        End Get
    End Property

    ''' <summary>Closes the main form and starts a new one, as a new start of the program.</summary>
    Protected Sub Restart()
        Desktop.Run(Sub()
                        FSCollector.My.MyProject.Forms.frmMainPage = Nothing
                        form.Show()
                    End Sub)
    End Sub

    ''' <summary>Calls one of the main form's routines by name, on the program's thread.</summary>
    Protected Function CallForm(ByVal routine As String, ParamArray args() As Object) As Object
        Dim result As Object = Nothing
        Desktop.Run(Sub() result = GetType(FSCollector.frmMainPage).GetMethod(routine, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic).Invoke(form, args))
        Return result
    End Function

    ''' <summary>Raises a control's event as the user does (OnClick, OnLostFocus), on the program's thread.</summary>
    Protected Sub Raise(ByVal control As Func(Of FSCollector.frmMainPage, Control), ByVal on_event As String)
        Desktop.Run(Sub() GetType(Control).GetMethod(on_event, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(control(form), {EventArgs.Empty}))
    End Sub

    ''' <summary>
    ''' Runs SQL on the portal through the webdata form, values bound as @p0, @p1...; returns the
    ''' fields, row 0 the column names.
    ''' </summary>
    Protected Function Sql(ByVal statement As String, ParamArray values() As String) As String(,)
        Dim fields As String(,) = Nothing
        Desktop.Run(Sub()
                        FSCollector.webdata_functions.webdata_sql = statement
                        For index As Integer = 0 To values.Length - 1
                            FSCollector.webdata_functions.webdata_parameters("p" & index) = values(index)
                        Next
                        FSCollector.My.MyProject.Forms.webdata.ShowDialog()
                        fields = FSCollector.webdata_functions.webdata_fields
                    End Sub)
        Return fields
    End Function

    Protected Function Log() As String
        Dim log_file As String = Path.Combine(program_folder, "MDPFSClog.txt")
        Return If(File.Exists(log_file), File.ReadAllText(log_file), "")
    End Function

    Protected Shared Function Encrypt(ByVal text As String) As String
        Return FSCollector.RijndaelSimple.Encrypt(text, FSCollector.RijndaelSimple.passPhrase, FSCollector.RijndaelSimple.saltValue, FSCollector.RijndaelSimple.hashAlgorithm,
                                                  FSCollector.RijndaelSimple.passwordIterations, FSCollector.RijndaelSimple.initVector, FSCollector.RijndaelSimple.keySize)
    End Function

    ''' <summary>MDPFSCconfig.xml holding the seeded account of SITE as login saves it, with approvals.</summary>
    Protected Sub SaveAccount(Optional ByVal approvals As String = "")
        File.WriteAllText(Path.Combine(program_folder, "MDPFSCconfig.xml"),
                          "<Configuration><Account><Site_ID>" & SITE & "</Site_ID><Site_Name>Sample Site</Site_Name>" &
                          "<User_ID>" & Encrypt(USER) & "</User_ID><User_Password>" & Encrypt(PASSWORD) & "</User_Password>" &
                          "<Upload_Folder></Upload_Folder>" & approvals & "</Account></Configuration>")
    End Sub

    ''' <summary>
    ''' The form as login leaves it after the licence check answered "OK": the credentials in place
    ''' and read_configuration run, the portal's DOCUMENT row naming the watch folder it returns.
    ''' </summary>
    Protected Function SignIn(Optional ByVal approvals As String = "") As String
        Dim watch_folder As String = Directory.CreateDirectory(Path.Combine(work_folder, "watch")).FullName
        SaveAccount(approvals)
        AddClientFolder(watch_folder, "FSC", "DOCUMENT")
        EnterAccount()
        CallForm("read_configuration")
        Return watch_folder
    End Function

    ' A portal mdp_client_folder row of SITE for this computer and user.
    Protected Sub AddClientFolder(ByVal folder As String, ByVal client_application As String, ByVal folder_type As String)
        Sql("insert into mdp_client_folder (site_id, computer_id, security_id, folder, client_application, folder_type) values (@p0, @p1, @p2, @p3, @p4, @p5)",
            SITE, Environment.MachineName, Environment.UserName, folder, client_application, folder_type)
    End Sub

    Protected Sub EnterAccount()
        Desktop.Run(Sub()
                        form.i_site_id.Text = SITE
                        form.i_account_id.Text = USER
                        form.i_account_password.Text = PASSWORD
                        form.l_site_name.Text = "Sample Site"
                    End Sub)
    End Sub

    ''' <summary>
    ''' An FSCA profile of this computer for a category: the portal's PROFILE row and a Profile in
    ''' mdpfsca_SITE_USER.xml in the folder it names. Returns the profile's upload folder.
    ''' </summary>
    Protected Function AddProfile(ByVal category As String, ByVal sync As String, Optional ByVal file_type_filter As String = "", Optional ByVal delete_folder As String = "") As String
        Dim admin_folder As String = Directory.CreateDirectory(Path.Combine(work_folder, "admin")).FullName
        Dim upload_folder As String = Directory.CreateDirectory(Path.Combine(work_folder, "upload-" & category)).FullName
        Dim profile_file As String = Path.Combine(admin_folder, "mdpfsca_" & SITE & "_" & Environment.UserName & ".xml")
        Dim profiles As String = If(File.Exists(profile_file), File.ReadAllText(profile_file).Replace("</Profiles>", ""), "<Profiles>")
        File.WriteAllText(profile_file, profiles & "<Profile><Site_ID>" & SITE & "</Site_ID><Category>" & category & "</Category>" &
                          "<Upload_Folder>" & upload_folder & "</Upload_Folder><Sync_Folder>" & sync & "</Sync_Folder>" &
                          "<File_Type_Filter>" & file_type_filter & "</File_Type_Filter><Delete_Folder>" & delete_folder & "</Delete_Folder>" &
                          "<Security_ID>" & Environment.UserName & "</Security_ID></Profile></Profiles>")
        If profiles = "<Profiles>" Then
            AddClientFolder(admin_folder, "FSCA", "PROFILE")
        End If
        Return upload_folder
    End Function

    Protected Function Metadata(ByVal metadata_file As String, ByVal element As String) As String
        Dim doc As New Xml.XmlDocument()
        doc.Load(metadata_file)
        Return doc.SelectSingleNode("/Document/" & element).InnerText
    End Function

    Protected Function WatchFolderFiles(ByVal watch_folder As String) As String()
        Return Directory.GetFiles(watch_folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function

    Protected Function HistoryFile() As String
        Return Path.Combine(work_folder, "admin", "mdpfsca_" & SITE & "_" & Environment.UserName & "_history.xml")
    End Function

    Private Sub remove_program_files()
        For Each name In program_files
            Dim program_file As String = Path.Combine(program_folder, name)
            If File.Exists(program_file) Then File.Delete(program_file)
            If Directory.Exists(program_file) Then Directory.Delete(program_file, True)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Desktop.Run(Sub() FSCollector.My.MyProject.Forms.frmMainPage = Nothing)
        remove_program_files()
        Directory.Delete(work_folder, True)
    End Sub

End Class
