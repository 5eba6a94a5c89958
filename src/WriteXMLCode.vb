''' <summary>
''' Writes a DataSet-style XML file by hand through a caller-supplied XmlTextWriter: an inline XSD
''' schema describing one table, then the data elements. The calls must run in order:
''' InitWriteXmlHeader once, InitWriteXmlHeaderLine once per column, InitWriteXmlHeaderFooter once,
''' then InitWriteXmlLine for each field value.
''' </summary>
Friend Class WriteXMLCode
    ''' <summary>
    ''' Leaves eight elements open, from NewDataSet down to xs:sequence, so column definitions land
    ''' inside the sequence.
    ''' </summary>
    Public Shared Function InitWriteXmlHeader(ByVal XmlWriter As System.Xml.XmlTextWriter, ByVal TableName As String)
        XmlWriter.WriteStartDocument()
        XmlWriter.Formatting = System.Xml.Formatting.Indented
        XmlWriter.WriteStartElement("NewDataSet")

        XmlWriter.WriteStartElement("xs:schema")
        XmlWriter.WriteStartAttribute("id", "")
        XmlWriter.WriteString("NewDataSet")
        XmlWriter.WriteEndAttribute()

        XmlWriter.WriteAttributeString("xmlns:xs", "", "http://www.w3.org/2001/XMLSchema")

        XmlWriter.WriteStartAttribute("xmlns:msdata", "")
        XmlWriter.WriteString("urn:schemas-microsoft-com:xml-msdata")
        XmlWriter.WriteEndAttribute()

        XmlWriter.WriteStartElement("xs:element")
        XmlWriter.WriteStartAttribute("name", "")
        XmlWriter.WriteString("NewDataSet")
        XmlWriter.WriteEndAttribute()

        XmlWriter.WriteStartAttribute("msdata:IsDataSet", "")
        XmlWriter.WriteString("true")
        XmlWriter.WriteEndAttribute()

        XmlWriter.WriteStartAttribute("msdata:Locale", "")
        XmlWriter.WriteString("ja-JP")
        XmlWriter.WriteEndAttribute()

        XmlWriter.WriteStartElement("xs:complexType")
        XmlWriter.WriteStartElement("xs:choice")

        XmlWriter.WriteStartAttribute("maxOccurs", "")
        XmlWriter.WriteString("unbounded")
        XmlWriter.WriteEndAttribute()

        XmlWriter.WriteStartElement("xs:element")
        XmlWriter.WriteStartAttribute("name", "")
        XmlWriter.WriteString(TableName)
        XmlWriter.WriteEndAttribute()

        XmlWriter.WriteStartElement("xs:complexType")
        XmlWriter.WriteStartElement("xs:sequence")

    End Function

    ''' <summary>
    ''' Writes one column as an xs:element with name, type and minOccurs 0; ending it returns the
    ''' writer to the open xs:sequence.
    ''' </summary>
    Public Shared Function InitWriteXmlHeaderLine(ByVal XmlWriter As System.Xml.XmlTextWriter, ByVal FieldName As String, ByVal FieldType As String)
        XmlWriter.WriteStartElement("xs:element")
        XmlWriter.WriteStartAttribute("name", "")
        XmlWriter.WriteString("" & FieldName & "")
        XmlWriter.WriteEndAttribute()

        XmlWriter.WriteStartAttribute("type", "")
        XmlWriter.WriteString("" & FieldType & "")
        XmlWriter.WriteEndAttribute()

        XmlWriter.WriteStartAttribute("minOccurs", "")
        XmlWriter.WriteString("0")
        ' There is no WriteEndAttribute for minOccurs; this call ends the open attribute together
        ' with the element.
        XmlWriter.WriteEndElement()

    End Function

    ''' <summary>
    ''' Closes seven of the eight elements the header opened, ending at xs:schema, so NewDataSet
    ''' stays open and the data written next becomes its children.
    ''' </summary>
    Public Shared Function InitWriteXmlHeaderFooter(ByVal XmlWriter As System.Xml.XmlTextWriter)
        XmlWriter.WriteEndElement()
        XmlWriter.WriteEndElement()
        XmlWriter.WriteEndElement()
        XmlWriter.WriteEndElement()
        XmlWriter.WriteEndElement()
        XmlWriter.WriteEndElement()
        XmlWriter.WriteEndElement()

    End Function
    Public Shared Function InitWriteXmlLine(ByVal XmlWriter As System.Xml.XmlTextWriter, ByVal FieldName As String, ByVal FieldData As String)
        XmlWriter.WriteStartElement("" & FieldName & "")
        ' Concatenating with empty strings turns a Nothing value into empty text, giving an empty
        ' element.
        XmlWriter.WriteString("" & FieldData & "")
        XmlWriter.WriteEndElement()

    End Function

End Class
