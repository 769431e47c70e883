Imports Microsoft.Office.Interop

Public Class EmailItem
    Implements ComponentModel.INotifyPropertyChanged

    'One row of the Emails sheet: the parts of an email and how it is sent.

    'Encompass Items
    Event PropertyChanged As ComponentModel.PropertyChangedEventHandler _
           Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(<Runtime.CompilerServices.CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    Private isSelected As Boolean
    Public Property Selected As Boolean
        Get
            Return isSelected
        End Get
        Set(value As Boolean)
            If value = Selected Then Exit Property
            isSelected = value
            NotifyPropertyChanged("Selected")
        End Set
    End Property

    'Data
    Property Family As String
    Property Title As String
    Property TitleFormula As String
    Property Required As String
    Property Subject As String
    Property SubjectFormula As String
    Property Body As String 'A registered Template's title, or the text of the email
    Property Attachments As String '"|"-separated registered file titles or paths
    Property Addresses As String
    Property AddressesFormula As String
    Property CC As String
    Property CCFormula As String
    Property BCC As String
    Property BCCFormula As String

    ReadOnly Property IsRequired As Boolean
        Get
            Return (Required.ToUpper = "REQUIRED") Or
                   (Required.ToUpper = "TRUE")
        End Get
    End Property

    Sub New(intRow As Integer)
        Dim ws As Excel.Worksheet = wsEmails
        Try
            Family = ws.Cells(intRow, ws.Range("eFamily").Column).Text
            Title = ws.Cells(intRow, ws.Range("eTitle").Column).Text
            Required = ws.Cells(intRow, ws.Range("eRequirement").Column).Text
            Subject = ws.Cells(intRow, ws.Range("eSubject").Column).Text
            Body = ws.Cells(intRow, ws.Range("eBody").Column).Text
            Attachments = ws.Cells(intRow, ws.Range("eAttachments").Column).Text
            Addresses = ws.Cells(intRow, ws.Range("eAddresses").Column).Text
            CC = ws.Cells(intRow, ws.Range("eCC").Column).Text
            BCC = ws.Cells(intRow, ws.Range("eBCC").Column).Text
            isSelected = False
        Catch ex As Exception
            AddLog("Row " & intRow, "Error reading Email data.")
        End Try
    End Sub

    'Batch Item Array Lengths
    ReadOnly Property BatchCount As Integer
        Get
            'The longest run among the tagged fields, counted as FileItem counts its names.
            Return FileItem.intGetBatchCount(Addresses & CC & BCC & Subject)
        End Get
    End Property

    ''' <summary>
    ''' Composes the email in Outlook and sends it. A body naming a registered Template is filled in
    ''' Word, starting Word into WApp when it is Nothing; the caller disposes it.
    ''' </summary>
    Sub CompileAndSend(ByRef WApp As WordApp, OApp As OutlookApp)
        Dim Mail As Outlook.MailItem = OApp.App.CreateItem(Outlook.OlItemType.olMailItem)
        Mail.To = ActOnTagsIn_String.Go(Addresses)
        Mail.CC = ActOnTagsIn_String.Go(CC)
        Mail.BCC = ActOnTagsIn_String.Go(BCC)
        Mail.Subject = ActOnTagsIn_String.Go(Subject)

        Dim FI As FileItem = FC.List.Find(Function(X) X.Title = Body AndAlso X.FClass = "Template")
        If FI Is Nothing Then
            Mail.Body = Body
        Else
            If WApp Is Nothing Then WApp = New WordApp(True, False) : Action.appWord = WApp.App
            Dim WTemplate As New WordTemplate(WApp.Open(FI.Location))
            WTemplate.Populate(FI.Title)
            Mail.HTMLBody = IO.File.ReadAllText(WTemplate.Save(FI, "HTML"), Text.Encoding.Default)
        End If

        'Each attachment is a registered file (its latest produced file) or a path.
        For Each strEntry As String In Split(Attachments, "|")
            If strEntry = "" Then Continue For
            FI = FC.List.Find(Function(X) X.Title = strEntry)
            Dim strPath As String = If(FI Is Nothing, strEntry, FI.FindMostRecentSaveName)
            Mail.Attachments.Add(strPath)
        Next

        Mail.Send()
    End Sub

End Class
