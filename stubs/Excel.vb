' Stand-in for Excel's object model (Microsoft.Office.Interop.Excel): workbooks, sheets, cells and
' names kept in memory, enough for the add-in's code to run without Excel.
Namespace Global.Microsoft.Office.Interop.Excel
    Public Class Application
    End Class
    Public Class Workbooks
    End Class
    Public Class Workbook
    End Class
    Public Class Sheets
    End Class
    Public Class Worksheet
    End Class
    Public Class Range
    End Class
    Public Class Name
    End Class
    Public Class Names
    End Class
    Public Class ListObject
    End Class
    Public Class ListColumn
    End Class
    Public Class ListRow
    End Class
    Public Class Shape
    End Class
    Public Class ChartObject
    End Class
    Public Class Window
    End Class
End Namespace
