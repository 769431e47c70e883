''' <summary>
''' Builds one FileItem per row of the catalog range, passing the row number, and finds items by
''' title.
''' </summary>
Public Class FileCatalog

    Property List As List(Of FileItem)
    Property Range As Microsoft.Office.Interop.Excel.Range

    Sub New()

        Range = rng_GetCatalogRange(wsFiles)
        ' With no range, List stays Nothing.
        If Range Is Nothing Then Return
        List = New List(Of FileItem)
        For Each R As Microsoft.Office.Interop.Excel.Range In Range.Rows
            List.Add(New FileItem(R.Row))
        Next
    End Sub

    Function FileByTitle(strTitle As String) As FileItem
        ' First throws when no title matches.
        Return List.First(Function(FI) FI.Title = strTitle)
    End Function
End Class
