' Checks that the configuration sheet named in a custom property of the add-in workbook exists.
' IsHealthy stores the looked-up sheet name in PropertyValue, which CheckRangesExist reads, so
' IsHealthy must run first.
Imports Microsoft.Office.Interop

Module Config_Sheet_Mgmt

    Dim PropertyValue As String

    ''' <summary>
    ''' Issue becomes 3 when the property is missing and 2 when the sheet is absent; on success it
    ''' keeps its incoming value.
    ''' </summary>
    Public Function IsHealthy(Name As String, Optional ByRef Issue As Byte = 4) As Boolean
        PropertyValue = Nothing

        'Get property value for this sheet
        PropertyValue = Document_Property_Controls.FindPropertyValue("ConfigSheet", Name)
        If PropertyValue = Nothing Then
            Issue = 3
            Return False
        End If

        'Check if sheet exists
        If Not Workbook_Accessibility.IsWorksheetExisting(PropertyValue) Then
            Issue = 2
            Return False
        End If

        Return True

    End Function

    Private Function CheckRangesExist() As Boolean
        ' First throws if no worksheet matches PropertyValue.
        Dim TargetObj As Excel.Worksheet = wbEvrinix.Worksheets.OfType(Of Excel.Worksheet)().Where(Function(X) X.Name = PropertyValue).First()

        If Not TargetObj.Names.OfType(Of Excel.Name)().Any(Function(X) X.Name.Contains("!fFileType")) Then Return False
        Return True

    End Function

End Module
