''' <summary>
''' Decides which license and account ID the rest of the program sees, and reads the account ID from
''' the control panel's saved settings. GetLicense reports Paid on both of its branches.
''' GetAccountID returns a fixed ID in dev mode. It forces another fixed ID when the workbook's NIRA
''' setting is true, and stores that ID when settings exist. Otherwise it returns the stored ID, or
''' Nothing after an error box. GetAccountIDOld is an older path that prompts for a missing ID.
''' </summary>
Module Account_Settings_Interface

    Public Enum DocmoLicense
        Paid
        Free
    End Enum
    Public ReadOnly Property GetLicense As DocmoLicense
        Get
            Try
                Return DocmoLicense.Paid
            Catch ex As Exception
                Return DocmoLicense.Paid
            End Try
        End Get
    End Property

    Public ReadOnly Property GetAccountID() As String
        Get
            ' Dev mode returns before any settings access, so no error box can appear here even
            ' without the control panel.
            If isDevMode Then
                Return "Docmo"

            Else
                ' FindPropertyValue may yield Nothing, and If() then falls back to False, so only
                ' a true setting forces the fixed ID.
                If CBool(If(FindPropertyValue(wbEvrinix, "Settings", "NIRA"), False)) Then
                    Try
                        Evrinix_Control_Panel.MySettings.Default.Account_ID = "Harborview Mutual Trust"
                    Catch ex As Exception
                        'Settings file doesn't exist
                    End Try
                    Return "Harborview Mutual Trust"

                Else
                    Dim Account_ID As String = Nothing
                    Try
                        Account_ID = Evrinix_Control_Panel.MySettings.Default.Account_ID
                    Catch ex As Exception
                        ' The getter returns Nothing whichever button is pressed, so callers must
                        ' cope with a missing account ID.
                        MsgBox(Prompt:="Account settings are not accessible. Please confirm that Docmo Control Panel is installed.", Buttons:=MsgBoxStyle.Critical + MsgBoxStyle.OkCancel + MsgBoxStyle.Question, Title:="Docmo Authentication")
                        Return Nothing
                    End Try
                    ' Select Case True runs the first case that holds, and VB compares a string
                    ' with Nothing as if it were empty, so an empty stored ID also comes back as
                    ' Nothing.
                    Select Case True
                        Case Account_ID <> Nothing
                            Return Account_ID

                        Case Account_ID = Nothing
                            Return Nothing

                        Case Else
                            Throw New Exception("Account ID not set.")
                    End Select

                End If
            End If
        End Get
    End Property

    Public Property GetAccountIDOld() As String
        Get
            If isDevMode Then Return "Docmo"
            Dim Account_ID As String = Nothing
            Dim errorMessage As MsgBoxResult
            Try
                Account_ID = Evrinix_Control_Panel.MySettings.Default.Account_ID
            Catch ex As Exception
                ' After a failed read, Account_ID stays Nothing and the button pressed is kept in
                ' errorMessage.
                errorMessage = MsgBox(Prompt:="Account settings are not accessible. Please confirm that Docmo Control Panel is installed." & vbCr & vbCr & "Press OK to continue with the Free Trial license (limited Actions and features).  Cancel to abort.", Buttons:=MsgBoxStyle.Critical + MsgBoxStyle.OkCancel + MsgBoxStyle.Question, Title:="Docmo Authentication")
            End Try

            Select Case True
                Case Account_ID <> Nothing
                    Return Account_ID

                Case Account_ID = Nothing
                    MsgBox(Prompt:="Please set your Account ID." & vbCr & vbCr & "Navigate: Docmo Ribbon -> Settings (left side) -> Account tab", Buttons:=MsgBoxStyle.Information, Title:="Docmo")
                    Return Nothing

                Case errorMessage = MsgBoxResult.Ok
                    Evrinix_Control_Panel.MySettings.Default.Account_ID = "Docmo Free Trial"
                    Evrinix_Control_Panel.MySettings.Default.License_Free = True
                    Evrinix_Control_Panel.MySettings.Default.License_Paid = False
                    Return "Docmo Free Trial"

                Case Else
                    Throw New Exception("Account ID not set.")
            End Select

        End Get
        Set(value As String)

        End Set
    End Property


End Module
