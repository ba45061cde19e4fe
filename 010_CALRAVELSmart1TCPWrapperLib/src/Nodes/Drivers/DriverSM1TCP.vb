' Driver that sends each task command's byte payload to a Smart1 unit over TCP through one shared
' cSM1TCP instance and hands the response back to the task. NetRequest resolves the configured
' host:port, copies the command's timeouts onto mSM1TCP, waits out the pause between requests,
' sends, and restarts that pause after a success. Failures are counted per resolved IP, and too
' many in a row trigger a reset command. Connect and Disconnect only change state flags, and
' simulation mode skips the network.
Imports System.Net
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Batia
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Tasks
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Metabase
Imports CALRAVEL.Vars
Imports CALRAVEL.Globals

Namespace Nodes.Drivers
Public Class DriverSM1TCP
    Inherits Driver
    Dim mSM1TCP As New cSM1TCP
    Dim _tmrBetweenRequests As New TimerTimeout
    Private _connected As Boolean = False
    Private _portInitialized As Boolean = False
    ''' <summary>
    ''' Holds the consecutive failure count for each IP string, and the entry is removed after a
    ''' success or after a reset, so a missing key means no failures are pending.
    ''' </summary>
    Private _failedResponseList As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
    Private Const FAILED_RESPONSE_MAX As Integer = 5
    ''' <summary>
    ''' In simulation mode nothing is sent and RtnArgs is left as it was; otherwise the response is
    ''' appended to RtnArgs or a CALRAVELException is thrown.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
        Dim tc As CALRAVEL.Tasks.TaskCommand = Nothing
        Dim ReqOK As Boolean

        Dim response As Byte() = Nothing

        If _Config.Simulating = False Then

            tc = args.Command
            tc.RtnArgs.Clear()
            Dim varNetConfig = tc.Var.Address.NetConfig
            Dim Timeouts As CALRAVEL.Nodes.Drivers.ProtocolConfigTimeouts = tc.ProtocolConfig.Timeouts

            ' The port address must have the form host:port, because without a colon addresses(1)
            ' does not exist and the Port assignment fails.
            Dim addresses = _Config.Port.Address.Split(":".ToCharArray())

            Dim ipAddr As IPAddress = Nothing
            ' A host name is resolved through DNS and its first address is used; a lookup error is
            ' rethrown as CALRAVEL_ERR_GENERIC, which NodeSM1TCP.TaskExecuted treats as a socket
            ' error.
            If Not IPAddress.TryParse(addresses(0), ipAddr) Then
                Try
                    Dim hostInfo As IPHostEntry = Dns.GetHostEntry(addresses(0))
                    If hostInfo.AddressList.Length > 0 Then
                        ipAddr = hostInfo.AddressList(0)
                    End If
                Catch ex As Exception
                    Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_GENERIC, ex.Message)
                End Try
            End If

            If ipAddr Is Nothing Then
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_GENERIC, $"HostName {addresses(0)} cannot be resolved")
            End If

            mSM1TCP.Address = ipAddr
            mSM1TCP.Port = addresses(1)
            ' The read timeout serves as both the connection timeout and the response timeout.
            mSM1TCP.TimeoutConn = Timeouts.ReadTimeoutMsecs
            mSM1TCP.TimeoutRisp = Timeouts.ReadTimeoutMsecs
            mSM1TCP.NumRetry = Timeouts.Retry
            mSM1TCP.Log = Log
            If Log Then
                mSM1TCP.FileLog = GlobalFunctions.GetAssemblyDirectory() & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
            End If

            ' Args(0) must hold a Byte array and Args(1), when present, a second one, since
            ' DirectCast throws on any other type.
            Dim cmdArgs = DirectCast(tc.Args(0), Byte())
            Dim cmdArgs2 As Byte() = Nothing
            If tc.Args.Count > 1 Then
                cmdArgs2 = DirectCast(tc.Args(1), Byte())
            End If

            ' Checks every millisecond until the pause started after the previous success runs
            ' out; Init arms it with 1 ms so the first request barely waits.
            While Not _tmrBetweenRequests.Timeout
                System.Threading.Thread.Sleep(1)
            End While


            ReqOK = mSM1TCP.SendCommand(cmdArgs, cmdArgs2, response)

            If ReqOK Then
                Me._errNumber = 0
                Me._errDescr = ""
                If _failedResponseList.ContainsKey(ipAddr.ToString) Then
                    _failedResponseList.Remove(ipAddr.ToString)
                End If
            Else
                Me._errNumber = CALRAVEL_ERR.CALRAVEL_ERR_CONNECTION_ERR
                Me._errDescr = CALRAVELException.ErrCodeMessage(CALRAVEL_ERR.CALRAVEL_ERR_CONNECTION_ERR)

                ' With FAILED_RESPONSE_MAX = 5, failures one to five only raise the count, while
                ' the sixth in a row makes it 6 > 5, sends the reset and drops the entry so
                ' counting starts over; the exception is thrown on every failure.
                If _failedResponseList.ContainsKey(ipAddr.ToString) Then
                    _failedResponseList(ipAddr.ToString) += 1
                Else
                    _failedResponseList.Add(ipAddr.ToString, 1)
                End If

                If _failedResponseList(ipAddr.ToString) > FAILED_RESPONSE_MAX Then
                    mSM1TCP.SendResetCommand()
                    _failedResponseList.Remove(ipAddr.ToString)
                End If
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_CONNECTION_ERR)
            End If

            tc.RtnArgs.Add(response)
            ' The pause is restarted only here, so a failed request does not delay the next one.
            _tmrBetweenRequests.Start(Timeouts.BetweenRequestsMsecs)
        End If
    End Sub
    ''' <summary>
    ''' Sets the state flags the same way in simulation and live mode and opens nothing; it returns
    ''' True unless setting the flags throws.
    ''' </summary>
    Public Overrides Function Connect() As Boolean

        Try
            If Me._Config.Simulating Then
                Me._portInitialized = True
                Me._connected = True
                Me._netWorking = False
                Return True
            End If

            If Not Me._portInitialized Then
                Me._portInitialized = True
            End If
            Me._connected = True
            Me._netWorking = False
            Return True
        Catch ex As Exception
            Me._errNumber = CALRAVEL_ERR.CALRAVEL_ERR_CANT_CONNECT
            Me._errDescr = ex.Message
            Me.Disconnect()
            Return False
        End Try
    End Function

    Public Overrides Sub Disconnect()
        Try
        Finally
            Me._portInitialized = False
            Me._netWorking = False
            Me._connected = False
        End Try
    End Sub

    Public Overrides Sub Init(TheParent As CALRAVEL.Nodes.Node, TheNetConfig As NetConfig)
        Me.InitBase(TheParent, TheNetConfig)

        ' Both default operations get a 1000 ms read timeout, three retries and no pause between
        ' requests.
        Dim Timeouts As CALRAVEL.Nodes.Drivers.ProtocolConfigTimeouts = _defaultShortOperation.Timeouts
        With Timeouts
            .ReadTimeoutMsecs = 1000
            .WriteTimeoutMsecs = -1
            .Retry = 3
            .WriteCompleteMsecs = 0
            .BetweenRequestsMsecs = 0
        End With

        Timeouts = _defaultLongOperation.Timeouts
        With Timeouts
            .ReadTimeoutMsecs = 1000
            .WriteTimeoutMsecs = -1
            .Retry = 3
            .WriteCompleteMsecs = 0
            .BetweenRequestsMsecs = 0
        End With

        _tmrBetweenRequests.Start(1)
    End Sub

    Protected Overrides Sub Terminate()
        Me.Disconnect()
    End Sub

End Class
End Namespace
