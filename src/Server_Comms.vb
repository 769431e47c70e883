' Talks to the MySQL server through three stored procedures that share one connection string:
' Authenticate, LogProduction and LogActivity. Authenticate2021 fills the Global_Assets fields
' IsAuthenticated, AuthID, AuthLicense and AuthToken. LogProduction2021 sends AuthID and checks
' AuthLicense, and LogActivity sends both, so they expect Authenticate2021 to have run first.
' UserDetails gathers the user name, machine name and IPv4 address sent with a call. Refusals
' reach the caller as a plain Exception carrying the server's message, while other logging
' failures are dropped, with a message box shown only in dev mode.
Imports MySql.Data.MySqlClient
Imports System.Text.RegularExpressions
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Deployment.Application

Imports Evrinix_Shared.Shared_Utilities
Imports Evrinix_Shared.Account
Imports Evrinix_Shared.Account.Authentication

Module Server_Comms
    ''' <summary>
    ''' All three procedures open a fresh connection from this string, one per call, and none keeps
    ''' a connection open between calls.
    ''' </summary>
    Private strConnEvrinix_DataCath As String = String.Join(";", New String() {
                                "Server=db.example",
                                "Database=evrinix",
                                "Uid=clientservice",
                                "Pwd=YOUR_DB_PASSWORD"})

    ''' <summary>
    ''' Asks the Authenticate procedure whether this account and device may work. On success it
    ''' sets IsAuthenticated, AuthID, AuthLicense and AuthToken; a refusal, or a server that can't
    ''' be reached, reaches the caller as an Exception with the message to show.
    ''' </summary>
    Public Sub Authenticate2021()
        ' The Boolean passed in is not read by the constructor, so every call gathers the same
        ' details; a failed host lookup throws here, before any connection is opened.
        Dim UD As New UserDetails(True)
        Dim strAccountID As String = Account_Settings_Interface.GetAccountID
        ' Cleared before anything can throw, so a refusal, a network error or a bad licence leaves
        ' the flag False.
        Global_Assets.IsAuthenticated = False

        ' The Using block disposes the connection and command on every path, including the Throw
        ' below.
        Using connDataCath As New MySqlConnection(strConnEvrinix_DataCath),
              cmdDataCath As New MySqlCommand("Authenticate", connDataCath)
            cmdDataCath.CommandType = CommandType.StoredProcedure

            cmdDataCath.Parameters.AddWithValue("@inAccountID", strAccountID)
            cmdDataCath.Parameters.Add("@inDeviceName", MySqlDbType.TinyText).Value = UD.DeviceName
            cmdDataCath.Parameters.Add("@inUserName", MySqlDbType.TinyText).Value = UD.UserName
            cmdDataCath.Parameters.AddWithValue("@inIPv4", UD.IPv4)
            cmdDataCath.Parameters.Add("@inDateTime", MySqlDbType.DateTime).Value = DateTime.Now

            ' All four outputs are declared before ExecuteNonQuery, so the driver can fill their
            ' Value from the procedure's OUT parameters.
            cmdDataCath.Parameters.Add("@outAuthID", MySqlDbType.Int32).Direction = ParameterDirection.Output
            cmdDataCath.Parameters.Add("@outLicense", MySqlDbType.TinyText).Direction = ParameterDirection.Output
            cmdDataCath.Parameters.Add("@outAuthToken", MySqlDbType.TinyText).Direction = ParameterDirection.Output
            cmdDataCath.Parameters.Add("@outAuthMessage", MySqlDbType.TinyText).Direction = ParameterDirection.Output

            connDataCath.Open()
            cmdDataCath.ExecuteNonQuery()

            ' A NULL output comes back as DBNull; it maps to 0 for the ID and to Nothing for the
            ' strings, which the refusal test below treats as missing.
            Dim outAuthID As Integer = If(IsDBNull(cmdDataCath.Parameters("@outAuthID").Value), 0, cmdDataCath.Parameters("@outAuthID").Value)
            Dim outLicense As String = If(IsDBNull(cmdDataCath.Parameters("@outLicense").Value), Nothing, cmdDataCath.Parameters("@outLicense").Value)
            Dim outAuthToken As String = If(IsDBNull(cmdDataCath.Parameters("@outAuthToken").Value), Nothing, cmdDataCath.Parameters("@outAuthToken").Value)
            Dim outAuthMessage As String = If(IsDBNull(cmdDataCath.Parameters("@outAuthMessage").Value), Nothing, cmdDataCath.Parameters("@outAuthMessage").Value)

            ' As in LogProduction2021: a message containing "fail", or no ID, token or licence, is a refusal.
            If (outAuthMessage IsNot Nothing AndAlso outAuthMessage.ToLower.Contains("fail")) _
                OrElse outAuthID < 1 OrElse outAuthToken Is Nothing OrElse outLicense Is Nothing Then
                ' With no message from the server, the caller sees the fixed text given here.
                Throw New Exception(If(outAuthMessage, "Authentication failed."))
            End If

            Global_Assets.AuthID = outAuthID
            ' Parsed case-insensitively against the DocmoLicense names; text that matches no
            ' member throws, and IsAuthenticated stays False because it is set only after this
            ' line.
            Global_Assets.AuthLicense = [Enum].Parse(GetType(Account_Settings_Interface.DocmoLicense), outLicense, True)
            Global_Assets.AuthToken = outAuthToken
            Global_Assets.IsAuthenticated = True
        End Using
    End Sub

    Public Sub LogProduction2021(Filename As String, ActionCount As Integer, BatchCount As Integer)
        Dim UD As New UserDetails(False)
        Dim strAccountID As String = Account_Settings_Interface.GetAccountID

        Try

            '================## DATA CATH ##================
            Dim connDataCath As New MySqlConnection(strConnEvrinix_DataCath)
            ' Unlike Authenticate2021, no Using block is used, so Close and Dispose run only when
            ' no exception is thrown.
            Dim cmdDataCath As New MySqlCommand("LogProduction", connDataCath)
            cmdDataCath.CommandType = CommandType.StoredProcedure

            cmdDataCath.Parameters.AddWithValue("@inAuthID", Global_Assets.AuthID)
            ' Keeps the last 70 characters, the end of a long path where the file name sits; a
            ' 100-character path loses its first 30.
            cmdDataCath.Parameters.Add("@inFilename", MySqlDbType.TinyText).Value = Right(Filename, 70)
            ' Int24 is a signed 24-bit MySQL type, so counts range from -8388608 to 8388607.
            cmdDataCath.Parameters.Add("@inActionCount", MySqlDbType.Int24).Value = ActionCount
            cmdDataCath.Parameters.Add("@inBatchCount", MySqlDbType.Int24).Value = BatchCount
            cmdDataCath.Parameters.Add("@inDateTime", MySqlDbType.DateTime).Value = DateTime.Now

            cmdDataCath.Parameters.Add("@outLogToken", MySqlDbType.TinyText)
            cmdDataCath.Parameters("@outLogToken").Direction = ParameterDirection.Output
            cmdDataCath.Parameters.Add("@outLogMessage", MySqlDbType.TinyText)
            cmdDataCath.Parameters("@outLogMessage").Direction = ParameterDirection.Output

            connDataCath.Open()
            cmdDataCath.ExecuteNonQuery()

            Dim outLogMessage As String = If(IsDBNull(cmdDataCath.Parameters("@outLogMessage").Value), Nothing, cmdDataCath.Parameters("@outLogMessage").Value)
            Dim outLogToken As String = If(IsDBNull(cmdDataCath.Parameters("@outLogToken").Value), Nothing, cmdDataCath.Parameters("@outLogToken").Value)

            ' Or evaluates both sides. Convert.ToInt32(Nothing) gives 0, so a missing token counts
            ' as a refusal, while a token that is not a number throws FormatException and falls to
            ' the last Catch.
            If (outLogMessage IsNot Nothing AndAlso outLogMessage.ToLower.Contains("fail")) Or Convert.ToInt32(outLogToken) < 1 Then
                Throw New UnauthorizedAccessException(outLogMessage)
            ElseIf Global_Assets.AuthLicense = Account_Settings_Interface.DocmoLicense.Free _
                AndAlso Convert.ToInt32(outLogToken) > 100 Then
                ' Example: on a Free licence a returned token of "101" throws here, while "100"
                ' passes.
                Throw New ArithmeticException("Free production exhausted.")
            End If

            connDataCath.Close()

            connDataCath.Dispose()
            cmdDataCath.Dispose()

        Catch ex As UnauthorizedAccessException
            ' Both expected refusals are rethrown as a plain Exception with only the message, so
            ' the caller cannot tell them apart by type.
            Throw New Exception(ex.Message)
        Catch ex As ArithmeticException
            Throw New Exception(ex.Message)
        Catch ex As Exception
            ' Any other failure, connection errors included, is swallowed, and production goes on
            ' unlogged.
            If Global_Assets.isDevMode Then MsgBox("production log error " & ex.Message)
        End Try

    End Sub

    Public Sub LogActivity(Description As String, Note As String)
        Dim UD As New UserDetails(False)
        Dim strAccountID As String = Account_Settings_Interface.GetAccountID

        If strAccountID Is Nothing Then strAccountID = "Account ID not set."

        Try
            '================## DATA CATH ##================
            Dim connDataCath As New MySqlConnection(strConnEvrinix_DataCath)
            Dim cmdDataCath As New MySqlCommand("LogActivity", connDataCath)
            cmdDataCath.CommandType = CommandType.StoredProcedure

            ' Left caps each text at 100 characters and gives an empty string for Nothing.
            cmdDataCath.Parameters.Add("@inDescription", MySqlDbType.TinyText).Value = Left(Description, 100)
            cmdDataCath.Parameters.Add("@inNote", MySqlDbType.TinyText).Value = Left(Note, 100)
            cmdDataCath.Parameters.Add("@inDateTime", MySqlDbType.DateTime).Value = DateTime.Now
            cmdDataCath.Parameters.Add("@inDeviceName", MySqlDbType.TinyText).Value = UD.DeviceName
            cmdDataCath.Parameters.Add("@inUserName", MySqlDbType.TinyText).Value = UD.UserName
            cmdDataCath.Parameters.AddWithValue("@inIPv4", UD.IPv4)
            ' Sends the enum member's name, not its number.
            cmdDataCath.Parameters.AddWithValue("@inLicense", Global_Assets.AuthLicense.ToString)
            cmdDataCath.Parameters.AddWithValue("@inAuthID", Global_Assets.AuthID)

            connDataCath.Open()
            cmdDataCath.ExecuteNonQuery()
            connDataCath.Close()

            '================## Dispose and dump ##================
            connDataCath.Dispose()
            cmdDataCath.Dispose()

        Catch ex As Exception
            ' Logging never stops the caller: every failure inside the Try ends here.
            If Global_Assets.isDevMode Then MsgBox("activity log error " & ex.Message)
        End Try

    End Sub

    Private Class UserDetails
        Public Property UserName As String
        Public Property DeviceName As String
        Public Property OSVersion As String
        Public Property OfficeVersion As String
        Public Property IPv4 As String
        Public Property PhysAddress As String = Nothing

        Public Sub New(boolAuthenticate As Boolean)
            ' Every character other than a letter, digit, hyphen or slash becomes an underscore,
            ' so "a b.c" is sent as "a_b_c".
            UserName = Regex.Replace(Environment.UserName, "[^A-Za-z0-9\-/]", "_")
            DeviceName = Environment.MachineName
            ' Takes the first address the host name resolves to and maps it to IPv4 form; a host
            ' with no addresses makes ElementAt throw.
            IPv4 = Dns.GetHostAddresses(DeviceName).ElementAt(0).MapToIPv4().ToString()
        End Sub
    End Class

End Module
