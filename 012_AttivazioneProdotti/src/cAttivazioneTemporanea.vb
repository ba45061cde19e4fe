' Watches a trial period after an install time. Start asks ucAttivazioneTemporanea.ControllaProva
' for the days left. While the trial is valid, it arms a one-second Threading.Timer whose ticks
' raise ExpirationCountdown once at each of the 15, 5 and 1 day marks. When the check fails, it
' raises Scaduto. InstallTime must be set before Start. Timer events arrive on thread-pool
' threads.
Imports System.Threading

Public Class cAttivazioneTemporanea
    Private mInstallTime As Date
    Private mSoftwareKey As String

    Private m15Exp As Boolean = False
    Private m5Exp As Boolean = False
    Private m1Exp As Boolean = False

    Private mTimer1 As Threading.Timer

    Public Event Scaduto()
    Public Event Attiva()
    Public Event ExpirationCountdown(Days As Integer)

    Public Property InstallTime() As Date
        Get
            InstallTime = mInstallTime
        End Get
        Set(value As Date)
            mInstallTime = value
        End Set
    End Property

    Public Property SoftwareKey() As String
        Get
            SoftwareKey = mSoftwareKey
        End Get
        Set(value As String)
            mSoftwareKey = value
        End Set
    End Property

    Public Sub Start()
        Dim DaysLeft As Integer
        If ucAttivazioneTemporanea.ControllaProva(mInstallTime, DaysLeft) Then
            ' A mark is armed only if still ahead. Starting with 10 days left arms 5 and 1, so 15
            ' is never raised.
            If DaysLeft > 15 Then m15Exp = True
            If DaysLeft > 5 Then m5Exp = True
            If DaysLeft > 1 Then m1Exp = True
            Dim timerstate As New Object()
            ' A dueTime of 0 runs the first check immediately, then once every 1000 ms.
            mTimer1 = New Threading.Timer(New TimerCallback(AddressOf TimerTick), timerstate, 0, 1000)
        Else
            If mTimer1 IsNot Nothing Then mTimer1.Dispose()
            RaiseEvent Scaduto()
        End If
    End Sub

    Public Sub MyStop()
        mTimer1.Dispose()
    End Sub

    Private Sub TimerTick(state As Object)
        ControllaAttivazione()
    End Sub

    Private Sub ControllaAttivazione()
        Dim DaysLeft As Integer
        If ucAttivazioneTemporanea.ControllaProva(mInstallTime, DaysLeft) Then
            If m15Exp AndAlso DaysLeft <= 15 Then
                m15Exp = False
                RaiseEvent ExpirationCountdown(15)
            End If
            If m5Exp AndAlso DaysLeft <= 5 Then
                m5Exp = False
                RaiseEvent ExpirationCountdown(5)
            End If
            If m1Exp AndAlso DaysLeft <= 1 Then
                m1Exp = False
                RaiseEvent ExpirationCountdown(1)
            End If
        Else
            ' Disposing the timer stops further ticks, so Scaduto is raised once from this path.
            mTimer1.Dispose()
            RaiseEvent Scaduto()
        End If
    End Sub

End Class
