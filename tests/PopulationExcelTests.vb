Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Filling an Excel template: Population_Excel.ActOnTag runs each tag's action on its range.
''' </summary>
Public Class PopulationExcelTests
    ''' <summary>
    ''' Tests ActOnTag on a worksheet in a new Excel workbook. Each test builds an Action whose
    ''' detail is held in cell Z1, applies it to B2, and then checks B2's text or font, or the
    ''' GrossExecutions counter. xUnit creates a new class instance for each test, so each test gets
    ''' its own application and worksheet.
    ''' </summary>
    Private ReadOnly WS As Excel.Worksheet = New Excel.Application().Workbooks.Add().Worksheets(1)

    Private Function NewAction(ActionType As String, Detail As String) As ZenviNix.Action
        ' Every action reads its detail from Z1, so each call overwrites the detail given by the
        ' one before.
        WS.Range("Z1").Value = Detail
        Return New ZenviNix.Action("Tag", ActionType, WS.Range("Z1"))
    End Function

    <Fact>
    Public Sub TextAndFontActionsActOnTheTaggedRange()
        ' The type is written " Text " here and "bold" below, so the test expects matching that
        ' ignores surrounding spaces and case.
        ZenviNix.ActOnTag(NewAction(" Text ", "Harborview"), WS.Range("B2"))
        Assert.Equal("Harborview", WS.Range("B2").Text)

        ' Bold is set, cleared and set again with the details "Bold: On", "No" and "Yes".
        ZenviNix.ActOnTag(NewAction("Bold", "Bold: On"), WS.Range("B2"))
        Assert.True(WS.Range("B2").Font.Bold)
        ZenviNix.ActOnTag(NewAction("bold", "No"), WS.Range("B2"))
        Assert.False(WS.Range("B2").Font.Bold)
        ZenviNix.ActOnTag(NewAction("bold", "Yes"), WS.Range("B2"))
        Assert.True(WS.Range("B2").Font.Bold)

        ' The detail "14pt" should give size 14, so the unit suffix must be accepted.
        ZenviNix.ActOnTag(NewAction("Font Size", "14pt"), WS.Range("B2"))
        Assert.Equal(14, CInt(WS.Range("B2").Font.Size))
    End Sub

    <Fact>
    Public Sub AnUnknownOrUnsupportedActionThrowsAndIsNotCounted()
        ' GrossExecutions is shared, so the test compares against the value read here and not
        ' against zero.
        Dim Before As Integer = ZenviNix.Action.GrossExecutions
        Assert.Throws(Of Exception)(Sub() ZenviNix.ActOnTag(NewAction("Sparkle", "x"), WS.Range("B2")))
        ' A recognised but unsupported type throws just as an unknown one does.
        Assert.Throws(Of Exception)(Sub() ZenviNix.ActOnTag(NewAction("Image Max Width", "100"), WS.Range("B2")))
        Assert.Equal(Before, ZenviNix.Action.GrossExecutions)
        ' "No Action" with an empty detail still counts as one execution.
        ZenviNix.ActOnTag(NewAction("No Action", ""), WS.Range("B2"))
        Assert.Equal(Before + 1, ZenviNix.Action.GrossExecutions)
    End Sub
End Class
