' Abstract base for simulated variables: a Var whose value SimGenerate produces, plus a phase
' offset shared with subclasses. The Simulator's loop calls SimGenerate on each SimVar monitored
' as VM_CHANGED, and SimPhase lets callers shift the generated waveform under a lock.
Imports System.Threading

Namespace Simulate.Vars
    Public MustInherit Class SimVar
        Inherits CALRAVEL.Vars.Var

#Region "Declare"
        ''' <summary>
        ''' Added to the sine argument in the subclasses' waveforms, so it shifts them by whole
        ''' radians.
        ''' </summary>
        Protected _phase As Integer = 0

        Private _oLock As New ReaderWriterLockSlim
#End Region

#Region "Properties"
        Public Property SimPhase As Integer
            Get
                _oLock.EnterReadLock()
                Try
                    SimPhase = _phase
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get

            Set(value As Integer)
                _oLock.EnterWriteLock()
                Try
                    _phase = value
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property
#End Region

#Region "Functions"
        ''' <summary>
        ''' In SimVarAnalog and SimVarDigital it returns True when it ran or was throttled, and
        ''' False after reporting an exception.
        ''' </summary>
        Public MustOverride Function SimGenerate() As Boolean

        Public Sub New(TheParent As Nodes.Devices.Device, TheVarAddress As CALRAVEL.Vars.VarAddress)
            MyBase.New(TheParent, TheVarAddress)
        End Sub
#End Region
    End Class
End Namespace
