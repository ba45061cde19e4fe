' Produces a throttled sine-wave sample for an analog simulated variable, with about one due call
' in a hundred reporting a connection error instead. The datalogger path applies when
' ValueBehaviour has the VVB_DATALOGGER flag and Datalogger.Enabled is set. On that path each
' sample is enqueued as a one-entry block, and once per DownloadInterval the var's current value
' or an error is pushed; otherwise the sample is set directly as the value. All output goes
' through the var's own iVarToDriver interface.
Imports System.Threading

Namespace Simulate.Vars
    Public Class SimVarAnalog
        Inherits SimVar

#Region "Declare"
        ''' <summary>
        ''' This var seen as iVarToDriver, set in the constructor; every value, error and block goes
        ''' through it.
        ''' </summary>
        Private _varToDriver As CALRAVEL.Vars.Internal.iVarToDriver

        ''' <summary>
        ''' Starting 30 minutes back makes the first call due at once unless Interval is 30 minutes
        ''' or more.
        ''' </summary>
        Private _lastDate As Date = Now.AddMinutes(-30)
        ''' <summary>
        ''' The first download push falls one DownloadInterval after construction.
        ''' </summary>
        Private _lastDown As Date = Now

        ''' <summary>
        ''' Sample counter; each step advances the sine by 1/20 radian, so the wave repeats about
        ''' every 126 samples.
        ''' </summary>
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

                ' Rnd is in [0,1), so Int(100*Rnd+1) runs from 1 to 100 and tempStatus from -1 to
                ' 98. After clamping it is -1 only when Rnd < 0.01, about one call in a hundred.
                tempStatus = Int((100 * Rnd()) + 1) - 2
                If tempStatus > 0 Then tempStatus = 0

                If (ValueBehaviour And CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_DATALOGGER) = CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_DATALOGGER AndAlso Datalogger.Enabled Then
                    Dim b As New StruttureDati.Datalogger.DLBlock(Now, tempFloat)
                    b.Enqueue(New StruttureDati.Datalogger.DLEntry(Now, tempFloat))

                    _varToDriver.EnqueueDataLoggerBlock(b)

                    ' Sets the var's current Value, not the new sample, or the simulated error.
                    ' _lastDown advances by exactly one interval.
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

                ' Keeps a steady cadence. With Interval 5 and _lastDate at t=0, a call at t=6
                ' moves it to t=5, but a call at t=12 is two intervals late and resets it to t=12.
                ' The first call, 30 minutes back, also takes the reset.
                If Now >= _lastDate.AddSeconds(Interval * 2) Then
                    _lastDate = Now
                Else
                    _lastDate = _lastDate.AddSeconds(Interval)
                End If

                SimGenerate = True
            Catch ex As Exception
                ' The exception is reported as the var's value, wrapped in a CALRAVELException.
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
