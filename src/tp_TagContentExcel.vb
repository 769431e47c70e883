''' <summary>
''' Pane_Control creates instances of this class as per-workbook task pane content.
''' </summary>
Public Class tp_TagContentExcel
End Class
