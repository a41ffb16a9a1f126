Module generic_functions

    '
    '  Shared state of the main form's routines
    '
    Public product_id As String = ""
    Public upload_file_server_name As String = ""
    Public license_type As String = ""
    Public license_expiration_date As Date
    Public license_sw As String = ""

    Public button_background_normal As Color = Color.Gainsboro
    Public button_background_updated As Color = Color.Gold
    Public panel_background_normal As Color = Color.WhiteSmoke
    Public tab_body_background_normal As Color = Color.LightSteelBlue

    ' One Random serves every query, so conditions made close together still differ.
    Private query_random As New Random

    ''' <summary>
    ''' The log file beside the executable.
    ''' </summary>
    Private Function log_file_name() As String
        Return Application.StartupPath & "\MDPFSClog.txt"
    End Function

    ''' <summary>
    ''' Appends one dated line to the log file. A log that cannot be written is skipped.
    ''' </summary>
    Public Sub mdp_log(ByVal source As String, ByVal message As String)
        Try
            System.IO.File.AppendAllText(log_file_name(), Now() & ", " & source & ", " & message & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the log under 1 MB: a larger log keeps only its newer half.
    ''' </summary>
    Public Sub trim_log_file()
        Try
            If FileLen(log_file_name()) > 1000000 Then
                Dim lines() As String = System.IO.File.ReadAllLines(log_file_name())
                System.IO.File.WriteAllLines(log_file_name(), lines.Skip(lines.Length \ 2).ToArray())
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub get_product_info(ByRef product As String, ByRef pass_phrase As String)
        product = "FSC"
        pass_phrase = RijndaelSimple.passPhrase
    End Sub

    ''' <summary>
    ''' An always-true condition such as "4711 = 4711" that makes each statement's text unique.
    ''' </summary>
    Public Function random_and_for_query() As String
        Dim number As Integer = query_random.Next(1, 99999)
        Return number & " = " & number
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value stays one SQL string literal.
    ''' </summary>
    Public Sub sanitize_data(ByRef value As String, ByVal level As Integer)
        value = Replace(value, "'", "''")
    End Sub

    Public Function validate_folder_selection(ByVal folder_path As String) As Boolean
        Return System.IO.Directory.Exists(folder_path)
    End Function

    ''' <summary>
    ''' Fills the Login tab's Site ID list with each Account/Site_ID of the config file, keeping the
    ''' text typed in it.
    ''' </summary>
    Public Sub get_site_id_list(ByVal config_path As String)
        Dim typed_site_id As String = frmMainPage.i_site_id.Text
        frmMainPage.i_site_id.Items.Clear()
        Try
            Dim doc As New XmlDocument()
            doc.Load(config_path)
            For Each node As XmlNode In doc.SelectNodes("/Configuration/Account/Site_ID")
                frmMainPage.i_site_id.Items.Add(node.InnerText)
            Next
        Catch ex As Exception
            mdp_log(product_id & ", Get Site ID List", "ERROR:  " & ex.Message)
        End Try
        frmMainPage.i_site_id.Text = typed_site_id
    End Sub

    ''' <summary>
    ''' Reads the saved Account of a site: its Site_Name and the decrypted User_ID and
    ''' User_Password. Each is "" when the site has no saved account.
    ''' </summary>
    Public Sub get_user_id_and_password(ByVal site_id As String, ByRef site_name As String, ByRef user_id As String, ByRef password As String)
        site_name = "" : user_id = "" : password = ""
        Try
            Dim doc As New XmlDocument()
            doc.Load(Application.StartupPath & "\MDPFSCconfig.xml")
            For Each account As XmlNode In doc.SelectNodes("/Configuration/Account")
                If account.SelectSingleNode("Site_ID")?.InnerText = site_id Then
                    site_name = account.SelectSingleNode("Site_Name")?.InnerText
                    user_id = RijndaelSimple.Decrypt(account.SelectSingleNode("User_ID").InnerText, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, RijndaelSimple.initVector, RijndaelSimple.keySize)
                    password = RijndaelSimple.Decrypt(account.SelectSingleNode("User_Password").InnerText, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, RijndaelSimple.initVector, RijndaelSimple.keySize)
                    Exit For
                End If
            Next
        Catch ex As Exception
            mdp_log(product_id & ", Get User ID And Password", "ERROR:  " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the licence of this computer and user for the account of the site [SID]. sw answers
    ''' "OK" when this computer holds a licence, or takes a free one; "NOTLICENSED" when the account
    ''' has no licences; "MAXCOUNT" when all of them are held elsewhere.
    ''' </summary>
    Public Sub get_license_info(ByRef type As String, ByRef expiration_date As Date, ByRef sw As String, ByVal instruction As String)
        Dim account_id As String = ""
        Dim license_count As Integer = 0
        Dim licenses_held As Integer = 0
        Dim license_held_here As Integer = 0

        webdata_sql = "SELECT a.account_id, a.license_type, a.license_count, a.expiration_date, " &
                      "(SELECT count(*) FROM mdp_license l WHERE l.account_id = a.account_id AND l.product_id = @product_id) as licenses_held, " &
                      "(SELECT count(*) FROM mdp_license l WHERE l.account_id = a.account_id AND l.product_id = @product_id AND l.computer_id = @computer_id AND l.license_id = @license_id) as license_held_here " &
                      "FROM mdp_account a INNER JOIN mdp_site s ON a.account_id = s.account_id WHERE s.site_id = @site_id"
        webdata_parameters("product_id") = "FSC"
        webdata_parameters("computer_id") = Environment.MachineName
        webdata_parameters("license_id") = Environment.UserName
        webdata_parameters("site_id") = Trim(frmMainPage.i_site_id.Text)
        webdata.ShowDialog()

        If webdata_rowcnt > 0 Then
            account_id = webdata_fields(1, get_column_id("account_id"))
            type = webdata_fields(1, get_column_id("license_type"))
            expiration_date = webdata_fields(1, get_column_id("expiration_date"))
            license_count = Val(webdata_fields(1, get_column_id("license_count")))
            licenses_held = Val(webdata_fields(1, get_column_id("licenses_held")))
            license_held_here = Val(webdata_fields(1, get_column_id("license_held_here")))
        End If

        If license_held_here > 0 Then
            sw = "OK"
        ElseIf license_count = 0 Then
            sw = "NOTLICENSED"
        ElseIf licenses_held >= license_count Then
            sw = "MAXCOUNT"
        Else
            webdata_sql = "insert into mdp_license (account_id, computer_id, product_id, license_id) values (@account_id, @computer_id, @product_id, @license_id)"
            webdata_parameters("account_id") = account_id
            webdata_parameters("computer_id") = Environment.MachineName
            webdata_parameters("product_id") = "FSC"
            webdata_parameters("license_id") = Environment.UserName
            webdata.ShowDialog()
            sw = "OK"
        End If
        mdp_log(product_id & ", Get License Info", "License = " & sw & " (" & licenses_held & " of " & license_count & ")")
    End Sub

End Module
