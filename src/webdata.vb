''' <summary>
''' Runs webdata_sql on the portal while it is shown: [SID] becomes the Login tab's site id, the
''' statement and webdata_parameters are posted to webdata_url, and the rows come back one a line,
''' each value Base64 text and separated by tabs, the column names first. A failure is logged and
''' leaves the results empty. The form closes itself.
''' </summary>
Public Class webdata
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Text = "webdata"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(200, 40)
    End Sub

    Private Sub webdata_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim form_fields As New System.Collections.Specialized.NameValueCollection
        form_fields("sql") = Replace(webdata_sql, "[SID]", frmMainPage.i_site_id.Text)
        For Each parameter In webdata_parameters
            form_fields("@" & parameter.Key) = parameter.Value
        Next
        webdata_parameters.Clear()
        webdata_rowcnt = 0
        webdata_fields = New String(-1, -1) {}
        Try
            Using client As New System.Net.WebClient()
                Dim rows() As String = Encoding.UTF8.GetString(client.UploadValues(webdata_url, form_fields)).Split(vbLf)
                ' Every row ends with a line feed, so the last piece is empty.
                If rows.Length > 1 Then
                    Dim columns As Integer = rows(0).Split(vbTab).Length
                    ReDim webdata_fields(rows.Length - 2, columns - 1)
                    For row As Integer = 0 To rows.Length - 2
                        Dim values() As String = rows(row).Split(vbTab)
                        For column As Integer = 0 To columns - 1
                            webdata_fields(row, column) = Encoding.UTF8.GetString(Convert.FromBase64String(values(column)))
                        Next
                    Next
                    If rows.Length > 2 Then webdata_rowcnt = rows.Length - 1
                End If
            End Using
        Catch ex As Exception
            mdp_log(product_id & ", webdata", "ERROR:  " & ex.Message & " - " & Replace(webdata_sql, "mdp_", "table_name_"))
        End Try
        Close()
    End Sub

End Class
