' Generates values for a digital simulated variable with the logic of SimVarAnalog. The datalogger
' path is chosen by the address's VarConfig.DataloggerSupported, not by a ValueBehaviour flag.
' SimGenerate is driven by the Simulator loop and writes through the var's own iVarToDriver
' interface.
Imports System.Threading
Imports StruttureDati

Namespace Simulate.Vars
    ''' <summary>
    ''' Same throttle, waveform and error rate as SimVarAnalog. Values go out as datalogger
    ''' blocks when the datalogger is supported and enabled, else as the var's value.
    ''' </summary>
    Public Class SimVarDigital
        Inherits SimVar

#Region "Declare"
        ''' <summary>
        ''' This var as iVarToDriver, assigned in the constructor; all values, errors and datalogger
        ''' blocks go out through it.
        ''' </summary>
        Private _varToDriver As CALRAVEL.Vars.Internal.iVarToDriver

        ''' <summary>
        ''' Thirty minutes back, so the first call is due unless Interval is 30 minutes or more.
        ''' </summary>
        Private _lastDate As Date = Now.AddMinutes(-30)
        Private _lastDown As Date = Now
        Private _lastMemoryLocation As Long = 0

        Private _tempInt As Integer = 0

        Private _oLock As New ReaderWriterLockSlim
#End Region

#Region "Functions"
        Public Overrides Function SimGenerate() As Boolean
            Try
                'aggiorna i valori solo ogni xxxx secondi
                If Now < _lastDate.AddSeconds(Interval) Then
                    SimGenerate = True
                    Exit Function
                End If

                'generazione dato
                Dim tempFloat As Single = FormatNumber(Math.Sin((_tempInt / 20) + _phase) * 15, 2)
                _tempInt += 1
                Dim tempStatus As Integer

                Randomize(Now.Millisecond)

                ' tempStatus ends as -1 only when Int(100*Rnd+1) is 1, that is when Rnd < 0.01, so
                ' about one due call in a hundred simulates a connection error.
                tempStatus = Int((100 * Rnd()) + 1) - 2
                If tempStatus > 0 Then tempStatus = 0

                ' With datalogging, each sample becomes a one-entry block stamped now.
                If Address.VarConfig.DataloggerSupported AndAlso Datalogger.Enabled Then
                    Dim b As New StruttureDati.Datalogger.DLBlock(Now, tempFloat)
                    b.Enqueue(New StruttureDati.Datalogger.DLEntry(Now, tempFloat))

                    _varToDriver.EnqueueDataLoggerBlock(b)

                    ' Once per DownloadInterval, counted from construction, the current Value or
                    ' the error is pushed; _lastDown then moves one interval on.
                    If Now >= _lastDown.AddSeconds(Datalogger.DownloadInterval) Then
                        If tempStatus < 0 Then
                            _varToDriver.SetVarValueEx(New Exceptions.CALRAVELException(Exceptions.CALRAVEL_ERR.ERR_DRIVER_CONNECTION))
                        Else
                            _varToDriver.SetVarValueEx(Value)
                        End If

                        _lastDown = _lastDown.AddSeconds(Datalogger.DownloadInterval)
                    End If
                Else
                    If tempStatus < 0 Then
                        _varToDriver.SetVarValueEx(New Exceptions.CALRAVELException(Exceptions.CALRAVEL_ERR.ERR_DRIVER_CONNECTION))
                    Else
                        _varToDriver.SetVarValueEx(tempFloat)
                    End If
                End If


                ' A call more than two intervals late resets the schedule to now, while a punctual
                ' call advances it one interval: Interval 5, _lastDate t=0, call at t=7 gives t=5.
                If Now >= _lastDate.AddSeconds(Interval * 2) Then
                    _lastDate = Now
                Else
                    _lastDate = _lastDate.AddSeconds(Interval)
                End If

                SimGenerate = True
            Catch ex As Exception
                ' Failures become the var's value as a CALRAVELException, and the call returns
                ' False.
                _varToDriver.SetVarValueEx(New Exceptions.CALRAVELException(ex))
                SimGenerate = False
            End Try

        End Function

        Public Sub New(TheParent As Nodes.Devices.Device, TheVarAddress As CALRAVEL.Vars.VarAddress)
            MyBase.New(TheParent, TheVarAddress)

            _varToDriver = Me
        End Sub
#End Region
    End Class
End Namespace
