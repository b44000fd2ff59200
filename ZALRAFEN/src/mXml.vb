' Reads and writes XML files in several shapes: string arrays stored as Base64 of their UTF-16
' bytes, DataSets saved under a table name in the GetPath directory, and attribute-only item lists
' written below a named root. The shared members need no instance, while mCreateXml and mReadXml
' work on DataType.xml in the working directory. CreateOutput and ReadXml form a pair, since
' ReadXml collects every element whose local name is element.
Imports System.Xml
Imports System.Text
Imports Microsoft.VisualBasic.Compatibility.VB6
Public Class mXml
    Public Structure mXmlData
        Public mName As String
        Public mValue As String
    End Structure

    Public Structure mXmlItem
        Public mItemName As String
        Public mitemArray() As mXmlData
    End Structure
    Public Shared Sub CreateOutput(ByVal theArray() As String, ByVal filename As String)
        Dim xmlout As New XmlTextWriter( _
            filename, System.Text.Encoding.Default)
        ' Xml Writer needs some namespace, 
        xmlout.Formatting = Formatting.Indented
        xmlout.WriteStartDocument()
        xmlout.WriteComment("Array to Base64 XML")
        xmlout.WriteStartElement("array")
        xmlout.WriteAttributeString("xmlns", "x", _
            "", "dinoe:msdn-mag")
        Dim theString As String
        For Each theString In theArray
            xmlout.WriteStartElement("x", "element", "")
            ' Length * 2 is the UTF-16 byte count, for example "ab" gives 4 bytes; an entry that
            ' is Nothing throws.
            xmlout.WriteBase64(System.Text.Encoding.Unicode.GetBytes( _
                theString), 0, theString.Length * 2)
            xmlout.WriteEndElement()
        Next
        xmlout.WriteEndDocument()
        xmlout.Close()
    End Sub

    Public Shared Function ReadXml(ByVal filename As String) As String()
        Dim xmlin As New XmlTextReader(filename)
        Dim base64array() As String
        Do While xmlin.Read
            If xmlin.LocalName = "element" Then
                Dim theString As String
                Dim tmp(1000) As Byte
                Dim theLength As Integer
                ' At most 1000 bytes, that is 500 characters, are taken from each element.
                theLength = xmlin.ReadBase64(tmp, 0, 1000)
                theString = System.Text.Encoding.Unicode.GetString(tmp, 0, theLength)
                If (base64array Is Nothing) Then
                    ReDim base64array(0)
                Else
                    ' The array grows by one per element; with no elements the function returns
                    ' Nothing.
                    ReDim Preserve base64array(base64array.Length)
                End If
                base64array(base64array.Length - 1) = theString
            End If
        Loop
        xmlin.Close()
        ReadXml = base64array
    End Function
    Public Shared Sub WriteXmlToFile(ByVal Ds As DataSet, ByVal TableName As String)
        If Ds Is Nothing Then
            Exit Sub
        End If
        Dim Filename As String
        ' The file name is the table name plus .xml; FileMode.Create overwrites an existing file.
        Filename = GetPath() & "\" & TableName & ".xml"
        Dim fs As New System.IO.FileStream(Filename, IO.FileMode.Create)
        ' Closing the writer closes the file, also when WriteXml fails.
        Using xmlout As New XmlTextWriter(fs, System.Text.Encoding.Unicode)
            Ds.WriteXml(xmlout)
        End Using

    End Sub
    Public Shared Function ReadXmlToDataSet(ByVal TableName As String) As DataSet
        Dim Filename As String
        Filename = GetPath() & "\" & TableName & ".xml"
        Try
            Dim Ds As New DataSet(TableName)

            Dim fs As New System.IO.FileStream(Filename, IO.FileMode.Open)
            'FileMode.Open，要求打开一个已存在的文件，若不存在则抛出异常；
            Using xmlReader As New XmlTextReader(fs)
                Ds.ReadXml(xmlReader)
            End Using
            ReadXmlToDataSet = Ds
        Catch ex As Exception
            ReadXmlToDataSet = Nothing 'defaultvalue
        End Try

    End Function

    Private Function mCreateItem(ByVal doc As XmlDocument, ByVal s As mXml.mXmlItem) As XmlElement
        Dim t As mXml.mXmlData
        Dim a As XmlAttribute
        Dim r As XmlElement
        r = doc.CreateElement(s.mItemName)
        ' One attribute per pair; a repeated name replaces the earlier attribute, and a Nothing
        ' mitemArray throws.
        For Each t In s.mitemArray
            a = doc.CreateAttribute(t.mName)
            a.Value = t.mValue
            r.Attributes.Append(a)
        Next
        Return r
    End Function
    Public Sub mCreateXml(ByVal DataType As String, ByVal InitXml() As mXmlItem)
        Dim s As mXml.mXmlItem
        ' With no encoding given the writer uses UTF-8, and the relative name puts the file in the
        ' working directory.
        Dim xmlout As New XmlTextWriter(DataType & ".xml", Nothing)
        xmlout.Formatting = Formatting.Indented
        Dim doc As New XmlDocument
        Dim xmlstr As String
        ' DataType is inserted unescaped, so it must not contain quotes, < or &, or LoadXml fails.
        xmlstr = "<root name=""" & DataType & """  ></root>"
        doc.LoadXml(xmlstr)

        Dim rt As XmlElement
        For Each s In InitXml
            rt = mCreateItem(doc, s)
            doc.DocumentElement.AppendChild(rt)
        Next
        doc.Save(xmlout)
        xmlout.Close()
    End Sub

    Public Function mReadXml(ByVal DataType As String) As mXml.mXmlItem()
        Dim s() As mXml.mXmlItem

        Dim dt As New XmlDocument
        ' Loads the same DataType.xml that mCreateXml writes and throws if it is missing.
        dt.Load(DataType & ".xml")
        Dim root As XmlNode
        root = dt.DocumentElement

        Dim nodes As XmlNodeList = root.SelectNodes("/root/relatedLists")

        Return s
    End Function


End Class
