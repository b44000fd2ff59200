''' <summary>
''' Checks that mCreateXml writes each item as an element under root, with its data as attributes,
''' into the given name plus .xml.
''' </summary>
Public Class XmlTests
    <Fact>
    Public Sub CreateXmlWritesEachItemUnderTheRoot()
        ' A unique temp name keeps runs apart.
        Dim name As String = IO.Path.Combine(IO.Path.GetTempPath(), "items" & Guid.NewGuid().ToString("N"))
        Dim field As New mXml.mXmlItem With {.mItemName = "field", .mitemArray = New mXml.mXmlData() {New mXml.mXmlData With {.mName = "name", .mValue = "city"}}}
        Call New mXml().mCreateXml(name, New mXml.mXmlItem() {field})
        Dim doc As New Xml.XmlDocument
        doc.Load(name & ".xml")
        Assert.Equal("city", doc.SelectSingleNode("/root/field/@name").Value)
    End Sub
End Class
