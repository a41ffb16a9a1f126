''' <summary>
''' Tests of the web buttons, deactivation, the send-password check and the webdata form's result
''' shape. Raise calls the handlers through reflection, so an exception thrown by a handler arrives
''' wrapped in TargetInvocationException. The tests read its InnerException.
''' </summary>
Public Class WebTest
    Inherits ProgramTest

    <Fact>
    Public Sub J10_web_site_buttons_hand_the_autologin_page_to_the_browser()
        SignIn()
        ' Mono here can't hand a URL to the desktop: the click ends in Process.Start's failure.
        Dim failure As Exception = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() Raise(Function(f) f.b_web_site_my_account, "OnClick")).InnerException
        Assert.IsType(Of ComponentModel.Win32Exception)(failure)
        Assert.Contains("launch_web_page", failure.StackTrace)

        Using client As New Net.WebClient()
            ' The autologin query is the encrypted "site|user|password|page". The portal shows the
            ' user and the page; a wrong password gives "Invalid login".
            Dim page As String = client.DownloadString(portal_url & "admin/autologin.aspx?" & Encrypt(SITE & "|" & USER & "|" & PASSWORD & "|/myaccount.aspx"))
            Assert.Contains("Pat Sample (" & USER & ") of Sample Site", page)
            Assert.Contains("Page: /myaccount.aspx", page)
            Assert.Contains("Invalid login", client.DownloadString(portal_url & "admin/autologin.aspx?" & Encrypt(SITE & "|" & USER & "|wrong|/myaccount.aspx")))
        End Using
    End Sub

    <Fact>
    Public Sub J11_deactivate_removes_this_computers_rows_and_hides_the_work_tabs()
        SignIn()
        ' Yes answers the deactivate confirmation box.
        Desktop.Answer = DialogResult.Yes
        ' Adding setup_tab gives deactivation a work tab to hide, which leaves only 1 tab.
        Desktop.Run(Sub() form.o_tabs.TabPages.Add(form.setup_tab))
        Raise(Function(f) f.b_deactivate_2, "OnClick")

        Assert.Contains(Desktop.Boxes, Function(box) box.StartsWith("Deactivate License"))
        Assert.Equal("0", Sql("select count(*) from mdp_client_folder where computer_id = @p0", Environment.MachineName)(1, 0))
        ' This computer's folder rows are gone, and the license row reads OTHER-COMPUTER.
        Assert.Equal("OTHER-COMPUTER", Sql("select computer_id from mdp_license")(1, 0))
        Desktop.Run(Sub() Assert.Equal(1, form.o_tabs.TabPages.Count))
    End Sub

    <Fact>
    Public Sub J12_send_password_opens_the_password_page_only_on_the_production_portal()
        ' Against the test portal's URL the click only shows a box; against the www host below, it
        ' tries to open a page and fails as in J10.
        Desktop.Run(Sub() form.i_account_id.Text = USER)
        Raise(Function(f) f.b_send_password_2, "OnClick")
        Assert.Equal({"FSCollector: OK"}, Desktop.Boxes)

        FSCollector.webdata_functions.webdata_url = "http://www.vendor-portal.example/dbquery/dbquery_mdp.aspx"
        Dim failure As Exception = Assert.Throws(Of Reflection.TargetInvocationException)(Sub() Raise(Function(f) f.b_send_password_2, "OnClick")).InnerException
        Assert.IsType(Of ComponentModel.Win32Exception)(failure)
        ' An empty account id is refused with a box before any page is opened.
        Desktop.Run(Sub() form.i_account_id.Text = "")
        Raise(Function(f) f.b_send_password_2, "OnClick")
        Assert.StartsWith("Email Address Required", Desktop.Boxes.Last())
    End Sub

    <Fact>
    Public Sub Webdata_answers_the_column_names_in_row_0_and_counts_data_rows_plus_one()
        ' With no matching row, webdata_rowcnt is 0, but the header row still gives SITE_NAME as
        ' column 1.
        Dim fields As String(,) = Sql("select site_id, site_name from mdp_site where site_id = @p0", "none")
        Assert.Equal(0, FSCollector.webdata_functions.webdata_rowcnt)
        Assert.Equal(1, FSCollector.webdata_functions.get_column_id("SITE_NAME"))

        ' Two data rows give a webdata_rowcnt of 3; the tab and the line break inside a value
        ' survive, as does the empty string.
        fields = Sql("select @p0 as v union all select ''", "a" & vbTab & "b" & vbLf & "c")
        Assert.Equal(3, FSCollector.webdata_functions.webdata_rowcnt)
        Assert.Equal({"v", "a" & vbTab & "b" & vbLf & "c", ""}, {fields(0, 0), fields(1, 0), fields(2, 0)})

        ' Failing SQL gives a count of 0 and an empty array, and it writes a webdata ERROR line to
        ' the log.
        fields = Sql("select nothing from nowhere")
        Assert.Equal(0, FSCollector.webdata_functions.webdata_rowcnt)
        Assert.Equal(0, fields.Length)
        Assert.Contains("webdata, ERROR", Log())
    End Sub

End Class
