''' <summary>
''' What the main form hands to the webdata form and reads back from it: the statement and its
''' parameters in; the row count and the fields out, row 0 holding the column names.
''' </summary>
Module webdata_functions

    ' The portal's query page; a URL naming localhost is the development portal.
    Public webdata_url As String = System.Configuration.ConfigurationManager.AppSettings("webdata_url")

    Public webdata_sql As String = ""
    ' Values for new statements only, bound by the portal as @name; emptied after each call.
    Public webdata_parameters As New Dictionary(Of String, String)

    ' 0 when no data row came back, else the data rows + 1.
    Public webdata_rowcnt As Integer = 0
    Public webdata_fields(,) As String = New String(-1, -1) {}

    Public Function get_column_id(ByVal column_name As String) As Integer
        For column As Integer = 0 To webdata_fields.GetUpperBound(1)
            If LCase(webdata_fields(0, column)) = LCase(column_name) Then Return column
        Next
        Return -1
    End Function

End Module
