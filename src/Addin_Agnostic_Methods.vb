' Helpers that can be called while another Office application is in front. One brings the add-in
' workbook's first window forward and activates it, showing errors only in dev mode. The other
' logs through AddLog with False.
Imports Microsoft.Office.Interop

Public Module Addin_Agnostic_Methods

    Public Sub ActivateWorkbook_FromAnotherApp(WB As Excel.Workbook)
        If WB Is Nothing Then Exit Sub
        Try
            AppActivate(WB.Windows(1).Caption)
            WB.Activate()
        Catch ex As Exception
            If Global_Assets.isDevMode Then MsgBox("Error attempting to reactivate " & WB.Name & "from another app. " & ex.Message)
        End Try
    End Sub

    Public Sub AddLog_FromAnotherApp(strSubject As String, strNote As String)
        Global_Functions.AddLog(strSubject, strNote, False)
    End Sub

End Module
