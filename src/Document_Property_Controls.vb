Imports Microsoft.Office.Interop

Module Document_Property_Controls

    ''' <summary>
    ''' Property names take the form Prefix//Context//Detail, e.g. "Evrinix//ConfigSheet//Tags".
    ''' </summary>
    Public Const Property_Delimiter As String = "//"
    Public Const Property_Prefix As String = "Evrinix"


    ' Returns the existing value, or Nothing if it doesn't exist
    Public Function FindPropertyValue(WB As Excel.Workbook, Context As String, Detail As String) As String
        If WB Is Nothing Then Return Nothing

        For Each DocProp As Microsoft.Office.Core.DocumentProperty In WB.CustomDocumentProperties
            If DocProp.Name = Join({Property_Prefix, Context, Detail}, Property_Delimiter) Then Return DocProp.Value.ToString
        Next

        Return Nothing

    End Function
    Public Function FindPropertyValue(Context As String, Detail As String) As String

        If wbEvrinix Is Nothing Then Return Nothing

        Try
            ' The indexer throws when the name is absent. Any exception returns Nothing.
            Return wbEvrinix.CustomDocumentProperties(Join({Property_Prefix, Context, Detail}, Property_Delimiter)).value.ToString
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ' Returns existing or creates new property.
    Public Function GetProperty(Context As String, Detail As String) As Microsoft.Office.Core.DocumentProperty

        'Check if exists. Else, create new property.
        Try
            GetProperty = wbEvrinix.CustomDocumentProperties(Join({Property_Prefix, Context, Detail}, Property_Delimiter))
        Catch ex As Exception
            ' A missing property is created as a string type that is not linked to content.
            GetProperty = CType(wbEvrinix.CustomDocumentProperties, Microsoft.Office.Core.DocumentProperties).Add(Join({Property_Prefix, Context, Detail}, Property_Delimiter), LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:=Nothing)
        End Try

    End Function


    ' Sets Value on new or existing property
    Public Sub SetPropertyValue(Context As String, Detail As String, Value As String)
        ' Creates the property first if it does not exist.
        GetProperty(Context, Detail).Value = Value
    End Sub

End Module
