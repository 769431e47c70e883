Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The admin buttons' custom XML tag nodes (XML_Parsing), kept in the workbook's Evrinix part.
''' </summary>
Public Class XmlTagTests
    <Fact>
    Public Sub ATagNodeIsAddedFoundAndUpdatedInOneEvrinixPart()
        Dim WB As Excel.Workbook = New Excel.Application().Workbooks.Add()
        ZenviNix.AddTagNode(WB, "Client", "Sheet1!A1")
        ZenviNix.AddTagNode(WB, "Total", "Sheet1!B9")

        ' Both adds share one part in the Evrinix namespace, which then holds two tags.
        Assert.Single(WB.CustomXMLParts.SelectByNamespace("Evrinix"))
        Assert.Equal(2, ZenviNix.GetTags(WB).Count)
        ' Lookup needs ID and address both to match, so an ID paired with another tag's address
        ' finds nothing.
        Assert.Null(ZenviNix.GetTagNode(WB, "Client", "Sheet1!B9"))

        ZenviNix.UpdateNodeAtts(ZenviNix.GetTagNode(WB, "Client", "Sheet1!A1"), "Address", "Sheet2!C3")
        ' After the Address attribute changes, only the new address finds the node.
        Assert.Null(ZenviNix.GetTagNode(WB, "Client", "Sheet1!A1"))
        Assert.NotNull(ZenviNix.GetTagNode(WB, "Client", "Sheet2!C3"))
    End Sub

    <Fact>
    Public Sub ATagWithApostrophesInItsIDAndAddressIsFound()
        Dim WB As Excel.Workbook = New Excel.Application().Workbooks.Add()
        ZenviNix.AddTagNode(WB, "Owner's Name", "'Q1 Sales'!B2")

        ' The ID and the quoted sheet name both contain apostrophes, which the lookup must still
        ' match.
        Assert.NotNull(ZenviNix.GetTagNode(WB, "Owner's Name", "'Q1 Sales'!B2"))
        Assert.Null(ZenviNix.GetTagNode(WB, "Owner's Name", "'Q2 Sales'!B2"))
    End Sub
End Class
