' Mirrors a pipe-separated list of attachment paths held in one Excel cell as a stack of item
' controls, one per entry. Initialize reads the cell, builds the items and subscribes to each; any
' item change, addition or deletion rebuilds the list from the items' text and publishes
' AttachmentUpdated. Cell writes are batched through a 300 ms timer, and Initialize must run
' before any change so the cell to write is set.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls

Imports System.Windows.Forms


Imports Microsoft.Office.Interop

''' <summary>
''' Interaction logic for EmailAttachments.xaml
''' </summary>
Partial Public Class ctrl_EmailAttachments
    Inherits Controls.UserControl
    Implements INotifyPropertyChanged

#Region "Declarations"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Entries in stack order, rebuilt wholesale by Initialize and UpdateList.
    ''' </summary>
    Dim listAttachments As New List(Of String)

    Private rngSource As Excel.Range

    ''' <summary>
    ''' Joins entries with "|", e.g. {"a.pdf", "b.docx"} gives "a.pdf|b.docx".
    ''' </summary>
    Public ReadOnly Property StringResult
        Get
            Return Join(listAttachments.ToArray, "|")
        End Get
    End Property


    ''' <summary>
    ''' The timer is started only when idle, so several changes inside 300 ms produce one write
    ''' carrying the latest value.
    ''' </summary>
    Private Timer_CellUpdate As New Timer With {.Interval = 300}
    ''' <summary>
    ''' Latest joined string waiting for the next tick.
    ''' </summary>
    Private Value_CellUpdate As String

#End Region

#Region "Initialize"
    Public Sub New()

        ' Initialize control.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' An empty cell splits into one empty entry, so it shows one blank item.
    ''' </summary>
    Public Sub Initialize(rngRange As Excel.Range)
        ' A write still pending goes to the cell it was made for before the control moves on.
        If Timer_CellUpdate.Enabled Then Deploy_CellUpdate(Nothing, EventArgs.Empty)
        rngSource = rngRange

        ' RemoveHandler before AddHandler keeps exactly one Tick handler over repeated calls.
        RemoveHandler Timer_CellUpdate.Tick, AddressOf Deploy_CellUpdate
        AddHandler Timer_CellUpdate.Tick, AddressOf Deploy_CellUpdate

        ' Wipe List
        listAttachments.Clear()


        ' Replenish List.
        listAttachments.AddRange(Split(rngSource.Text, "|").ToList)


        ' Clear Stack.
        stack_Attachments.Children.RemoveRange(0, stack_Attachments.Children.Count)


        ' Iterate List.
        For Each strAttachment In listAttachments
            ' Generate CTRL.
            Dim ctrlAttachment As New ctrl_EmailAttachmentItem(strAttachment)

            ' Add CTRL.
            Dim ctrlIndex = stack_Attachments.Children.Add(ctrlAttachment)

            ' Subscribe
            AddHandler CType(stack_Attachments.Children(ctrlIndex), ctrl_EmailAttachmentItem).AttachmentChanged, AddressOf AnyAttachmentChanged


        Next

    End Sub
#End Region

#Region "WPF Cell Updates"
    ''' <summary>
    ''' Runs on the tick or as a flush from Initialize; stopping the timer ends the batch.
    ''' </summary>
    Private Sub Deploy_CellUpdate(sender As Object, e As EventArgs)

        rngSource.Value = Value_CellUpdate

        Timer_CellUpdate.Stop()

    End Sub
#End Region


#Region "Methods"
    ''' <summary>
    ''' A deleted item has already left the stack when its event arrives, so it is excluded here.
    ''' </summary>
    Private Sub UpdateList()
        ' Empty.
        listAttachments.Clear()

        ' Rebuild.
        For Each ctrlAttachment As ctrl_EmailAttachmentItem In stack_Attachments.Children
            listAttachments.Add(ctrlAttachment.ctrl_Attachment.cb_Files.Text)
        Next


        Value_CellUpdate = StringResult

        ' Start Timer.
        If Not Timer_CellUpdate.Enabled Then Timer_CellUpdate.Start()
    End Sub
#End Region

#Region "Event Publishers"
    ''' <summary>
    ''' Raised after the list is rebuilt but before the delayed cell write.
    ''' </summary>
    Public Event AttachmentUpdated(sender As Object, e As EventArgs)
#End Region


#Region "Event Subscribers"

    ''' <summary>
    ''' The new blank item adds an empty trailing entry, e.g. "a.pdf" becomes "a.pdf|".
    ''' </summary>
    Private Sub btn_AddAttachment_Click(sender As Object, e As RoutedEventArgs) Handles btn_AddAttachment.Click
        ' Generate CTRL.
        Dim ctrlAttachment As New ctrl_EmailAttachmentItem("")

        ' Add CTRL.
        Dim ctrlIndex = stack_Attachments.Children.Add(ctrlAttachment)

        ' Subscribe
        AddHandler CType(stack_Attachments.Children(ctrlIndex), ctrl_EmailAttachmentItem).AttachmentChanged, AddressOf AnyAttachmentChanged

        ' Rebuild List.
        UpdateList()
    End Sub

    Private Sub AnyAttachmentChanged(sender As Object, e As EventArgs)
        ' Rebuild List.
        UpdateList()


        ' Publish Response.
        RaiseEvent AttachmentUpdated(sender, e)
    End Sub

#End Region


End Class
