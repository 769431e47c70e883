' Shared state and helpers for an Excel add-in: the working workbook, its configuration
' worksheets, catalogs and authentication values. FindEvrinixWorksheetsInNewWorkbook assigns the
' four worksheet properties from wbEvrinix, so wbEvrinix must be set first. The row and range
' helpers compare their argument against wsEmails, wsFiles and wsTagActions, so they expect those
' sheets to be assigned before they are called. Each catalog is the block of rows below a named
' title cell on its sheet.
Imports Microsoft.Office.Interop.Excel
Module Global_Assets
    Public Const FormulaErrorIfBatch As String = "<Formula errors OK if batch.>"
    Public Const strDelimiter As String = ";"

    Public FC As FileCatalog
    Public AC As ActionCatalog

    ''' <summary>
    ''' The initializer runs when the module is first touched, so the add-in's Application must
    ''' already exist by then.
    ''' </summary>
    Public Property ThisApplication() As Application = Globals.ThisAddIn.Application

    Public Property wbEvrinix() As Workbook
    Public Property wsTagActions() As Worksheet
    Public Property wsEmails() As Worksheet
    Public Property wsFiles() As Worksheet
    Public Property wsLog() As Worksheet

    ''' <summary>
    ''' Returns the first free row under a catalog. With catalog rows 5 to 12, this gives 5 + 8 =
    ''' 13. With no data rows, it returns the row below the sheet's title cell. Any other sheet gets
    ''' the first row past its used range.
    ''' </summary>
    Public Function row_GetNextEmpty(WS As Worksheet) As Integer
        Dim rngCatalog As Range = rng_GetCatalogRange(WS)

        If Not rngCatalog Is Nothing Then
            Return rngCatalog.Row + rngCatalog.Rows.Count
        Else
            ' Sheets are matched here by CodeName, while rng_GetCatalogRange matches them by Name.
            Select Case WS.CodeName
                Case wsEmails.CodeName
                    Return WS.Range("eTitle").Row + 1
                Case wsFiles.CodeName
                    Return WS.Range("fTitle").Row + 1
                Case wsTagActions.CodeName
                    Return WS.Range("aTagID").Row + 1
                Case Else
                    Return WS.UsedRange.Row + WS.UsedRange.Rows.Count
            End Select
        End If
    End Function

    ''' <summary>
    ''' Returns only the data rows of the region around the sheet's title cell, or Nothing when
    ''' there are no rows below the title or the sheet is not one of the three catalog sheets.
    ''' </summary>
    Public Function rng_GetCatalogRange(WS As Worksheet) As Range
        Select Case WS.Name
            Case wsEmails.Name
                rng_GetCatalogRange = wsEmails.Range("eTitle").CurrentRegion
                ' This is the number of region rows up to and including the title. If the region
                ' starts at row 3 and the title is at row 4, it is 4 + 1 - 3 = 2.
                Dim lngTitle_Row As Integer = wsEmails.Range("eTitle").Row + 1 - rng_GetCatalogRange.Row
                If rng_GetCatalogRange.Rows.Count - lngTitle_Row > 0 Then
                    ' With 10 region rows, the range is resized to 8 and shifted down 2 rows,
                    ' leaving rows 5 to 12.
                    rng_GetCatalogRange = rng_GetCatalogRange.Resize(rng_GetCatalogRange.Rows.Count - lngTitle_Row).Offset(lngTitle_Row, 0)
                Else
                    rng_GetCatalogRange = Nothing
                End If
            Case wsFiles.Name
                rng_GetCatalogRange = wsFiles.Range("fTitle").CurrentRegion
                Dim lngTitle_Row As Integer = wsFiles.Range("fTitle").Row + 1 - rng_GetCatalogRange.Row
                If rng_GetCatalogRange.Rows.Count - lngTitle_Row > 0 Then
                    rng_GetCatalogRange = rng_GetCatalogRange.Resize(rng_GetCatalogRange.Rows.Count - lngTitle_Row).Offset(lngTitle_Row, 0)
                Else
                    rng_GetCatalogRange = Nothing
                End If
            Case wsTagActions.Name
                rng_GetCatalogRange = wsTagActions.Range("aTagID").CurrentRegion
                Dim lngTitle_Row As Integer = wsTagActions.Range("aTagID").Row + 1 - rng_GetCatalogRange.Row
                If rng_GetCatalogRange.Rows.Count - lngTitle_Row > 0 Then
                    rng_GetCatalogRange = rng_GetCatalogRange.Resize(rng_GetCatalogRange.Rows.Count - lngTitle_Row).Offset(lngTitle_Row, 0)
                Else
                    rng_GetCatalogRange = Nothing
                End If
            Case Else
                rng_GetCatalogRange = Nothing
        End Select
    End Function

    Public Sub RaiseClickEvent_CustomButton(sender As Object)

    End Sub

#Region "VSTO Object Intellisense bypass - " '===============================================
    Public Function WB_VSTO() As Microsoft.Office.Tools.Excel.Workbook
        ' Wraps the interop workbook in its VSTO host object.
        WB_VSTO = Globals.Factory.GetVstoObject(wbEvrinix)
    End Function
#End Region

#Region "Account UI"
    Public Property colorEvrinix As System.Windows.Media.Color = System.Windows.Media.Color.FromRgb(60, 20, 120)
#End Region

#Region "Authentication"
    Public Property winGen As win_Generate

    ''' <summary>
    ''' This stays Nothing until a token is assigned.
    ''' </summary>
    Public Property AuthToken As String = Nothing
    Public Property AuthID As Integer
    Public Property AuthLicense As Account_Settings_Interface.DocmoLicense
#End Region

#Region "Development Mode - " '==========================================================
    Public IsAuthenticated As Boolean
    Public Property isDevMode As Boolean
    Public resultLogError As MsgBoxResult

    ''' <summary>
    ''' Looks up each sheet by the name stored under the "ConfigSheet" document property for its
    ''' key. If one lookup fails, only that sheet is set to Nothing and a debug message is written,
    ''' and the remaining lookups still run.
    ''' </summary>
    Public Sub FindEvrinixWorksheetsInNewWorkbook()
        Try
            wsLog = wbEvrinix.Worksheets(Document_Property_Controls.FindPropertyValue("ConfigSheet", "Log"))
        Catch ex As Exception
            Debug.Print("Evrinix Configuration Worksheet: Log not found.")
            wsLog = Nothing
        End Try

        Try
            wsFiles = wbEvrinix.Worksheets(Document_Property_Controls.FindPropertyValue("ConfigSheet", "Files"))
        Catch ex As Exception
            Debug.Print("Evrinix Configuration Worksheet: Files not found.")
            wsFiles = Nothing
        End Try

        Try
            wsTagActions = wbEvrinix.Worksheets(Document_Property_Controls.FindPropertyValue("ConfigSheet", "Actions"))
        Catch ex As Exception
            Debug.Print("Evrinix Configuration Worksheet: Tag Actions not found.")
            wsTagActions = Nothing
        End Try
        Try
            wsEmails = wbEvrinix.Worksheets(Document_Property_Controls.FindPropertyValue("ConfigSheet", "Emails"))
        Catch ex As Exception
            Debug.Print("Evrinix Configuration Worksheet: Emails not found.")
            wsEmails = Nothing
        End Try

    End Sub
#End Region '=============================================================================
End Module
