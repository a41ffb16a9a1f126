' Portal stand-in for FSCollector: replaces the service's web server and its SQL Server database,
' which can't be had here. It answers on http://localhost:10269/ (or the prefix given as the first
' argument) and keeps its data in SQLite (Mono.Data.Sqlite), in the file given as the second
' argument, else portal.db beside the program, made from portal.sql when missing.
'   POST /dbquery/dbquery_mdp.aspx   runs the posted statement "sql" with its "@name" parameters
'                                    and answers its rows, the column names first, one row a line,
'                                    each value Base64 text, separated by tabs.
'   GET  /admin/autologin.aspx?CODE  signs the user in CODE in and names the page asked for.
Public Module Portal

    Public Sub Main(ByVal args() As String)
        Dim prefix As String = If(args.Length > 0, args(0), "http://localhost:10269/")
        Dim database_file As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "portal.db"))
        Dim database_is_new As Boolean = Not File.Exists(database_file)
        Dim database As DbConnection = Activator.CreateInstance(Type.GetType("Mono.Data.Sqlite.SqliteConnection, Mono.Data.Sqlite, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756"), "Data Source=" & database_file)
        database.Open()
        If database_is_new Then
            Using command As DbCommand = database.CreateCommand()
                command.CommandText = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "portal.sql"))
                command.ExecuteNonQuery()
            End Using
        End If

        Dim listener As New HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("Portal stand-in listening on " & prefix)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim answer As String
            Try
                Select Case LCase(context.Request.Url.AbsolutePath)
                    Case "/dbquery/dbquery_mdp.aspx"
                        Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
                            answer = run_statement(database, System.Web.HttpUtility.ParseQueryString(reader.ReadToEnd()))
                        End Using
                    Case "/admin/autologin.aspx"
                        answer = autologin(database, Mid(context.Request.RawUrl, InStr(context.Request.RawUrl, "?") + 1))
                    Case Else
                        context.Response.StatusCode = 404
                        answer = "Not found"
                End Select
            Catch ex As Exception
                Console.WriteLine("ERROR: " & ex.Message)
                context.Response.StatusCode = 500
                answer = ex.Message
            End Try
            Dim body() As Byte = Encoding.UTF8.GetBytes(answer)
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Reads the posted T-SQL as SQLite: "dbo." qualifiers are dropped and "delete TABLE where"
    ''' becomes "delete from TABLE where".
    ''' </summary>
    Private Function run_statement(ByVal database As DbConnection, ByVal form As System.Collections.Specialized.NameValueCollection) As String
        Dim sql As String = RegularExpressions.Regex.Replace(form("sql"), "\bdbo\.", "", RegularExpressions.RegexOptions.IgnoreCase)
        sql = RegularExpressions.Regex.Replace(sql, "\bdelete\s+(?!from\b)(\w+)\s+where\b", "delete from $1 where", RegularExpressions.RegexOptions.IgnoreCase)
        Dim answer As New StringBuilder
        Using command As DbCommand = database.CreateCommand()
            command.CommandText = sql
            For Each name As String In form.AllKeys
                If name.StartsWith("@") Then add_parameter(command, name, form(name))
            Next
            Using reader As DbDataReader = command.ExecuteReader()
                If reader.FieldCount > 0 Then
                    Dim values(reader.FieldCount - 1) As String
                    For column As Integer = 0 To reader.FieldCount - 1
                        values(column) = reader.GetName(column)
                    Next
                    Do
                        answer.Append(String.Join(vbTab, values.Select(Function(value) Convert.ToBase64String(Encoding.UTF8.GetBytes(value))))).Append(vbLf)
                        If Not reader.Read() Then Exit Do
                        For column As Integer = 0 To reader.FieldCount - 1
                            values(column) = Convert.ToString(reader.GetValue(column), Globalization.CultureInfo.InvariantCulture)
                        Next
                    Loop
                End If
            End Using
        End Using
        Return answer.ToString()
    End Function

    Private Sub add_parameter(ByVal command As DbCommand, ByVal name As String, ByVal value As String)
        Dim parameter As DbParameter = command.CreateParameter()
        parameter.ParameterName = name
        parameter.Value = value
        command.Parameters.Add(parameter)
    End Sub

    Private Function autologin(ByVal database As DbConnection, ByVal code As String) As String
        Dim parts() As String = RijndaelSimple.Decrypt(code, RijndaelSimple.passPhrase, RijndaelSimple.saltValue, RijndaelSimple.hashAlgorithm, RijndaelSimple.passwordIterations, RijndaelSimple.initVector, RijndaelSimple.keySize).Split("|"c)
        Using command As DbCommand = database.CreateCommand()
            command.CommandText = "select first_name || ' ' || last_name || ' (' || user_id || ') of ' || site_name from v_mdp_site_user where site_id = @site_id and user_id = @user_id and password = @password"
            add_parameter(command, "@site_id", parts(0))
            add_parameter(command, "@user_id", parts(1))
            add_parameter(command, "@password", parts(2))
            Dim user As Object = command.ExecuteScalar()
            If user Is Nothing Then Return "<html><body>Invalid login</body></html>"
            Return "<html><body>Signed in: " & System.Web.HttpUtility.HtmlEncode(user) & "<br/>Page: " & System.Web.HttpUtility.HtmlEncode(parts(3)) & "</body></html>"
        End Using
    End Function

End Module
