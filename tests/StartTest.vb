''' <summary>
''' Tests of what the program's start shows and does, of the Help menu, of trimming the log and of
''' writeXMLValue. The base constructor has already shown the form once. Restart clears the default
''' instance and shows a new one, so Load runs again after a test has seeded files.
''' </summary>
Public Class StartTest
    Inherits ProgramTest

    <Fact>
    Public Sub J1_start_opens_the_login_tab_with_the_saved_sites()
        ' The constructor deleted the program files, so the start it ran must have written this
        ' config itself.
        Assert.True(File.Exists(Path.Combine(program_folder, "MDPFSCconfig.xml")))
        SaveAccount()
        ' Load runs again on the seeded account, so i_site_id lists SITE.
        Restart()
        Desktop.Run(Sub()
                        Assert.Equal("FSCollector", form.Text)
                        Assert.Equal({"Login"}, form.o_tabs.TabPages.Cast(Of TabPage).Select(Function(page) page.Text))
                        Assert.Equal({"&File", "&Help"}, form.Menu.MenuItems.Cast(Of MenuItem).Select(Function(item) item.Text))
                        Assert.Equal({SITE}, form.i_site_id.Items.Cast(Of String))
                    End Sub)
    End Sub

    <Fact>
    Public Sub J14_help_shows_the_about_box_and_ships_the_help_file()
        ' Help is menu 1, and item 1 under it is About; each entry in Boxes ends with the answer
        ' given, here OK.
        Desktop.Run(Sub() form.Menu.MenuItems(1).MenuItems(1).PerformClick())
        Assert.Equal({"About FSCollector: FSCollector" & vbCrLf & "Version 1.0.0.0" & vbCrLf & "Copyright © FSCollector developers" & vbCrLf & vbCrLf &
                      "Collects documents from upload folders into a watch folder with XML metadata for the web portal. OK"}, Desktop.Boxes)
        ' Help Contents hands FSCHelp.pdf to the desktop, which Mono here can't do; its failure is caught.
        Desktop.Run(Sub() form.Menu.MenuItems(1).MenuItems(0).PerformClick())
        ' The help file is shipped beside the test assembly, and a PDF starts with "%PDF".
        Assert.StartsWith("%PDF", File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FSCHelp.pdf")))
    End Sub

    <Fact>
    Public Sub J15_the_log_gets_a_line_per_routine_and_is_trimmed_at_start()
        Dim log_file As String = Path.Combine(program_folder, "MDPFSClog.txt")
        ' 12000 lines of 100 bytes each (98 x's plus CRLF) make 1,200,000 bytes. The start must
        ' trim this below 1,000,000 and still write its APPLICATION BEGIN line.
        File.WriteAllText(log_file, String.Concat(Enumerable.Repeat(New String("x"c, 98) & vbCrLf, 12000)))
        Restart()
        Assert.InRange(New FileInfo(log_file).Length, 1, 1000000)
        Assert.Matches("\d, FSC, APPLICATION BEGIN, =+\r\n", Log())
    End Sub

    <Fact>
    Public Sub J16_writeXMLValue_sets_a_setting_of_the_given_file()
        ' The history file also holds Theme, so the check on settings shows the write lands in the
        ' file that was passed.
        File.WriteAllText(Path.Combine(program_folder, "MDPFShistory.xml"), "<Details><mySettings><Theme value=""blue"" /></mySettings></Details>")
        Dim settings As String = Path.Combine(work_folder, "settings.xml")
        File.WriteAllText(settings, "<Details><mySettings><Theme value=""blue"" /><Size value=""10"" /></mySettings></Details>")
        Desktop.Run(Sub()
                        ' True only when the element exists; a missing element or a missing file
                        ' gives False.
                        Assert.True(form.writeXMLValue(settings, "Theme", "red"))
                        Assert.False(form.writeXMLValue(settings, "Missing", "red"))
                        Assert.False(form.writeXMLValue(Path.Combine(work_folder, "none.xml"), "Theme", "red"))
                    End Sub)
        Assert.Contains("<Theme value=""red"" />", File.ReadAllText(settings))
        ' The other settings in the file are kept.
        Assert.Contains("<Size value=""10"" />", File.ReadAllText(settings))
    End Sub

End Class
