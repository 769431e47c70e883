Imports Evrinix_Shared.Shared_Utilities
Imports System.Xml

Module XML_Parsing

    ''' <summary>
    ''' Every call adds another "Evrinix" part, and GetEvrinixXML reads only the first one. Tags
    ''' written as child elements never match GetTagNode, which tests attributes.
    ''' </summary>
    Public Sub AddCustomXML()
        Dim strXML As String = "<?xml version='1.0' encoding='UTF-8'?>
            <root xmlns='Evrinix'>
                <Tags>
                    <Tag Address='Sheet1!B5' ID='Customer'/>
                    <Tag Address='Sheet1!B6' ID='Customer First Name'/>
                    <Tag Address='Sheet1!B7' ID='Customer Last Name'/>
                    <Tag Address='Sheet1!B8' ID='Customer'/>
                    <Tag>
                        <Address>Sheet1!B2</Address>
                        <ID>Customer</ID>
                    </Tag>
                    <Tag>
                        <Address>Sheet1!B3</Address>
                        <ID>Customer First Name</ID>
                    </Tag>
                    <Tag>
                        <Address>Sheet1!B4</Address>
                        <ID>Customer</ID>
                    </Tag>
                </Tags>
            </root>"

        Dim CXMLpart As Microsoft.Office.Core.CustomXMLPart = ThisApplication.ActiveWorkbook.CustomXMLParts.Add(strXML)
    End Sub

    Public Function GetEvrinixXML(ByVal wbTemplate As Microsoft.Office.Interop.Excel.Workbook) As Microsoft.Office.Core.CustomXMLPart

        Try
            ' When no "Evrinix" part exists, Item(1) throws and an empty one is added. The
            ' function therefore always returns a part.
            GetEvrinixXML = wbTemplate.CustomXMLParts.SelectByNamespace("Evrinix").Item(1)

        Catch ex As Exception
            Dim strXML As String = "<?xml version='1.0' encoding='UTF-8'?>
                <root xmlns='Evrinix'>
                    <Tags>
                    </Tags>
                </root>"
            GetEvrinixXML = wbTemplate.CustomXMLParts.Add(strXML)
        End Try

    End Function

    Public Function GetTagNode(ByVal wbTemplate As Microsoft.Office.Interop.Excel.Workbook, ByVal ID As String, ByVal Address As String) As Microsoft.Office.Core.CustomXMLNode

        Dim CXMLpart As Microsoft.Office.Core.CustomXMLPart = GetEvrinixXML(wbTemplate)
        ' Matching on name() avoids needing a prefix for the default namespace. ID and Address go
        ' into the query as concat() literals, each apostrophe as a part of its own in double quotes.
        Return CXMLpart.SelectSingleNode("/*[name()='root']/*[name()='Tags']/*[name()='Tag' and @ID=concat('" & ID.Replace("'", "',""'"",'") & "','') and @Address=concat('" & Address.Replace("'", "',""'"",'") & "','')]")

    End Function

    Public Function GetTags(ByVal wbTemplate As Microsoft.Office.Interop.Excel.Workbook)

        Dim CXMLpart As Microsoft.Office.Core.CustomXMLPart = GetEvrinixXML(wbTemplate)
        Return CXMLpart.SelectNodes("/*[name()='root']/*[name()='Tags']/*[name()='Tag']")

    End Function

    ''' <summary>
    ''' An empty or Nothing attribute name skips that pair. A named attribute missing from N makes
    ''' SelectSingleNode return Nothing, and the assignment throws.
    ''' </summary>
    Public Sub UpdateNodeAtts(ByVal N As Microsoft.Office.Core.CustomXMLNode, Optional Att1 As String = Nothing, Optional Val1 As String = Nothing, Optional Att2 As String = Nothing, Optional Val2 As String = Nothing, Optional Att3 As String = Nothing, Optional Val3 As String = Nothing)

        If N Is Nothing Then Exit Sub
        If Att1 <> Nothing Then N.SelectSingleNode("@" & Att1).NodeValue = Val1
        If Att2 <> Nothing Then N.SelectSingleNode("@" & Att2).NodeValue = Val2
        If Att3 <> Nothing Then N.SelectSingleNode("@" & Att3).NodeValue = Val3

    End Sub

    Public Sub AddTagNode(ByVal wbTemplate As Microsoft.Office.Interop.Excel.Workbook, ByVal ID As String, ByVal Address As String)

        Dim CXMLpart As Microsoft.Office.Core.CustomXMLPart = GetEvrinixXML(wbTemplate)
        Dim ParentNode As Microsoft.Office.Core.CustomXMLNode = CXMLpart.SelectSingleNode("/*[name()='root']/*[name()='Tags']")
        ' The new Tag is appended as the last child of Tags, which is why last() finds it below.
        ' Its attributes are created empty and then assigned.
        CXMLpart.AddNode(ParentNode, "Tag", "Evrinix")
        Dim TagNode As Microsoft.Office.Core.CustomXMLNode = CXMLpart.SelectSingleNode("/*[name()='root']/*[name()='Tags']/*[last()]")
        CXMLpart.AddNode(TagNode, "ID", "", , Microsoft.Office.Core.MsoCustomXMLNodeType.msoCustomXMLNodeAttribute)
        CXMLpart.AddNode(TagNode, "Address", "", , Microsoft.Office.Core.MsoCustomXMLNodeType.msoCustomXMLNodeAttribute)

        TagNode.SelectSingleNode("@ID").NodeValue = ID
        TagNode.SelectSingleNode("@Address").NodeValue = Address

    End Sub

    Public Function GetDocumentNodeValue(ByVal wbTemplate As Microsoft.Office.Interop.Excel.Workbook) As String

        Dim MyXML As XmlDocument = New XmlDocument()
        ' Reads only the first "Evrinix" part and throws if the workbook has none. Unlike
        ' GetEvrinixXML, it does not create one.
        MyXML.Load(New System.IO.StringReader(wbTemplate.CustomXMLParts.SelectByNamespace("Evrinix").Item(1).XML))

        MsgBox(MyXML.OuterXml)

        Dim mgr As XmlNamespaceManager = New XmlNamespaceManager(MyXML.NameTable)
        mgr.AddNamespace("D", "Evrinix")
        Dim xn As XmlNodeList = MyXML.SelectNodes("/D:root/D:Tags/D:Tag[@ID='Customer']", mgr)

        MsgBox(xn.Count)

        ' XmlNodeList is zero-based, so Item(0) is the first match. With no match, Item returns
        ' Nothing and the call throws.
        Return xn.Item(0).Attributes("Address").Value()

    End Function

    Public Sub ShowEvrinixXML()

        Dim MyXML As XmlDocument = New XmlDocument()
        MyXML.Load(New System.IO.StringReader(ThisApplication.ActiveWorkbook.CustomXMLParts.SelectByNamespace("Evrinix").Item(1).XML))

        Dim strXML As String = 1
        For Each CXMLpart As Microsoft.Office.Core.CustomXMLPart In ThisApplication.ActiveWorkbook.CustomXMLParts
            strXML &= ControlChars.Cr & ControlChars.Cr & CXMLpart.XML
        Next
        MsgBox(MyXML.OuterXml & ControlChars.Cr & "------------" & ControlChars.Cr)

    End Sub

End Module
