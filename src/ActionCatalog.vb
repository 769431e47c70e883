Imports Microsoft.Office.Interop

Public Class ActionCatalog
    Sub New(Optional boolTextTagsOnly As Boolean = True)
        ThisApplication = Globals.ThisAddIn.Application

        Dim c_Rows As Excel.Range = rng_GetCatalogRange(wsTagActions) 'This is so before Tag activity, source data can be refreshed by end user if needed.
        ' If the catalog range is missing (no rows yet), List stays empty.
        List = New List(Of Action)
        If c_Rows Is Nothing Then Exit Sub

        For Each CatalogRow As Excel.Range In c_Rows.Rows
            Dim c_CurrentTagType As Excel.Range = ThisApplication.Intersect(wsTagActions.Range("aActionType").EntireColumn, CatalogRow)

            If boolTextTagsOnly Then
                ' Rows with no type cell are kept; only a type other than "Text" skips the row.
                If Not c_CurrentTagType Is Nothing Then
                    If c_CurrentTagType.Text <> "Text" Then Continue For
                End If
            End If


            List.Add(New Action(ThisApplication.Intersect(wsTagActions.Range("aTagID").EntireColumn, CatalogRow).Text,
                                ThisApplication.Intersect(wsTagActions.Range("aActionType").EntireColumn, CatalogRow).Text,
                                ThisApplication.Intersect(wsTagActions.Range("aDetail").EntireColumn, CatalogRow)))
        Next

    End Sub
    Public Property List As List(Of Action)
End Class
