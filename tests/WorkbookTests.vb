Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' What makes a workbook an Evrinix workbook, and the name and cell rules that tagging rests on.
''' </summary>
Public Class WorkbookTests
    ''' <summary>
    ''' Tests workbook helpers on a new workbook: the settings flag that marks an Evrinix workbook,
    ''' which cells count as tagged, how delimited cell values are split into uniques, and how a
    ''' list-validated cell steps to its next value. xUnit creates a new instance for each test, so
    ''' each test gets its own workbook.
    ''' </summary>
    Private ReadOnly WB As Excel.Workbook = New Excel.Application().Workbooks.Add()

    <Fact>
    Public Sub AWorkbookWithTheFlagTheAddButtonsWriteIsAnEvrinixWorkbook()
        ' A new workbook has no custom properties, so the check is false before the flag is added.
        Assert.False(ZenviNix.Is_Workbook_a_DocmoWorkbook(WB))
        ' SetPropertyValue("Settings", "Is Evrinix Workbook", "True") writes this property.
        WB.CustomDocumentProperties.Add(Join({ZenviNix.Property_Prefix, "Settings", "Is Evrinix Workbook"}, ZenviNix.Property_Delimiter), False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, "True")
        Assert.True(ZenviNix.Is_Workbook_a_DocmoWorkbook(WB))
    End Sub

    <Fact>
    Public Sub OnlyACellNamedAsATagIsTagged()
        Dim WS As Excel.Worksheet = WB.Worksheets(1)
        Assert.False(ZenviNix.boolSelectionIsTagged(WS.Range("B2")))
        ' A workbook name alone does not tag a cell. Only a name whose Comment is "Docmo Tag"
        ' does.
        WB.Names.Add("Plain", WS.Range("C3"))
        Assert.False(ZenviNix.boolSelectionIsTagged(WS.Range("C3")))
        WB.Names.Add("Client_Name", WS.Range("B2")).Comment = "Docmo Tag"
        Assert.True(ZenviNix.boolSelectionIsTagged(WS.Range("B2")))
        ' The tag is the name with underscores turned into spaces, so Client_Name gives "Client
        ' Name".
        Assert.Equal("Client Name", ZenviNix.GetTagFromName(WS.Range("B2").Name))
    End Sub

    <Fact>
    Public Sub UniquesAreSplitOnTheDelimiterInFirstSeenOrder()
        Dim WS As Excel.Worksheet = WB.Worksheets(1)
        WS.Range("A1").Value = "Letters;Invoices"
        WS.Range("A2").Value = "Invoices"
        WS.Range("A3").Value = "Reports;Letters"
        ' A1 gives Letters and Invoices, A2 repeats Invoices, and A3 adds Reports and repeats
        ' Letters, which leaves three uniques in first-seen order.
        Dim Uniques = ZenviNix.strcGetUniques(WS.Range("A1:A3"), ";")
        Assert.Equal({"Letters", "Invoices", "Reports"}, Uniques.Cast(Of String).ToArray)
    End Sub

    <Fact>
    Public Sub ToggleValidationMovesANumberToTheNextListItem()
        Dim R As Excel.Range = WB.Worksheets(1).Range("B2")
        R.Validation.Type = Excel.XlDVType.xlValidateList
        R.Validation.Formula1 = "1,2,3"
        R.Value = 2
        ZenviNix.ToggleValidation(R)
        ' With the list 1,2,3 and the value 2, the next item is 3. CStr compares as text whether
        ' the cell holds a number or a string.
        Assert.Equal("3", CStr(R.Value))
    End Sub
End Class
