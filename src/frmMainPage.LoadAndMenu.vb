Partial Public Class frmMainPage
   Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' Startup handler. It trims the log, centers the form, makes sure the config file exists, and
   ''' builds the menu and colors. It then parses the command line; when /SC and /S appear it
   ''' attempts a login and ends the process without showing the form, and otherwise it leaves only
   ''' the login tab visible.
   ''' </summary>
   Private Sub frmMainPage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

      ' cmdLine and parm are replaced by the arrays Split returns, so these declared sizes do not
      ' cap how many arguments or parts are handled.
      Dim cmdLine(10) As String
      Dim parm(3) As String
      Dim security_parts(2) As String
      Dim sql As String

      trim_log_file()

      mdp_log("FSC,  ", "")
      mdp_log("FSC, APPLICATION BEGIN", "====================================================================================================")
      mdp_log("FSC, APPLICATION VERSION", Application.ProductVersion)

      '=====================================================================
      'SET APPLICATION LOCATION TO CENTER OF SCREEN
      '=====================================================================
      Me.Left = System.Windows.Forms.SystemInformation.PrimaryMonitorSize.Width / 2 - Me.Width / 2
      Me.Top = System.Windows.Forms.SystemInformation.PrimaryMonitorSize.Height / 2 - Me.Height / 2

      Me.Text = My.Application.Info.Title

      ' The four tab pages are captured by index before any are removed, so references to them
      ' survive the removals at the end of this routine.
      process_documents_tab = Me.o_tabs.TabPages.Item(0)
      setup_tab = Me.o_tabs.TabPages.Item(1)
      web_site_tab = Me.o_tabs.TabPages.Item(2)
      login_tab = Me.o_tabs.TabPages.Item(3)

      Try
         ' Dir returns an empty string when the file is absent; the new config then holds only an
         ' empty Configuration root, so get_site_id_list below has a file to load. Errors here are
         ' ignored.
         If Dir(Application.StartupPath & "\MDPFSCconfig.xml") = "" Then
            Dim xmlWriter As New System.Xml.XmlTextWriter(Application.StartupPath & "\MDPFSCconfig.xml", Nothing)

            xmlWriter.Indentation = 2
            xmlWriter.Formatting = System.Xml.Formatting.Indented

            xmlWriter.WriteStartDocument()
            xmlWriter.WriteStartElement("Configuration")
            xmlWriter.WriteEndElement()
            xmlWriter.WriteEndDocument()
            xmlWriter.Close()
         End If
      Catch exception_err As Exception
      End Try

      Call create_menu()
      Call get_site_id_list(Application.StartupPath & "\MDPFSCconfig.xml")
      Call initialize_objects()

      ' Until login succeeds only the login panel is enabled, and its tab is selected.
      p_process_files.Enabled = False
      p_setup.Enabled = False
      p_login.Enabled = True
      o_tabs.SelectedTab = o_tabs_login

      o_setup_has_changed.Checked = False

      If log_sql_statements = -1 Then
         mdp_log(product_id & ", Load", ">>>>>COMMAND LINE:  " & Command())
      End If

      ' Arguments are comma-separated key=value items, e.g. "/S=42,/I=Run" gives cmd_site_id "42"
      ' and cmd_instruction "run". An empty command line splits into one empty item, which matches
      ' no case.
      cmdLine = Split(Command(), ",")

      Try
         For z As Integer = 0 To cmdLine.Length - 1
            ' parm(0) only selects the case; each value is taken by removing the key prefix from
            ' the whole item, so "/SC=ab=" keeps the value "ab=".
            parm = Split(cmdLine(z), "=")

            Select Case Trim(parm(0))
               Case "/SC"
                  cmd_security_code = cmdLine(z)
                  cmd_security_code = Trim(Replace(cmd_security_code, "/SC=", ""))
                  ' The decrypted code must hold at least two "|"-separated parts, account id then
                  ' password; fewer parts raise an error that the Catch logs, and any later
                  ' arguments are then not parsed.
                  cmd_security_code = RijndaelSimple.Decrypt(cmd_security_code, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, RijndaelSimple.initVector, RijndaelSimple.keySize)
                  security_parts = Split(cmd_security_code, "|")
                  i_account_id.Text = security_parts(0)
                  i_account_password.Text = security_parts(1)

               Case "/S"
                  cmd_site_id = cmdLine(z)
                  cmd_site_id = Trim(Replace(cmd_site_id, "/S=", ""))
                  Debug.Print(cmd_site_id)
                  i_site_id.Text = cmd_site_id
                  Debug.Print(cmd_site_id)

               Case "/I"
                  cmd_instruction = cmdLine(z)
                  ' Instruction and source are lower-cased, while the site id and security code
                  ' keep their case.
                  cmd_instruction = LCase(Trim(Replace(cmd_instruction, "/I=", "")))

               Case "/SRC"
                  cmd_source = cmdLine(z)
                  cmd_source = LCase(Trim(Replace(cmd_source, "/SRC=", "")))

            End Select
         Next

      Catch exception_err As Exception
         mdp_log("FSC, Application Load", "ERROR:  " & exception_err.Message)
      End Try
      If Command() <> "" Then
         mdp_log("FSC, Application Load", "Batch Load = Yes")
         ' The account query runs only when both a security code and a site id were parsed; single
         ' quotes in the id and password are doubled before they go into the SQL text.
         If cmd_security_code <> "" And cmd_site_id <> "" Then
            Dim password_sql As String = Replace(i_account_password.Text, "'", "''")
            sql = "SELECT dbo.mdp_user_account.user_id,'[" & Now() & "]' as ROWDATE,'[ROWEND]' as ROWEND from dbo.mdp_account INNER JOIN "
            sql = sql & "dbo.mdp_user_account ON dbo.mdp_account.account_owner = dbo.mdp_user_account.user_id INNER JOIN "
            sql = sql & "dbo.mdp_site ON dbo.mdp_account.account_id = dbo.mdp_site.account_id "
            sql = sql & "WHERE (dbo.mdp_site.site_id = '[SID]') "
            sql = sql & "AND (dbo.mdp_user_account.user_id = '" & Replace(i_account_id.Text, "'", "''") & "') "
            sql = sql & "AND (dbo.mdp_user_account.password = '" & password_sql & "') "
            sql = sql & "and " & random_and_for_query()
            If log_sql_statements = -1 Then
               ' The logged copy masks the password and turns the "mdp_" prefix into
               ' "table_name_".
               mdp_log("FSC, Load", ">>>>>QUERY(1):  " & Replace(Replace(sql, "password = '" & password_sql & "')", "password = '********')"), "mdp_", "table_name_"))
            End If
            webdata_sql = sql
            ' The results are read from webdata_rowcnt and webdata_fields after the dialog closes.
            webdata.ShowDialog()

            If webdata_rowcnt > 0 Then
               ' The returned user_id replaces the id taken from the security code, and
               ' cmd_user_id and cmd_password are set only when a row came back.
               i_account_id.Text = webdata_fields(1, get_column_id("user_id"))
               cmd_user_id = i_account_id.Text
               mdp_log("FSC, Application Load", "Batch Userid = " & cmd_user_id)
               cmd_password = i_account_password.Text
            End If

         End If
      Else
         mdp_log("FSC, Application Load", "Batch Load = No")
      End If

      If InStr(Command(), "/SC") > 0 And InStr(Command(), "/S") > 0 Then
         ' Login needs all three values, so a failed or skipped account query leads to the error
         ' log instead. Both branches then reach End, so a batch run never shows the form.
         If cmd_user_id <> "" And cmd_password <> "" And cmd_site_id <> "" Then
            mdp_log("FSC, Application Load", "Call Login.")
            Call login()
            mdp_log("FSC, Application Load", "Return from Login.")
            Me.WindowState = FormWindowState.Minimized
         Else
            mdp_log("FSC, Application Load", "ERROR:  Invalid security access to 'File Share Collector Application'.  If the problem continues, please contact support@helpdesk-vendor.example or create a Support Ticket via your web site account.")
         End If
         mdp_log("FSC, APPLICATION END", "====================================================================================================")
         End
      End If

      ' Re-captures the same four pages, then removes three so only the login tab remains.
      process_documents_tab = Me.o_tabs.TabPages.Item(0)
      setup_tab = Me.o_tabs.TabPages.Item(1)
      web_site_tab = Me.o_tabs.TabPages.Item(2)
      login_tab = Me.o_tabs.TabPages.Item(3)

      Me.o_tabs.TabPages.Remove(process_documents_tab)
      Me.o_tabs.TabPages.Remove(setup_tab)
      Me.o_tabs.TabPages.Remove(web_site_tab)

      ' Adds 46 items, 15 through 60 minutes; index 0 selects "15 Minutes".
      For index As Integer = 15 To 60
         i_monitor_interval.Items.Add(index & " Minutes")
      Next

      i_monitor_interval.SelectedIndex = 0
      o_status.BackColor = panel_background_normal

   End Sub

   ''' <summary>
   ''' Walks four levels: form controls, their children, those children's controls, and one level
   ''' below; deeper controls are not reached. Names starting "p_" get the panel color, and names
   ''' starting "b_" or "i_" get the button color.
   ''' </summary>
   Private Sub initialize_objects()

      For Each objControl As Control In Me.Controls
         Debug.Print(objControl.Name)
         ' Every top-level control turns cyan, and each of its children gets the tab body color.
         objControl.BackColor = System.Drawing.Color.Cyan
         For Each objTabPage As Control In objControl.Controls
            Debug.Print(objTabPage.Name)
            objTabPage.BackColor = tab_body_background_normal

            For Each objPanel As Control In objTabPage.Controls
               Debug.Print(objPanel.Name)
               If objPanel.Name.Substring(0, 2) = "p_" Then
                  objPanel.BackColor = panel_background_normal
               End If
               For Each objButton As Control In objPanel.Controls
                  Debug.Print(objButton.Name)
                  If objButton.Name.Substring(0, 2) = "b_" Then
                     objButton.BackColor = button_background_normal
                  End If
                  If objButton.Name.Substring(0, 2) = "i_" Then
                     objButton.BackColor = button_background_normal
                  End If

               Next
            Next
         Next
      Next

   End Sub

   ''' <summary>
   ''' Builds File with Exit, and Help with Help Contents and About; both Help items share one
   ''' handler, which tells them apart by their text.
   ''' </summary>
   Private Sub create_menu()
      Dim menuStrip As New MainMenu
      Dim File As New MenuItem("&File")
      Dim FileExit As New MenuItem
      Dim Help As New MenuItem("&Help")
      Dim HelpContents As New MenuItem
      Dim AboutBox As New MenuItem

      ' Define the MainMenu control for each form.
      menuStrip.MenuItems.Add(File)
      menuStrip.MenuItems.Add(Help)

      ' Set the properties for the FileExit menu item.
      FileExit.Text = "E&xit"

      ' Add the FileExit menu item to the submenu under File.
      File.MenuItems.Add(FileExit)

      ' Add a Click event handler to the FileExit menu item.
      AddHandler FileExit.Click, AddressOf menuFile_Click

      ' Set the HelpContents menu item properties, and add it to the
      ' submenu under Help.
      HelpContents.Text = "&Help Contents"
      Help.MenuItems.Add(HelpContents)
      AddHandler HelpContents.Click, AddressOf menuHelp_Click

      ' Set the AboutBox menu item properties, and add it to the
      ' submenu under Help.
      AboutBox.Text = "&About"
      Help.MenuItems.Add(AboutBox)
      AddHandler AboutBox.Click, AddressOf menuHelp_Click

      ' Assign the MainMenu object to the form's MainMenu property.
      Me.Menu = menuStrip
   End Sub

   Private Sub menuFile_Click(ByVal sender As Object, _
         ByVal e As System.EventArgs)

      ' Determine which menu item was selected.
      Dim item As String = sender.text.ToString()

      ' Matching is on the caption including the "&" mnemonic, so a caption changed in create_menu
      ' needs the same change here.
      Select Case item
         Case "E&xit"
            ' Exit the application.
            End
      End Select
   End Sub

   Private Sub menuHelp_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs)

      ' Determine which menu item was selected.
      Dim item As String = sender.text.ToString()

      Select Case item
         Case "&Help Contents"
            Try
               Dim ostr_process As New System.Diagnostics.Process()
               ' The PDF is opened by file name alone, so it must be found from the current
               ' directory; on failure the message appears only when no command line was given.
               ostr_process.StartInfo.FileName = "FSCHelp.pdf"
               ostr_process.StartInfo.WindowStyle = ProcessWindowStyle.Normal
               ostr_process.Start()
            Catch
               If Command() = "" Then
                  MsgBox("There is a problem loading the PDF help file.  This may be due to the fact that Adobe Acrobat Reader is not installed.  Please select the HTML version.", , "PDF Error")
               End If
            End Try

         Case "&About"
            ' The About form opens modally.
            frmAbout.ShowDialog()

      End Select
   End Sub

#Region "Declarations"

#End Region

End Class
