''' <summary>
''' Loads one EmailItem per catalog row of wsEmails, in row order.
''' </summary>
Public Class EmailItem_Catalog

    Property List As List(Of EmailItem)
    Property Range As Microsoft.Office.Interop.Excel.Range

    Sub New()

        Range = rng_GetCatalogRange(wsEmails)
        ' No range leaves List Nothing, not empty.
        If Range Is Nothing Then Return
        List = New List(Of EmailItem)
        For Each R As Microsoft.Office.Interop.Excel.Range In Range.Rows
            List.Add(New EmailItem(R.Row))
        Next
    End Sub
End Class
