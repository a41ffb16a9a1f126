Imports System.Xml
Imports System.IO
Imports System.Security.Permissions

Partial Public Class frmMainPage
    Inherits System.Windows.Forms.Form

#Region " File History "

    ''' <summary>
    ''' Appends one File element under the History root and saves the file in place. Inside this
    ''' routine the category parameter hides the form's category column. Exceptions are swallowed,
    ''' and one raised before Save leaves the file on disk unchanged.
    ''' </summary>
    Private Sub add_file_history(ByVal ofname, ByVal mfname, ByVal category, ByVal fsize, ByVal fdate, ByVal FSA_history_xml)
        '' append the new file historical information to end of xml file

        '----------------------
        generic_functions.mdp_log(generic_functions.product_id & ", Add File History", "Routine Begin.")

        Try
            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument
            xmlDoc.Load(FSA_history_xml)

            ' Selects the History root element; new entries always go in as its last children.
            Dim parentNode As XmlNode = xmlDoc.SelectSingleNode("History")
            Dim newFile As XmlNode
            Dim ofatt As XmlAttribute
            Dim mfatt As XmlAttribute
            Dim caatt As XmlAttribute
            Dim sizeatt As XmlAttribute
            Dim daatt As XmlAttribute
            Dim owneratt As XmlAttribute
            Dim sourceatt As XmlAttribute
            newFile = xmlDoc.CreateNode(XmlNodeType.Element, "File", Nothing)
            ofatt = xmlDoc.CreateAttribute("Original_Name")
            ofatt.Value = Path.GetFileName(ofname)
            mfatt = xmlDoc.CreateAttribute("OBREREN_Name")
            mfatt.Value = Path.GetFileName(mfname)
            caatt = xmlDoc.CreateAttribute("Category")
            ' Only the last path segment of the category is stored, e.g. "Docs\Invoices" becomes
            ' "Invoices".
            caatt.Value = Path.GetFileName(category)
            sizeatt = xmlDoc.CreateAttribute("Size")
            sizeatt.Value = fsize
            daatt = xmlDoc.CreateAttribute("Date")
            daatt.Value = fdate
            owneratt = xmlDoc.CreateAttribute("Owner")
            ' Owner and Source are both read from ofname, so ofname should be the full path of the
            ' collected file.
            owneratt.Value = QueryFileSecurity(ofname)

            sourceatt = xmlDoc.CreateAttribute("Source")
            ' e.g. "C:\In\a.txt" gives Source "C:\In"; the delete routine rebuilds the full path
            ' from Source and Original_Name.
            sourceatt.Value = Path.GetDirectoryName(ofname)


            ' This attribute order matches the order the update and delete routines write, so
            ' rewritten entries keep the same layout.
            newFile.Attributes.Append(ofatt)
            newFile.Attributes.Append(mfatt)
            newFile.Attributes.Append(caatt)
            newFile.Attributes.Append(sizeatt)
            newFile.Attributes.Append(daatt)
            newFile.Attributes.Append(owneratt)
            newFile.Attributes.Append(sourceatt)
            parentNode.AppendChild(newFile)
            xmlDoc.Save(FSA_history_xml)

        Catch ex As Exception


        End Try
        generic_functions.mdp_log(generic_functions.product_id & ", Add File History", "Routine End.")


    End Sub
    ''' <summary>
    ''' Rebuilds the whole history into a temporary file in the startup folder, then copies it over
    ''' the history file. Every entry whose Original_Name equals the file name of ofname is
    ''' refreshed, not only the first. mfname is not used. A history that cannot be read whole is
    ''' left as it was.
    ''' </summary>
    Private Sub update_file_history(ByVal ofname, ByVal mfname, ByVal category, ByVal fsize, ByVal fdate, ByVal FSA_history_xml)
        '----------------------
        generic_functions.mdp_log(generic_functions.product_id & ", Update File History", "Routine Begin.")

        Dim attriname As String
        Dim attrivalue As String
        Dim xofn As String = ""
        Dim xmfn As String
        Dim xow As String
        Dim xsz As String
        Dim xdt As String
        Dim xlo As String
        Dim xca As String

        attriname = ""
        attrivalue = ""
        Dim filePathWrite As String = Application.StartupPath & "\newhistory.xml"
        ' Creates or overwrites the temporary file; passing Nothing as the encoding makes the
        ' writer use UTF-8.
        Dim xmlWrite As New XmlTextWriter(filePathWrite, Nothing)
        Dim history_read As Integer = 0

        xmlWrite.Indentation = 2
        xmlWrite.Formatting = Formatting.Indented

        xmlWrite.WriteStartDocument()
        xmlWrite.WriteStartElement("History")

        Try
            Dim history_node As XmlNode
            Dim x As Integer
            Dim attribute_index As Integer
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(FSA_history_xml)

            '' to enumerate all the nodes and their child nodes 

            Dim history_nodes As XmlNodeList = xmlDoc.GetElementsByTagName("History")

            For Each history_node In history_nodes

                If history_node.NodeType = XmlNodeType.XmlDeclaration Then
                    ' skip
                Else
                    For x = 0 To history_node.ChildNodes.Count - 1


                        xmfn = ""
                        xofn = ""
                        xsz = ""
                        xdt = ""
                        xow = ""
                        xlo = ""
                        xca = ""

                        For attribute_index = 0 To history_node.ChildNodes.Item(x).Attributes.Count - 1

                            attriname = history_node.ChildNodes.Item(x).Attributes.Item(attribute_index).Name.ToString
                            attrivalue = history_node.ChildNodes.Item(x).Attributes.Item(attribute_index).Value.ToString

                            If attriname = "Original_Name" Then xofn = attrivalue
                            If attriname = "OBREREN_Name" Then xmfn = attrivalue
                            If attriname = "Category" Then xca = attrivalue
                            If attriname = "Size" Then xsz = attrivalue
                            If attriname = "Date" Then xdt = attrivalue
                            If attriname = "Owner" Then xow = attrivalue
                            If attriname = "Source" Then xlo = attrivalue

                        Next
                        ' compare and start writing the info until ...file name matches
                        xmlWrite.WriteStartElement("File") ' writing the new file tag with attributes
                        ' The comparison is exact and case-sensitive on the bare file name, so
                        ' entries from different folders with the same name all match.
                        If Path.GetFileName(ofname) = xofn Then
                            '' compare and feed 

                            xmlWrite.WriteAttributeString("Original_Name", xofn)
                            xmlWrite.WriteAttributeString("OBREREN_Name", xmfn)
                            xmlWrite.WriteAttributeString("Category", category)
                            xmlWrite.WriteAttributeString("Size", fsize)
                            xmlWrite.WriteAttributeString("Date", fdate)
                            xmlWrite.WriteAttributeString("Owner", QueryFileSecurity(ofname))
                            xmlWrite.WriteAttributeString("Source", Path.GetDirectoryName(ofname))
                        Else
                            ' Any attribute missing from an entry is written back as an empty
                            ' string.
                            xmlWrite.WriteAttributeString("Original_Name", xofn) ' until find match
                            xmlWrite.WriteAttributeString("OBREREN_Name", xmfn)
                            xmlWrite.WriteAttributeString("Category", xca)
                            xmlWrite.WriteAttributeString("Size", xsz)
                            xmlWrite.WriteAttributeString("Date", xdt)
                            xmlWrite.WriteAttributeString("Owner", xow)
                            xmlWrite.WriteAttributeString("Source", xlo)

                        End If

                        xmlWrite.WriteEndElement()

                    Next
                End If
            Next
            history_read = -1

        Catch ex As Exception

        End Try

        ' These closing steps sit outside the Try, so the temporary file is always completed and
        ' closed. It is copied only when the whole history was read.
        xmlWrite.WriteEndElement()
        xmlWrite.WriteEndDocument()

        xmlWrite.Close()

        ' FileCopy overwrites the destination, and the temporary file is removed afterwards.
        If history_read = -1 Then FileCopy(Application.StartupPath & "\newhistory.xml", FSA_history_xml)

        Kill(Application.StartupPath & "\newhistory.xml")
        generic_functions.mdp_log(generic_functions.product_id & ", Update File History", "Routine End.")


    End Sub
    ''' <summary>
    ''' Rewrites the history, keeping every entry except those that match. ofname may be the stored
    ''' path, matched by its file name against OBREREN_Name, or the original full path, matched
    ''' against Source &amp; "\" &amp; Original_Name. A history that cannot be read whole is left as
    ''' it was.
    ''' </summary>
    Private Sub delete_file_history(ByVal ofname, ByVal FSA_history_xml)
        '----------------------
        generic_functions.mdp_log(generic_functions.product_id & ", Delete File History", "Routine Begin.")

        Dim attr As String
        Dim value As String

        Dim xofn As String = ""
        Dim xmfn As String
        Dim xca As String
        Dim xsz As String
        Dim xdt As String
        Dim xlo As String
        Dim xow As String

        attr = ""
        value = ""
        Dim filePathWrite As String = Application.StartupPath & "\newhistory.xml"
        Dim xmlWrite As New XmlTextWriter(filePathWrite, Nothing)
        Dim history_read As Integer = 0
        xmlWrite.Indentation = 2
        xmlWrite.Formatting = Formatting.Indented
        xmlWrite.WriteStartDocument()
        xmlWrite.WriteStartElement("History")

        Try
            Dim history_node As XmlNode
            Dim x As Integer
            Dim attribute_index As Integer
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(FSA_history_xml)
            Dim history_nodes As XmlNodeList = xmlDoc.GetElementsByTagName("History")

            For Each history_node In history_nodes

                If history_node.NodeType = XmlNodeType.XmlDeclaration Then
                    ' skip
                Else

                    For x = 0 To history_node.ChildNodes.Count - 1


                        xmfn = ""
                        xofn = ""
                        xsz = ""
                        xdt = ""
                        xca = ""
                        xlo = ""
                        xow = ""

                        For attribute_index = 0 To history_node.ChildNodes.Item(x).Attributes.Count - 1

                            attr = history_node.ChildNodes.Item(x).Attributes.Item(attribute_index).Name.ToString
                            value = history_node.ChildNodes.Item(x).Attributes.Item(attribute_index).Value.ToString



                            If attr = "Original_Name" Then xofn = value
                            If attr = "OBREREN_Name" Then xmfn = value
                            If attr = "Category" Then xca = value
                            If attr = "Size" Then xsz = value
                            If attr = "Date" Then xdt = value
                            If attr = "Owner" Then xow = value
                            If attr = "Source" Then xlo = value

                        Next
                        'The one of interest

                        ' I added this statement      (  xlo & "\" & xofn = ofname ) or -- in the 'If" below

                        If xmfn = Path.GetFileName(ofname) Or xlo & "\" & xofn = ofname Then  '  compare filename of mdpfr\filename.ext with the filename.ext for filename.ext
                            ' don't insert
                        Else
                            xmlWrite.WriteStartElement("File") ' writing the new file tag with attributes
                            xmlWrite.WriteAttributeString("Original_Name", xofn)
                            xmlWrite.WriteAttributeString("OBREREN_Name", xmfn)
                            xmlWrite.WriteAttributeString("Category", xca)
                            xmlWrite.WriteAttributeString("Size", xsz)
                            xmlWrite.WriteAttributeString("Date", xdt)
                            xmlWrite.WriteAttributeString("Owner", xow)
                            xmlWrite.WriteAttributeString("Source", xlo)
                            xmlWrite.WriteEndElement()
                        End If
                    Next


                End If

            Next
            history_read = -1
        Catch ex As Exception
        End Try
        xmlWrite.WriteEndElement()
        xmlWrite.WriteEndDocument()
        xmlWrite.Close()
        ' A copy of the result is also kept as MDPFShistory.xml in the startup folder, and it is
        ' overwritten on every delete that read the whole history.
        If history_read = -1 Then
            FileCopy(Application.StartupPath & "\newhistory.xml", Application.StartupPath & "\MDPFShistory.xml")
            FileCopy(Application.StartupPath & "\newhistory.xml", FSA_history_xml)
        End If

        Kill(Application.StartupPath & "\newhistory.xml")
        generic_functions.mdp_log(generic_functions.product_id & ", Delete File History", "Routine End.")


    End Sub

#End Region

End Class
