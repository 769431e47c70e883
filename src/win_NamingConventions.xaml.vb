' Dialog for editing a naming convention string that mixes plain text with <TagID> tags, showing a
' live preview as the user types. The constructor binds the window to itself and queues a fill of
' the tag list from an ActionCatalog. Picking a tag inserts it at the caret, and each text change
' re-renders the preview through ActOnTagsIn_String.Go. After OK, the caller reads the result from
' NamingConvention.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class win_NamingConventions
#Region "Portable Code - for copying between projects"
	Implements INotifyPropertyChanged
	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
	Public ReadOnly Property uc_ActualWidthDoubled As Double
		Get
			' Depends only on width, for example an ActualWidth of 400 gives 740.
			Return Me.ActualWidth * 2 - 60
		End Get
	End Property
	Public ReadOnly Property Half_ActualHeight As Double
		Get
			Return Me.ActualHeight / 2
		End Get
	End Property
	Public ReadOnly Property Half_ActualWidth As Double
		Get
			Return Me.ActualWidth / 2
		End Get
	End Property

	''' <summary>
	''' Bindings to these computed sizes only refresh when notified, and the doubled width is raised
	''' only when width actually changed.
	''' </summary>
	Private Sub win_NamingConventions_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualWidth"))
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Half_ActualHeight"))
		If e.WidthChanged Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("uc_ActualWidthDoubled"))
		End If
	End Sub
#End Region

	''' <summary>
	''' Get the naming convention specified by the user (once it's been confirmed via clicking 'OK')
	''' </summary>
	Public ReadOnly Property NamingConvention As String
		Get
			Return txtNamingConv.Text
		End Get
	End Property


#Region "Tag List Box objects"
	Private Property lstActions As New ObservableCollection(Of Action)
	''' <summary>
	''' Relies on lstActions being initialized first, since it is declared above, and items added to
	''' lstActions later show through this view.
	''' </summary>
	Public Property viewActions As New ListCollectionView(lstActions)
#End Region

	Public Sub New(boolIsFile As Boolean, strStartingNamingConvention As String)
		Global_Assets.AC = New ActionCatalog(True)
		Me.InitializeComponent()
		If boolIsFile Then
			Me.btnLocateDirectory.Visibility = Windows.Visibility.Collapsed
			Me.Title = "Naming Convention (File)"
		Else
			Me.Title = "Naming Convention (Folder)"
		End If

		' Lets XAML bindings resolve against this window's own properties, such as viewActions and
		' the half sizes.
		Me.DataContext = Me
		' Queued on the dispatcher, so the tag list fills after the constructor returns.
		Me.Dispatcher.InvokeAsync(AddressOf UpdateListOfActions)

		' Set txtbNamingConvention to the current folder's naming convention
		Me.txtNamingConv.Text = strStartingNamingConvention

		Me.txtNamingConv.Focus()

	End Sub

	'-----Import 'Locate Directory' button-----
	Private Sub btnLocateDirectory_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnLocateDirectory.Click
		' Accept either a file or folder path (tags can only return one or the other if relevant, not both)
		Dim ofdLocateDir As New System.Windows.Forms.OpenFileDialog
		' A placeholder file name with path checks off lets the user browse into a folder and
		' click Open without choosing a file.
		With ofdLocateDir
			.CheckFileExists = False
			.CheckPathExists = False
			.ValidateNames = False
			.FileName = "Active Folder"
			.Filter = "Directories|#"
		End With
		ofdLocateDir.ShowDialog()
		' GetDirectoryName strips the placeholder, so C:\Photos\Active Folder becomes C:\Photos,
		' while a cancelled dialog leaves only "Active Folder", which yields "".
		Dim strOutput As String = ofdLocateDir.FileName

		' Input variable has been set (need to test if is empty or not)
		strOutput = Path.GetDirectoryName(strOutput)


		With Me.txtNamingConv
			If Not strOutput = "" Then .Text = strOutput
		End With

	End Sub


#Region "Insert Tag"
	Private Sub btnAddTag_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnAddTag.Click
		InsertTag()
	End Sub

	Private Sub lbTags_MouseDoubleClick(sender As Object, e As Windows.Input.MouseButtonEventArgs) Handles lbTags.MouseDoubleClick
		InsertTag()
	End Sub

	Private Sub InsertTag()
		If Not (Me.lbTags.SelectedIndex = -1) Then
			With Me.txtNamingConv
				' Replaces any selected text, or inserts at the caret, so a TagID X becomes "<X>".
				.SelectedText = "<" & DirectCast(Me.lbTags.SelectedItem, Action).TagID & ">"
				' Collapses the caret to the end of the inserted tag, so repeated inserts follow
				' one another in order.
				.Select(.SelectionStart + .SelectionLength, 0)
				.Focus()
			End With
		Else
			MsgBox("Select which tag you'd like to insert.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "No Tag Selected")
		End If
	End Sub

	Private Sub txtNamingConv_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtNamingConv.TextChanged
		With Me.tbNamingConv
			Try
				' Any exception from parsing the tags shows the message instead of a preview.
				.Text = ActOnTagsIn_String.Go(Me.txtNamingConv.Text, False)
			Catch ex As Exception
				.Text = "Invalid use of <> tags."
			End Try
		End With
	End Sub

#End Region


	Private Sub btnOK_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnOK.Click
		' DialogResult True tells the ShowDialog caller that the text was confirmed, and it can
		' then read NamingConvention.
		Me.DialogResult = True
		Me.Hide()
	End Sub

	Private Sub btnCancel_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btnCancel.Click
		' Closing without setting DialogResult makes ShowDialog return False.
		Me.Close()
	End Sub

	Private Sub UpdateListOfActions()
		' Clearing first keeps a repeated call from duplicating entries.
		lstActions.Clear()
		Dim objAC As New ActionCatalog(True)
		For Each a As Action In objAC.List
			lstActions.Add(a)
		Next
	End Sub
End Class
