' Stand-in for Office's shared library (Microsoft.Office.Core): document properties, custom XML
' parts held with System.Xml, and the Mso enums the add-in names.
Imports System.Xml

Namespace Global.Microsoft.Office.Core
    Public Class DocumentProperty
        Public Property Name As String
        Public Property Value As Object
    End Class

    ''' <summary>
    ''' A file's properties by name; the indexer throws when the name is missing, as Office does.
    ''' </summary>
    Public Class DocumentProperties
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, DocumentProperty)
        Protected Overrides Function GetKeyForItem(Item As DocumentProperty) As String
            Return Item.Name
        End Function
        Public Overloads Function Add(Name As String, LinkToContent As Boolean, Type As MsoDocProperties, Value As Object) As DocumentProperty
            Dim Prop As New DocumentProperty With {.Name = Name, .Value = Value}
            Add(Prop)
            Return Prop
        End Function
    End Class

    Public Class CustomXMLParts
        Implements IEnumerable
        Private ReadOnly Parts As New List(Of CustomXMLPart)
        Public Function Add(XML As String) As CustomXMLPart
            Dim Part As New CustomXMLPart(XML)
            Parts.Add(Part)
            Return Part
        End Function
        Public Function SelectByNamespace(NamespaceURI As String) As CustomXMLParts
            Dim Found As New CustomXMLParts
            Found.Parts.AddRange(Parts.Where(Function(P) P.NamespaceURI = NamespaceURI))
            Return Found
        End Function
        ''' <summary>
        ''' Counts from 1, as Office does; throws past the end.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Integer) As CustomXMLPart
            Get
                Return Parts(Index - 1)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Parts.GetEnumerator()
        End Function
    End Class

    Public Class CustomXMLPart
        Private ReadOnly Document As New XmlDocument
        Public Sub New(XML As String)
            Document.LoadXml(XML)
        End Sub
        Public ReadOnly Property XML As String
            Get
                Return Document.OuterXml
            End Get
        End Property
        Public ReadOnly Property NamespaceURI As String
            Get
                Return Document.DocumentElement.NamespaceURI
            End Get
        End Property
        Public Function SelectSingleNode(XPath As String) As CustomXMLNode
            Return CustomXMLNode.Wrap(Document.SelectSingleNode(XPath))
        End Function
        Public Function SelectNodes(XPath As String) As List(Of CustomXMLNode)
            Return Document.SelectNodes(XPath).Cast(Of XmlNode).Select(Function(N) New CustomXMLNode(N)).ToList
        End Function
        ''' <summary>
        ''' Adds an element (before NextSibling, else last) or an attribute to Parent.
        ''' </summary>
        Public Sub AddNode(Parent As CustomXMLNode, Name As String, NamespaceURI As String, Optional NextSibling As CustomXMLNode = Nothing, Optional NodeType As MsoCustomXMLNodeType = MsoCustomXMLNodeType.msoCustomXMLNodeElement)
            If NodeType = MsoCustomXMLNodeType.msoCustomXMLNodeAttribute Then
                Parent.Node.Attributes.Append(Document.CreateAttribute(Name, NamespaceURI))
            Else
                Parent.Node.InsertBefore(Document.CreateElement(Name, NamespaceURI), NextSibling?.Node)
            End If
        End Sub
    End Class

    Public Class CustomXMLNode
        Friend ReadOnly Node As XmlNode
        Public Sub New(Node As XmlNode)
            Me.Node = Node
        End Sub
        Friend Shared Function Wrap(Node As XmlNode) As CustomXMLNode
            Return If(Node Is Nothing, Nothing, New CustomXMLNode(Node))
        End Function
        Public Property NodeValue As String
            Get
                Return Node.Value
            End Get
            Set(value As String)
                Node.Value = value
            End Set
        End Property
        Public Function SelectSingleNode(XPath As String) As CustomXMLNode
            Return Wrap(Node.SelectSingleNode(XPath))
        End Function
    End Class

    ''' <summary>
    ''' The add-ins loaded in a host, by name. Item throws for a name not loaded, as Office does.
    ''' </summary>
    Public Class COMAddIns
        Private ReadOnly AddIns As New Dictionary(Of String, COMAddIn)
        ''' <summary>
        ''' The host's part: registers a loaded add-in under its name with the object it exposes.
        ''' </summary>
        Public Function Add(Name As String, [Object] As Object) As COMAddIn
            AddIns(Name) = New COMAddIn With {.Object = [Object]}
            Return AddIns(Name)
        End Function
        Public Function Item(Name As String) As COMAddIn
            Return AddIns(Name)
        End Function
    End Class

    Public Class COMAddIn
        ''' <summary>
        ''' The object the add-in exposed to other add-ins.
        ''' </summary>
        Public Property [Object] As Object
    End Class

    Public Class CommandBars
        ''' <summary>
        ''' Runs a built-in Office command by its ID; the commands called only open Office's own
        ''' panes, which have no stand-in, so nothing follows.
        ''' </summary>
        Public Sub ExecuteMso(idMso As String)
        End Sub
    End Class

    ''' <summary>
    ''' Office's file dialog: Show asks for a file, starting at InitialFileName, and returns -1, or
    ''' 0 when cancelled; Execute hands the chosen file to Action, the host's part (Word's Save As
    ''' saves its document there).
    ''' </summary>
    Public Class FileDialog
        Public Property InitialFileName As String
        Public Property Action As System.Action(Of String)
        Private Chosen As String
        Public Function Show() As Integer
            Using Dialog As New System.Windows.Forms.SaveFileDialog With {.FileName = InitialFileName}
                If Dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return 0
                Chosen = Dialog.FileName
            End Using
            Return -1
        End Function
        Public Sub Execute()
            If Chosen IsNot Nothing Then Action?.Invoke(Chosen)
        End Sub
    End Class

    Public Enum MsoDocProperties
        msoPropertyTypeString = 4
    End Enum
    Public Enum MsoCustomXMLNodeType
        msoCustomXMLNodeElement = 1
        msoCustomXMLNodeAttribute = 2
    End Enum
    Public Enum MsoShapeType
        msoChart = 3
    End Enum
    Public Enum MsoAutoShapeType
        msoShapeRectangle = 1
    End Enum
    Public Enum RibbonControlSize
        RibbonControlSizeLarge = 1
    End Enum
    Public Enum MsoFileDialogType
        msoFileDialogSaveAs = 2
    End Enum
End Namespace
