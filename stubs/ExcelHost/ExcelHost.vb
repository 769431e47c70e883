' Stands in for Excel loading the Evrinix add-in (on the stand-ins of stubs/) and the user
' clicking one button of its ribbon:
'     mono ExcelHost.exe <button name> [workbook path]      e.g. btn_HealthCheck, btn_Settings
' It makes the Excel Application and a workbook (or opens the one named), loads the add-in as
' Excel and the VSTO runtime would, through IAddInExtension (ThisAddIn, its object in COMAddIns,
' the ribbon and its Load, its Startup, which takes up the active workbook), and clicks the named
' button (a group's name clicks its dialog launcher). Where a path reaches Global_Assets or WPF,
' which Mono lacks, its error shows: printed when it comes from the Startup (Excel goes on), else
' unhandled, ending the host.
Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

Module ExcelHost
    Sub Main(Args As String())
        Dim App As New Excel.Application()
        If Args.Length > 1 Then App.Workbooks.Open(Args(1)) Else App.Workbooks.Add()
        Dim AddIn As Microsoft.Office.Tools.IAddInExtension = New ZenviNix.ThisAddIn(App)
        App.COMAddIns.Add("ZenviNix", AddIn.RequestComAddInAutomationService())
        Dim Ribbon As RibbonBase = AddIn.CreateRibbonObjects()(0)
        Ribbon.PerformLoad()
        ' Excel goes on when an add-in's event handler fails; the error is printed.
        Try
            AddIn.OnStartup()
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        End Try
        Dim Control As Object = Ribbon.Tabs.SelectMany(Function(T) T.Groups).SelectMany(Function(G) G.Items.Append(G)).First(Function(C) C.Name = Args(0))
        Control.PerformClick()
    End Sub
End Module
