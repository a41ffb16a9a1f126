Public Class LoginTest
    Inherits ProgramTest

    Private Sub Login(ByVal site_id As String, ByVal user_id As String, ByVal user_password As String)
        Desktop.Run(Sub()
                        form.i_site_id.Text = site_id
                        form.i_account_id.Text = user_id
                        form.i_account_password.Text = user_password
                    End Sub)
        Raise(Function(f) f.b_login, "OnClick")
    End Sub

    Private Function Tabs() As String()
        Dim names() As String = Nothing
        ' names is written on the STA thread and read here only after Run has waited for that
        ' action to finish.
        Desktop.Run(Sub() names = form.o_tabs.TabPages.Cast(Of TabPage).Select(Function(page) page.Text).ToArray())
        Return names
    End Function

    <Fact>
    Public Sub J2_login_reads_the_messages_saves_the_account_and_is_refused_at_the_licence_count()
        ' One message for the site with no active value given; the login is expected to turn its
        ' active flag to N.
        Sql("insert into mdp_user_message (site_id, message) values (@p0, 'Maintenance tonight')", SITE)
        Login(SITE, USER, PASSWORD)

        ' Index (1, 0) reads the first column of the row after row 0 of the returned table.
        Assert.Equal("N", Sql("select active from mdp_user_message")(1, 0))
        Desktop.Run(Sub()
                        Assert.Equal("Sample, Pat", form.i_name.Text)
                        Assert.Equal("Sample Site", form.l_site_name.Text)
                        Assert.False(form.i_name.Visible)
                    End Sub)
        Dim config As New Xml.XmlDocument()
        config.Load(Path.Combine(program_folder, "MDPFSCconfig.xml"))
        ' The site id is saved as plain text, the user id and password as their Encrypt values, so
        ' the asserts compare with Encrypt of the same strings.
        Assert.Equal(SITE, config.SelectSingleNode("/Configuration/Account/Site_ID").InnerText)
        Assert.Equal(Encrypt(USER), config.SelectSingleNode("/Configuration/Account/User_ID").InnerText)
        Assert.Equal(Encrypt(PASSWORD), config.SelectSingleNode("/Configuration/Account/User_Password").InnerText)
        ' The sample account is at its licence limit, so the login logs the refusal and leaves
        ' only the Login tab.
        Assert.Contains("Maximum license count has been reached.", Log())
        Assert.Equal({"Login"}, Tabs())
    End Sub

    <Fact>
    Public Sub Login_refuses_a_wrong_password_and_does_nothing_with_an_empty_field()
        ' With an empty password nothing is checked, so no "Site ID =" line is logged.
        Login(SITE, USER, "")
        Assert.DoesNotContain("Site ID =", Log())

        Login(SITE, USER, "wrong")
        Assert.Contains("Invalid login.", Log())
        Desktop.Run(Sub() Assert.False(form.i_name.Visible))
        ' A refused login saves no Account element to the config.
        Assert.False(File.ReadAllText(Path.Combine(program_folder, "MDPFSCconfig.xml")).Contains("<Account>"))
    End Sub

    <Fact>
    Public Sub Licence_check_answers_not_licensed_for_an_account_without_licences()
        ' With no licences the check shows a box whose caption starts with "Not Licensed"; Desktop
        ' answers it and records its text.
        Sql("update mdp_account set license_count = 0")
        Login(SITE, USER, PASSWORD)
        Assert.Contains(Desktop.Boxes, Function(box) box.StartsWith("Not Licensed"))
        Assert.Equal({"Login"}, Tabs())
    End Sub

    <Fact>
    Public Sub J3_picking_a_saved_site_fills_the_account_from_the_config()
        SaveAccount()
        ' Adds a second Account holding only Site_ID 555 after the saved one, so after the restart
        ' the site list holds both ids in that order.
        File.WriteAllText(Path.Combine(program_folder, "MDPFSCconfig.xml"), File.ReadAllText(Path.Combine(program_folder, "MDPFSCconfig.xml")).Replace("</Configuration>", "<Account><Site_ID>555</Site_ID></Account></Configuration>"))
        Restart()
        Desktop.Run(Sub()
                        Assert.Equal({SITE, "555"}, form.i_site_id.Items.Cast(Of String))
                        form.i_site_id.SelectedIndex = 1
                        ' The 555 entry has no user id, so picking it empties the account field;
                        ' going back to index 0 fills user, password and site name again.
                        Assert.Equal("", form.i_account_id.Text)
                        form.i_site_id.SelectedIndex = 0
                        Assert.Equal(USER, form.i_account_id.Text)
                        Assert.Equal(PASSWORD, form.i_account_password.Text)
                        Assert.Equal("Sample Site", form.l_site_name.Text)
                    End Sub)
    End Sub

    <Fact>
    Public Sub J4_changing_the_credentials_hides_the_work_tabs()
        SignIn()
        Desktop.Run(Sub()
                        ' Shows the work tab and the name as a successful login would, so the test
                        ' can see them hidden again.
                        form.o_tabs.TabPages.Add(form.process_documents_tab)
                        form.i_name.Visible = True
                        form.i_account_password.Text = "changed"
                    End Sub)
        ' Losing focus on the password field, after its text changed, is what hides the work tabs
        ' and the name.
        Raise(Function(f) f.i_account_password, "OnLostFocus")
        Assert.Equal({"Login"}, Tabs())
        Desktop.Run(Sub() Assert.False(form.i_name.Visible))
    End Sub

    ''' <summary>
    ''' Runs the program as a batch, with no files of its own beside it yet and its config pointing
    ''' at this test's portal; returns its log.
    ''' </summary>
    Private Function Batch(ByVal security_code As String) As String
        Dim program As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FSCollector.exe")
        Dim batch_files() As String = {Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MDPFSClog.txt"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MDPFSCconfig.xml")}
        ' The log and config beside the program are deleted first so the run makes its own and the
        ' log read afterwards holds only this run, then deleted again after it.
        Array.ForEach(batch_files, AddressOf File.Delete)
        File.WriteAllText(program & ".config", "<configuration><appSettings><add key=""webdata_url"" value=""" & FSCollector.webdata_functions.webdata_url & """ /></appSettings></configuration>")
        ' All switches go as one quoted argument separated by commas; the run must end within 60
        ' seconds or the test fails.
        Using run As Process = Process.Start(New ProcessStartInfo("mono", """" & program & """ ""/SC=" & security_code & ",/S=" & SITE & ",/I=process,/SRC=fsca""") With {.UseShellExecute = False})
            Assert.True(run.WaitForExit(60000))
        End Using
        Dim batch_log As String = File.ReadAllText(batch_files(0))
        Array.ForEach(batch_files, AddressOf File.Delete)
        Return batch_log
    End Function

    <Fact>
    Public Sub J13_batch_run_logs_in_with_the_security_code_and_ends()
        ' The security code is the encrypted pair "user|password".
        Dim batch_log As String = Batch(Encrypt(USER & "|" & PASSWORD))
        Assert.Contains("Batch Userid = " & USER, batch_log)
        Assert.Contains("Maximum license count has been reached.", batch_log)
        Assert.Contains("APPLICATION END", batch_log)
    End Sub

    <Fact>
    Public Sub Batch_run_with_a_bad_security_code_logs_invalid_access()
        Dim batch_log As String = Batch(Encrypt(USER & "|wrong"))
        Assert.Contains("Invalid security access", batch_log)
        ' A bad code stops the run before the login step, so "Call Login." is never logged.
        Assert.DoesNotContain("Call Login.", batch_log)
    End Sub

End Class
