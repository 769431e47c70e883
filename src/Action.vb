Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions

Public Class Action
    'A row of the Actions sheet: the Tag it acts on, what it does, and the Detail it does it with.

    'Shared by every Action during production.  Both batch indexes count from 1.
    Public Shared Property BatchIndex_Template As Integer = 1
    Public Shared Property BatchIndex_RepeatingSection As Integer
    Public Shared Property GrossExecutions As Integer
    Public Shared Property appWord As Word.Application
    Public Shared Sub IncrementGrossExecutions()
        GrossExecutions += 1
    End Sub

    'Data
    Property TagID As String
    Property TagIdFormula As String
    Property ActionType As String
    Property ActionTypeFormula As String
    Property DetailRange As Excel.Range
    Property DetailFormula As String
    ''' <summary>
    ''' Taken when the Action is built, so an undo can write back the value the cell had then.
    ''' </summary>
    Property DetailValue As Object
    ''' <summary>
    ''' Read from the cell each time, so a recalculated batch shows its own text.
    ''' </summary>
    ReadOnly Property DetailText As String
        Get
            Return DetailRange.Text
        End Get
    End Property
    ReadOnly Property Title As String
        Get
            Return TagID
        End Get
    End Property

    Sub New(TagID As String, ActionType As String, DetailRange As Excel.Range)
        Me.TagID = TagID
        Me.ActionType = ActionType
        Me.DetailRange = DetailRange
        DetailValue = DetailRange.Value
    End Sub
    ''' <summary>
    ''' Reads one row of wsTagActions, finding each column through a named range. A failed read is
    ''' logged and not rethrown.
    ''' </summary>
    Sub New(intRow As Integer)
        Dim ws As Excel.Worksheet = wsTagActions
        Try
            TagID = ws.Cells(intRow, ws.Range("aTagID").Column).Text
            ActionType = ws.Cells(intRow, ws.Range("aActionType").Column).Text
            DetailRange = ws.Cells(intRow, ws.Range("aDetail").Column)
            DetailValue = DetailRange.Value
        Catch ex As Exception
            AddLog("Row " & intRow, "Error reading Action data.")
        End Try
    End Sub

    ''' <summary>
    ''' Where the Detail's formula gives several cells or values, the one at the current batch
    ''' index (the repeating section's inside one, else the template's); otherwise the Detail text.
    ''' </summary>
    Function BatchedDetailText(Optional IsRepeatingSection As Boolean = False) As String
        If Not DetailRange.HasFormula OrElse intGetDetailBatchCount(DetailRange) < 2 Then Return DetailText
        Dim intIndex As Integer = If(IsRepeatingSection, BatchIndex_RepeatingSection, BatchIndex_Template)
        Dim rngDetails As Excel.Range = rngGetFromDetail(DetailRange)
        If rngDetails IsNot Nothing Then Return rngDetails.Cells(intIndex).Text
        Return CStr(EvaluatedDetails().Cast(Of Object).ElementAt(intIndex - 1))
    End Function
    'The formula gives values rather than cells: they are evaluated on wsTagActions, as intGetDetailBatchCount counts them.
    Private Function EvaluatedDetails() As Array
        Return wsTagActions.Evaluate(Regex.Replace(DetailRange.Formula.ToString.TrimStart("="), "(?<!\[)@", ""))
    End Function
End Class
