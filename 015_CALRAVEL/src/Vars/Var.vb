' Represents one variable of a device. Drivers push results through the iVarToDriver setters,
' which take the write lock to store a value or a CALRAVELException, stamp the time and, in
' VM_CHANGED monitoring, re-arm a polling timer and a value-acquired timer. Pollers then query
' PolledValueIsOld and PolledValueAcquired to decide when to read, and Read or Write hand the
' request to the parent Device. Changes to monitoring mode or interval are reported to the parent
' through VarChanged and passed on to added variables. VarAddress holds the identifying strings
' and rebuilds the full addresses when its ordinary setters run; the WOSFA setters skip that
' rebuild.
Imports System.Threading
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Globals
Imports ZabutLegacy.Calcara
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Exceptions

Namespace Vars
    ''' <summary>
    ''' Object wrutten to be used by class users.
    ''' This is the base 'driver friend' part of the Var class.
    ''' Leaf classes are not allowed to expose additional methods when interfacing with Node or Device object
    ''' Leaf classes are not allowed to raise events at driver's level 
    ''' Leaf classes are not allowed to send requests to nodes/Devices directly; a Var ojects is not allowed to access nodes, not even Devices object
    ''' Calculations are allowed, however, in Var leaf classe
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Var
        Implements iVarToDriver
#Region "External needed variable"
        ''' <summary>
        ''' Replaced in the constructor by the address's FullFriendlyAddress; ValueInfo and the
        ''' debug timeout messages use it.
        ''' </summary>
        Private _name As String = String.Empty
        Private _parent As CALRAVEL.Nodes.Devices.Device
        ''' <summary>
        ''' VarAddress is a structure, so the Address property hands out a copy. In-place edits must
        ''' go through this field, as the constructor, SetDeviceAddress and ChangeVariableAddress
        ''' do.
        ''' </summary>
        Private _address As VarAddress
        Private _protConfig As ProtocolConfig
        Private _hasSubvariables As Boolean
        ''' <summary>
        ''' Keyed by SubVariable.FullAddress; AddSubVariable fills it.
        ''' </summary>
        Private _subVarsList As SortedList(Of String, SubVariable) = New SortedList(Of String, SubVariable)
        Private _hasAddedVariables As Boolean = False
        Private _addedVarsList As New List(Of Var)
        ''' <summary>
        ''' Created only when VarConfig.DataloggerSupported is true, otherwise Nothing, so every
        ''' member that dereferences it needs a datalogger-capable var.
        ''' </summary>
        Private _datalogger As CALRAVEL.Vars.Datalogger.Datalogger

#End Region
#Region "Variable values"
        Private _value As Object
        Private _timeStamp As DateTime
        ''' <summary>
        ''' Expected time of the next value, and the centre of the tolerance window. It moves
        ''' forward by any extra delay seconds and is re-based by AdjustedInterval.
        ''' </summary>
        Private _nextTimeStamp As DateTime
        ''' <summary>
        ''' Only consulted in VM_INT mode. In other modes, _forcePolledValueIsOld makes the value
        ''' read as old until the next value arrives, because SetPollingTimeUnlocked clears it.
        ''' </summary>
        Private _polledValueIsOld As Boolean
        Private _forcePolledValueIsOld As Boolean
        ''' <summary>
        ''' When true, PolledValueAcquired never reports a polling timeout; it returns True only
        ''' when the acquired timer itself times out.
        ''' </summary>
        Private _onlyAcquireByForce As Boolean
        ''' <summary>
        ''' With the default 10 s interval this gives a tolerance of 10 × 60 / 100 = 6 s on each
        ''' side of _nextTimeStamp.
        ''' </summary>
        Private Const _defTolleranceIntervalPercent As Int16 = 60
        Private _tolleranceIntervalPercent As Int16
        Private _tolleranceInterval As Double
        Private Const _def_Interval As Double = 10
        Private _interval As Double
        ''' <summary>
        ''' Its Timeout makes GetPolledValueIsOld report an old value outside VM_INT mode. Start
        ''' values passed to it are the interval in seconds multiplied by 1000.
        ''' </summary>
        Private _tmrPolling As New ZabutLegacy.Calcara.TimerTimeout
        ''' <summary>
        ''' When this times out, PolledValueAcquired returns True once and disables it.
        ''' </summary>
        Private _tmrPollValueAcquired As New ZabutLegacy.Calcara.TimerTimeout
        ''' <summary>
        ''' Makes the timeout branch of PolledValueAcquired fire only once, until the acquired timer
        ''' next times out and resets it.
        ''' </summary>
        Private _pollTimeoutWasNotified As Boolean = False
        Private _readRequested As Boolean
        Private _valueIsValid As Boolean
        Private _ex As CALRAVELException = Nothing   'var value is not valid if exception is present
        ''' <summary>
        ''' A new var is readable but not writeable until SetVarValueBehaviour adds the write flag.
        ''' </summary>
        Private _valueBehaviour As VAR_VALUE_BEHAVIOUR = VAR_VALUE_BEHAVIOUR.VVB_READ
        Private _genericParameters As New VarGenericParameters
        Private _locked As Boolean
        Private _varMon As VAR_MON
        ''' <summary>
        ''' A ReaderWriterLockSlim created this way does not allow recursion. The *Unlocked helpers
        ''' therefore take no lock and must only run inside a caller's write lock, and code holding
        ''' the lock must not call members that lock again.
        ''' </summary>
        Private _oLock As New ReaderWriterLockSlim   'lock access to Var object
#End Region
#Region "Driver routines"
        ''' <summary>
        ''' These three properties read and write straight through to _datalogger, so they need a
        ''' var whose config supports a datalogger.
        ''' </summary>
        Protected Property DLLastStartLoggingDateTime As Date Implements iVarToDriver.DLLastStartLoggingDateTime
            Get
                Return _datalogger.LastStartLoggingDateTime
            End Get
            Set(value As Date)
                _datalogger.LastStartLoggingDateTime = value
            End Set
        End Property
        Protected Property DLLastEEPROMIndex As Integer Implements iVarToDriver.DLLastEEPROMIndex
            Get
                Return _datalogger.LastEEPROMIndex
            End Get
            Set(value As Integer)
                _datalogger.LastEEPROMIndex = value
            End Set
        End Property
        Protected Property DLLastNextEventTime As String Implements iVarToDriver.DLLastNextEventTime
            Get
                Return _datalogger.LastNextEventTime
            End Get
            Set(value As String)
                _datalogger.LastNextEventTime = value
            End Set
        End Property
        ''' <summary>
        ''' Read and Write test the bit flags stored here; assignment takes no lock.
        ''' </summary>
        Public Sub SetVarValueBehaviour(ope As VAR_VALUE_BEHAVIOUR) Implements iVarToDriver.SetVarValueBehaviour
            _valueBehaviour = ope
        End Sub
        Public Sub SetVarGenericParameters(gp As VarGenericParameters) Implements iVarToDriver.SetVarGenericParameters
            _genericParameters = gp
        End Sub
        ''' <summary>
        ''' Keeps the previous _value but records the exception, so ValueIsValid becomes false. The
        ''' timers are still re-armed, so a failed read counts as a completed poll.
        ''' </summary>
        Protected Sub SetVarValueEx(ByVal cex As CALRAVELException) Implements iVarToDriver.SetVarValueEx
            _oLock.EnterWriteLock()
            Try
                SetExceptionUnlocked(cex)
                SetPollingTimeUnlocked()
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Sub
        ''' <summary>
        ''' Stores the value, clears any earlier exception so the value is valid again, then re-arms
        ''' the timers along the normal path.
        ''' </summary>
        Protected Sub SetVarValueEx(ByVal value As Object) Implements iVarToDriver.SetVarValueEx
            _oLock.EnterWriteLock()
            Try
                _value = value
                SetExceptionUnlocked(Nothing)
                SetPollingTimeUnlocked()
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Sub
        ''' <summary>
        ''' A Nothing value keeps the old _value and passes ForceAcquire = False, so only the
        ''' polling timer restarts. In both cases the forced path restarts it from a full interval,
        ''' whatever the tolerance window says.
        ''' </summary>
        Protected Sub SetVarValueExByForce(ByVal value As Object) Implements iVarToDriver.SetVarValueExByForce
            _oLock.EnterWriteLock()
            Try
                Dim asf As Boolean = True
                If value Is Nothing Then
                    asf = False
                Else
                    _value = value
                End If
                SetExceptionUnlocked(Nothing)
                SetPollingTimeUnlockedByForce(asf)
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Sub
        ''' <summary>
        ''' Secs is added to _nextTimeStamp, which delays the expected time of the next value by
        ''' that many seconds.
        ''' </summary>
        Protected Sub SetVarValueExWithDelay(ByVal value As Object, ByVal Secs As Integer) Implements iVarToDriver.SetVarValueExWithDelay
            _oLock.EnterWriteLock()
            Try
                _value = value
                SetExceptionUnlocked(Nothing)
                SetPollingTimeUnlocked(Secs)
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Sub
        ''' <summary>
        ''' ResetInitTime = True lets the timers restart even when this value arrives outside the
        ''' tolerance window.
        ''' </summary>
        Protected Sub SetVarValueExWithDelay(ByVal value As Object, ByVal Secs As Integer, ByVal ResetInitTime As Boolean) Implements iVarToDriver.SetVarValueExWithDelay
            _oLock.EnterWriteLock()
            Try
                _value = value
                SetExceptionUnlocked(Nothing)
                SetPollingTimeUnlocked(Secs, ResetInitTime, False, False)
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Sub
        Private Sub SetPollingTimeUnlocked()
            SetPollingTimeUnlocked(0, False, False, False)
        End Sub
        Private Sub SetPollingTimeUnlockedByForce(ByVal ForceAcquire As Boolean)
            SetPollingTimeUnlocked(0, False, True, ForceAcquire)
        End Sub
        Private Sub SetPollingTimeUnlocked(ByVal iSecs As Integer)
            SetPollingTimeUnlocked(iSecs, False, False, False)
        End Sub
        ''' <summary>
        ''' Shared core of all value setters; the caller must hold the write lock. It stamps the
        ''' time, then, only in VM_CHANGED mode, chooses one of four timer paths: forced, polling
        ''' timer already timed out, value outside the window, value inside the window.
        ''' </summary>
        Private Sub SetPollingTimeUnlocked(ByVal iSecs As Integer, ByVal ResetInitTime As Boolean, ByVal Force As Boolean, ByVal ForceAcquire As Boolean)
            _timeStamp = DateTime.Now
            _forcePolledValueIsOld = False
            ' The extra delay is added before the window is computed, so the window is centred on
            ' the delayed time.
            _nextTimeStamp = _nextTimeStamp.AddSeconds(iSecs)
            If (_varMon = VAR_MON.VM_CHANGED) Then
                ' Example: with _nextTimeStamp 12:00:10 and tolerance 6 s, the window runs
                ' 12:00:04 to 12:00:16.
                Dim start As DateTime = _nextTimeStamp.AddSeconds(-_tolleranceInterval)
                Dim final As DateTime = _nextTimeStamp.AddSeconds(_tolleranceInterval)
                If Force Then
                    ' The forced path ignores the window: the polling timer gets (interval +
                    ' iSecs) × 1000, e.g. (10 + 0) × 1000 = 10000.
                    Dim i As Double = (PollingSecsInterval() + iSecs) * 1000
                    _tmrPolling.Start(i)
                    If ForceAcquire Then _tmrPollValueAcquired.Start(_def_Interval)
                Else
                    ' The poll was already due, so AdjustedInterval computes the time to the next
                    ' slot from the old _nextTimeStamp and writes the new slot back into
                    ' _nextTimeStamp by reference.
                    If _tmrPolling.Timeout Then
                        Dim i As Double = AdjustedInterval(PollingSecsInterval, _nextTimeStamp, _timeStamp, _nextTimeStamp)
                        _tmrPolling.Start(i)
                        _tmrPollValueAcquired.Start(_def_Interval)
                    Else
                        ' Outside the window, the timers are left running as they were unless
                        ' ResetInitTime asks for a fresh start.
                        If _timeStamp < start Or _timeStamp > final Then
                            If ResetInitTime Then
                                Dim i As Double = (PollingSecsInterval() + iSecs) * 1000
                                _tmrPolling.Start(i)
                                _tmrPollValueAcquired.Start(_def_Interval)
                            End If
                        Else
                            ' Inside the window, the time left on the polling timer is clamped at
                            ' zero and handed to the acquired timer before the polling timer is
                            ' re-armed for the next slot.
                            Dim msRemaining As Double = _tmrPolling.MSecsRemaining
                            If msRemaining < 0 Then msRemaining = 0
                            Dim i As Double = AdjustedInterval(PollingSecsInterval, _nextTimeStamp, _timeStamp, _nextTimeStamp)
                            _tmrPolling.Start(i)
                            _tmrPollValueAcquired.Start(msRemaining)
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Public, yet it takes no lock. It moves _nextTimeStamp by milliseconds and, in VM_CHANGED
        ''' mode, restarts only the polling timer with iMilliSecs, leaving the acquired timer alone.
        ''' </summary>
        Public Sub SetPollingTimeUnlockedMsecs(ByVal iMilliSecs As Integer)
            _timeStamp = DateTime.Now
            _forcePolledValueIsOld = False
            _nextTimeStamp = _nextTimeStamp.AddMilliseconds(iMilliSecs)
            If (_varMon = VAR_MON.VM_CHANGED) Then
                Dim d0 As DateTime = _nextTimeStamp.AddSeconds(-_tolleranceInterval)
                Dim d1 As DateTime = _nextTimeStamp.AddSeconds(_tolleranceInterval)
                _tmrPolling.Start(iMilliSecs)
            End If
        End Sub
        ''' <summary>
        ''' Example with anInterval 10: last 12:00:00, now 12:00:03 gives future 12:00:10 and ts 7
        ''' s, so it returns 7000 and nextDate is 12:00:10. If now is 12:00:25, ts is -15 s, which
        ''' is not below -20, so it returns -15000 and keeps 12:00:10. If now is 12:00:35, ts is -25
        ''' s, so nextDate is re-based to now.
        ''' </summary>
        Private Function AdjustedInterval(ByVal anInterval As Double, ByVal lastDate As DateTime, ByVal thisDate As DateTime, ByRef nextDate As DateTime) As Double
            Dim futureDate As DateTime = lastDate.AddSeconds(anInterval)
            Dim ts As TimeSpan = futureDate.Subtract(thisDate)
            Dim retval As Double
            If ts.TotalSeconds < -(anInterval * 2) Then  ' anIntervl *2 was -600 i.e more than 10 minutes of delay. 
                retval = anInterval / 1000
                nextDate = thisDate
            Else
                retval = ts.TotalMilliseconds
                nextDate = futureDate
            End If
            Return retval
        End Function
#End Region
#Region "datalogger"

        ''' <summary>
        ''' A Nothing block is ignored; otherwise the block joins the datalogger's own queue, which
        ''' needs a datalogger-capable var.
        ''' </summary>
        Public Sub EnqueueDataLoggerBlock(block As StruttureDati.Datalogger.DLBlock) Implements iVarToDriver.EnqueueDataLoggerBlock
            If block Is Nothing Then Exit Sub
            _datalogger.Blocks.Enqueue(block)
        End Sub

        ''' <summary>
        ''' The setter recomputes the polling timer interval from PollingSecsInterval and notifies
        ''' the parent with VC_INTERVAL.
        ''' </summary>
        Friend WriteOnly Property DataloggerDownloadInterval As Double
            Set(value As Double)
                _tmrPolling.Interval = PollingSecsInterval() * 1000
                _parent.VarChanged.Invoke(Me, VAR_CHANGED_REASON.VC_INTERVAL)
            End Set
        End Property

#End Region
        ''' <summary>
        ''' While true, the VarMon getter reports VM_NONE, but the stored mode is kept.
        ''' </summary>
        Friend Property Locked As Boolean
            Get
                Return _locked
            End Get
            Set(ByVal value As Boolean)
                _locked = value
            End Set
        End Property
        ''' <summary>
        ''' Uses the WOSFA setter, so FullAddress, FullFriendlyAddress and _name keep their old
        ''' text.
        ''' </summary>
        Friend Sub SetDeviceAddress(ByVal da As String)
            _address.DeviceAddressWOSFA = da
        End Sub
#Region "To Driver"


        ''' <summary>
        ''' Checks the bit flag: a behaviour of only VVB_READ passes here but makes Write throw.
        ''' </summary>
        Public Function Read(ByVal args As ArrayList) As TaskAsyncResult
            If (_valueBehaviour And VAR_VALUE_BEHAVIOUR.VVB_READ) <> VAR_VALUE_BEHAVIOUR.VVB_READ Then
                Throw New System.Exception("Var is not readable")
            End If
            With _parent
                Dim dTmp As CALRAVEL.Nodes.Devices.Device = _parent
                ' The device performs the read; this var only supplies itself and the arguments.
                Return dTmp.ReadVar(Me, args)

            End With
        End Function
        Public Function Write(ByVal args As ArrayList) As TaskAsyncResult
            If (_valueBehaviour And VAR_VALUE_BEHAVIOUR.VVB_WRITE) <> VAR_VALUE_BEHAVIOUR.VVB_WRITE Then
                Throw New System.Exception("Var is not writeable")
            End If
            With _parent
                Dim dTmp As CALRAVEL.Nodes.Devices.Device = _parent
                Return dTmp.WriteVar(Me, args)

            End With
        End Function
#End Region

#Region "Shared Properties"
        Public ReadOnly Property Parent As CALRAVEL.Nodes.Devices.Device
            Get
                Return _parent
            End Get
        End Property
        Public ReadOnly Property Address As VarAddress
            Get
                Return _address
            End Get
        End Property
        Public ReadOnly Property GenericParameters As VarGenericParameters
            Get
                Return _genericParameters
            End Get
        End Property
        Public ReadOnly Property ProtocolConfig As ProtocolConfig
            Get
                Return _protConfig
            End Get
        End Property
        ''' <summary>
        ''' Throws a CALRAVELException with ERR_INVALID_FIELD_VAL instead of returning Nothing when
        ''' the config has no datalogger support.
        ''' </summary>
        Public ReadOnly Property Datalogger As CALRAVEL.Vars.Datalogger.Datalogger
            Get
                If _address.VarConfig.DataloggerSupported = False Then Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_FIELD_VAL, New String() {"Datalogger is not supported by the var object"})
                Return _datalogger
            End Get
        End Property

#End Region
        Public ReadOnly Property ValueBehaviour As VAR_VALUE_BEHAVIOUR
            Get
                Return _valueBehaviour
            End Get
        End Property
        Public ReadOnly Property HasSubVariables As Boolean
            Get
                Return _hasSubvariables
            End Get
        End Property

        ''' <summary>
        ''' Returns the live list itself, outside the lock, so callers iterating it can race with
        ''' AddSubVariable.
        ''' </summary>
        Public ReadOnly Property SubVarsList As SortedList(Of String, SubVariable)
            Get
                Return _subVarsList
            End Get
        End Property

        Public ReadOnly Property HasAddedVariables As Boolean
            Get
                Return _hasAddedVariables
            End Get
        End Property

        Public ReadOnly Property AddedVarsList As List(Of Var)
            Get
                Return _addedVarsList
            End Get
        End Property

        ''' <summary>
        ''' Only EnumID changes. SetFullAddress does not use EnumID, so the address strings stay as
        ''' they were.
        ''' </summary>
        Public Sub ChangeVariableAddress(addr As Short)
            _oLock.EnterWriteLock()
            Try
                _address.EnumID = addr
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Sub

        Public ReadOnly Property Value As Object
            Get
                Return _value
            End Get
        End Property
        Public ReadOnly Property ValueTimeStamp As DateTime
            Get
                Return _timeStamp
            End Get
        End Property
        Public ReadOnly Property ValueIsValid As Boolean
            Get
                Return _valueIsValid
            End Get
        End Property
        ''' <summary>
        ''' The setter sets both flags, so the value reads as old in every monitoring mode until the
        ''' next value clears the forced flag.
        ''' </summary>
        Public Property PolledValueIsOld As Boolean
            Get
                Return GetPolledValueIsOld()
            End Get
            Set(ByVal value As Boolean)
                _oLock.EnterWriteLock()
                Try
                    _polledValueIsOld = value
                    _forcePolledValueIsOld = value
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Takes no lock, so PolledValueAcquired can call it while holding the write lock.
        ''' </summary>
        Private Function GetPolledValueIsOld() As Boolean
            ' VM_INT mode relies only on the flag set by PolledValueIsOld. Other modes report old
            ' when forced or when the polling timer has timed out.
            If _varMon = VAR_MON.VM_INT Then
                Return _polledValueIsOld
            Else
                If _forcePolledValueIsOld Then Return True
                Return _tmrPolling.Timeout
            End If
        End Function
        ''' <summary>
        ''' Takes the write lock because it changes timer and notification state as it reads them.
        ''' </summary>
        Public ReadOnly Property PolledValueAcquired As Boolean
            Get
                _oLock.EnterWriteLock()
                Try
                    ' If the acquired timer timed out, that is reported once: the timer is
                    ' disabled so later calls do not see it again.
                    Dim retval As Boolean = _tmrPollValueAcquired.Timeout
                    If retval Then
                        _tmrPollValueAcquired.Enabled = False
                        _pollTimeoutWasNotified = False
                    Else
                        ' Otherwise a late poll is reported only when forcing is off, the value is
                        ' old, the tolerance past the expected time has elapsed, and it has not
                        ' been reported yet.
                        If (Not _onlyAcquireByForce) AndAlso PolledValueIsOld AndAlso (_nextTimeStamp.AddSeconds(_tolleranceInterval) < Date.Now) AndAlso _pollTimeoutWasNotified = False Then
                            Dim ex As CALRAVELException = _ex
#If DEBUG Then
                            If ex Is Nothing Then
                                Debug.WriteLine("Polling timed out for " + _name)
                            Else
                                Debug.WriteLine("Polling timed out: " + ex.ToString + " " + _name)
                            End If
#End If
                            ' Marks the timeout as reported so later calls return False until the
                            ' acquired timer resets the flag.
                            _pollTimeoutWasNotified = True
                            retval = True
                        End If
                    End If
                    Return retval
                Finally
                    _oLock.ExitWriteLock()
                End Try

            End Get
        End Property
        ''' <summary>
        ''' The Friend setter takes the lock; the VarMon setter clears the field directly without
        ''' it.
        ''' </summary>
        Public Property ReadRequested As Boolean
            Get
                Return _readRequested
            End Get
            Friend Set(ByVal value As Boolean)
                _oLock.EnterWriteLock()
                Try
                    _readRequested = value
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property
        Public ReadOnly Property ValueInfo As String
            Get
                ' Uses the Name property and the value's ToString, e.g. "Temp = 21".
                Return Name + " = " + _value.ToString
            End Get
        End Property

        ''' <summary>
        ''' The getter hides the real mode while the var is Locked.
        ''' </summary>
        Public Property VarMon As VAR_MON
            Get
                If _locked Then
                    Return VAR_MON.VM_NONE
                Else
                    Return _varMon
                End If
            End Get
            Set(ByVal value As VAR_MON)
                ' Setting the same mode is a no-op, so no notification fires and added variables
                ' are not walked.
                If _varMon = value Then Exit Property
                _varMon = value
                ' Turning monitoring off also drops any pending read request.
                If _varMon = VAR_MON.VM_NONE Then
                    _readRequested = False
                End If
                ' The parent is told about the mode change before it is passed on to added
                ' variables.
                _parent.VarChanged.Invoke(Me, VAR_CHANGED_REASON.VC_MONITOR)
                If _hasAddedVariables Then
                    For Each av As Var In _addedVarsList
                        ' Each added var's own setter runs, so they notify their parent and pass
                        ' the mode on to their own added variables.
                        av.VarMon = value
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' Shares the lock with the value setters, so an interval change cannot interleave with
        ''' timer re-arming.
        ''' </summary>
        Public Property Interval As Double
            Get
                _oLock.EnterReadLock()
                Try
                    Return _interval
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get
            Set(ByVal value As Double)
                _oLock.EnterWriteLock()
                Try
                    _interval = value
                    ' The tolerance follows the interval: 20 s at 60 % gives 12 s.
                    _tolleranceInterval = _interval * _tolleranceIntervalPercent / 100
                    ' Restarts the polling timer with 1, as the constructor does, so the new
                    ' interval is picked up at the next re-arm.
                    _tmrPolling.Start(1)
                Finally
                    _oLock.ExitWriteLock()
                End Try
                ' Notified after the lock is released, so handlers can use this var's locked
                ' members without hitting lock recursion.
                _parent.VarChanged.Invoke(Me, VAR_CHANGED_REASON.VC_INTERVAL)

            End Set
        End Property
        Public Property OnlyAcquireByForce As Boolean
            Get
                _oLock.EnterReadLock()
                Try
                    Return _onlyAcquireByForce
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get
            Set(ByVal value As Boolean)
                _oLock.EnterWriteLock()
                Try
                    _onlyAcquireByForce = value

                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property

        ''' <summary>
        ''' When datalogging is supported and enabled, its download interval replaces _interval.
        ''' AndAlso ensures _datalogger, which is Nothing on unsupported vars, is touched only when
        ''' support is configured.
        ''' </summary>
        Private Function PollingSecsInterval() As Double
            If _address.VarConfig.DataloggerSupported AndAlso _datalogger.Enabled Then
                Return _datalogger.DownloadInterval
            Else
                Return _interval
            End If
        End Function
        ''' <summary>
        ''' The tolerance is recomputed from _interval, not PollingSecsInterval, so a datalogger
        ''' download interval does not change the window.
        ''' </summary>
        Public Property TolleranceIntervalPercent As Int16
            Get
                Return _tolleranceIntervalPercent
            End Get
            Set(ByVal value As Int16)
                _oLock.EnterWriteLock()
                Try
                    _tolleranceIntervalPercent = value
                    _tolleranceInterval = _interval * value / 100
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public ReadOnly Property Exception As CALRAVELException
            Get
                Return _ex
            End Get
        End Property

        ''' <summary>
        ''' The caller must hold the write lock. Validity is derived solely from whether an
        ''' exception is stored.
        ''' </summary>
        Private Sub SetExceptionUnlocked(value As CALRAVELException)
            _ex = value
            _valueIsValid = _ex Is Nothing
        End Sub

        ''' <summary>
        ''' SortedList.Add throws on a duplicate or Nothing FullAddress. That happens inside Try, so
        ''' the lock is still released and _hasSubvariables is not set by a failed first add.
        ''' </summary>
        Public Sub AddSubVariable(sv As SubVariable) Implements iVarToDriver.AddSubVariable
            _oLock.EnterWriteLock()
            Try
                _subVarsList.Add(sv.FullAddress, sv)
                _hasSubvariables = True
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Sub

        ''' <summary>
        ''' Scans linearly by ID rather than by the FullAddress key and returns the first match in
        ''' key order, or Nothing. It takes the exclusive lock even though it only reads.
        ''' </summary>
        Public Function GetSubVariableByID(ID As String) As SubVariable Implements iVarToDriver.GetSubVariableByID
            Dim retval As SubVariable = Nothing
            _oLock.EnterWriteLock()
            Try
                For Each s As SubVariable In _subVarsList.Values
                    If s.ID = ID Then
                        retval = s
                        Exit For
                    End If
                Next
            Finally
                _oLock.ExitWriteLock()
            End Try
            Return retval
        End Function

        ''' <summary>
        ''' Added vars receive every later VarMon change from this var. List allows duplicates, so
        ''' adding one twice makes it receive each change twice.
        ''' </summary>
        Public Sub AddAddedVariable(v As Var) Implements iVarToDriver.AddAddedVariable
            _oLock.EnterWriteLock()
            Try
                _addedVarsList.Add(v)
                _hasAddedVariables = True
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Sub

        Public Property InpConfig As Input = New Input()
        ''' <summary>
        ''' Scheduling of this var on its device: the group it is read with, and its own read task.
        ''' </summary>
        Public Property DevConfig As New VarDevConfig
        Public Property DevTask As Tasks.Task



        ''' <summary>
        ''' A one-shot flag: SetVarConfigChanged raises it and the first read of VarConfigChanged
        ''' clears it.
        ''' </summary>
        Protected _VarConfigChanged As Boolean = False
        Public Sub SetVarConfigChanged()
            _VarConfigChanged = True
        End Sub
        Public ReadOnly Property VarConfigChanged As Boolean
            Get
                ' Reading clears the flag, so only the first caller after a change sees True. No
                ' lock guards this read-and-clear.
                If _VarConfigChanged Then
                    _VarConfigChanged = False
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
#Region "Constructors"
        Friend Sub New(ByVal TheParent As CALRAVEL.Nodes.Devices.Device, ByVal TheVarAddress As VarAddress)
            _parent = TheParent
            ' With on the structure field edits _address in place rather than a copy.
            With _address
                ' The WOSFA setters store model, address and ID without rebuilding. The NetConfig
                ' setter below then calls SetFullAddress once with all of them present, so it must
                ' stay after them.
                .DeviceModelWOSFA = TheVarAddress.DeviceModel
                .DeviceAddressWOSFA = TheVarAddress.DeviceAddress
                .IDWOSFA = TheVarAddress.ID
                .EnumID = TheVarAddress.EnumID
                .NetConfig = TheVarAddress.NetConfig
                .VarConfig = TheVarAddress.VarConfig
            End With
            _protConfig = New ProtocolConfig()
            ' The value starts as 0 with no exception stored, but _valueIsValid is still False
            ' until a setter runs.
            _value = 0
            _interval = _def_Interval
            _tolleranceIntervalPercent = _defTolleranceIntervalPercent
            ' With the defaults, the tolerance starts at 10 × 60 / 100 = 6 s.
            _tolleranceInterval = _interval * _tolleranceIntervalPercent / 100
            _tmrPolling.Start(1)

            ' The first timestamp is pushed forward by the grandparent's Delay in milliseconds,
            ' and _nextTimeStamp starts equal to it, so the first window is centred there.
            _timeStamp = Date.Now.AddMilliseconds(_parent.Parent.Parent.Delay)
            _nextTimeStamp = _timeStamp

            If _address.VarConfig.DataloggerSupported Then
                ' Only datalogger-capable vars get this object; every datalogger member above
                ' depends on it.
                _datalogger = New CALRAVEL.Vars.Datalogger.Datalogger(Me)
            End If


            ' Relies on the NetConfig assignment above having built FullFriendlyAddress.
            _name = _address.FullFriendlyAddress
        End Sub
        ''' <summary>
        ''' Stores the passed parameters object itself in place of the default one.
        ''' </summary>
        Friend Sub New(ByVal TheParent As CALRAVEL.Nodes.Devices.Device, ByVal TheVarAddress As VarAddress, ByVal TheVarGenericParameters As VarGenericParameters)
            Me.New(TheParent, TheVarAddress)
            _genericParameters = TheVarGenericParameters
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Identifies a variable by net config, device model, device address and ID, and caches the
    ''' derived full and friendly address strings.
    ''' </summary>
    <Serializable()> _
    Public Structure VarAddress
        Private _netConfig As NetConfig
        Public Property NetConfig As NetConfig
            Get
                Return _netConfig
            End Get
            Set(ByVal value As NetConfig)
                ' Stores the result of ObjectCopy rather than the caller's reference, then
                ' rebuilds the derived addresses.
                _netConfig = CType(ZabutLegacy.Adranon.BinSerializeEx.ObjectCopy(value), Nodes.Drivers.NetConfig)
                SetFullAddress()
            End Set
        End Property
        ''' <summary>
        ''' Same copy as NetConfig but without rebuilding, for use when several parts are set in
        ''' sequence.
        ''' </summary>
        Public WriteOnly Property NetConfigWOSFA As NetConfig
            Set(ByVal value As NetConfig)
                _netConfig = CType(ZabutLegacy.Adranon.BinSerializeEx.ObjectCopy(value), Nodes.Drivers.NetConfig)
            End Set
        End Property
        Private _varConfig As VarConfig
        Public Property VarConfig As VarConfig
            Get
                Return _varConfig
            End Get
            Set(value As VarConfig)
                ' Unlike the other setters, this one does not rebuild the addresses, since
                ' VarConfig is not part of them.
                _varConfig = CType(ZabutLegacy.Adranon.BinSerializeEx.ObjectCopy(value), VarConfig)
            End Set
        End Property
        Private _nodeAddress, _deviceModel, _deviceAddress, _id As String
        ''' <summary>
        ''' Written only by SetFullAddress.
        ''' </summary>
        Public ReadOnly Property NodeAddress As String
            Get
                Return _nodeAddress
            End Get
        End Property

        Public Property DeviceModel As String
            Get
                Return _deviceModel
            End Get
            Set(ByVal value As String)
                _deviceModel = value
                SetFullAddress()
            End Set
        End Property
        Public WriteOnly Property DeviceModelWOSFA As String
            Set(ByVal value As String)
                _deviceModel = value
            End Set
        End Property
        Public Property DeviceAddress As String
            Get
                Return _deviceAddress
            End Get
            Set(ByVal value As String)
                _deviceAddress = value
                SetFullAddress()
            End Set
        End Property
        Public WriteOnly Property DeviceAddressWOSFA As String
            Set(ByVal value As String)
                _deviceAddress = value
            End Set
        End Property

        Public Property ID As String
            Get
                Return _id
            End Get
            Set(ByVal value As String)
                _id = value
                SetFullAddress()
            End Set
        End Property
        Public WriteOnly Property IDWOSFA As String
            Set(ByVal value As String)
                _id = value
            End Set
        End Property
        ''' <summary>
        ''' Not used by SetFullAddress, so changing it leaves both address strings as they were.
        ''' </summary>
        Public Property EnumID As Integer
        Private _fullAddress As String
        Public ReadOnly Property FullAddress As String
            Get
                Return _fullAddress
            End Get
        End Property
        Private _fullFriendlyAddress As String
        Public ReadOnly Property FullFriendlyAddress As String
            Get
                Return _fullFriendlyAddress
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return _fullFriendlyAddress
        End Function
        ''' <summary>
        ''' Builds the node address and both address strings from the current parts. If any of these
        ''' calls throws, both strings fall back to "0" parts with PT_NONE, while _nodeAddress keeps
        ''' whatever it last received.
        ''' </summary>
        Private Sub SetFullAddress()
            Try
                _nodeAddress = NodeGetAddress(_netConfig)
                _fullAddress = VarGetFullAddress(_netConfig.Assembly.FileName, _netConfig.Port.Type, _
                                               _netConfig.Port.Address, _deviceModel, _deviceAddress, _id)
                _fullFriendlyAddress = VarGetFullFriendlyAddress(_netConfig.Assembly.FriendlyName, _netConfig.Port.Type, _
                                               _netConfig.Port.Address, _deviceModel, _deviceAddress, _id)
            Catch ex As Exception
                _fullAddress = VarGetFullAddress("0", PORT_TYPE.PT_NONE, "0", _
                                               "0", "0", "0")
                _fullFriendlyAddress = VarGetFullFriendlyAddress("0", PORT_TYPE.PT_NONE, "0", _
                               "0", "0", "0")
            End Try
        End Sub
    End Structure

#Region "Generic Sub Variables"
    <Serializable()> _
    Partial Public Class VarGenericParameters
        Implements ICloneable
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Defaults: two bytes and bank number 1; every other field starts at zero.
        ''' </summary>
        Dim _numberOfBytes As Integer = 2
        Public Property NumberOfBytes As Integer
            Get
                Return _numberOfBytes
            End Get
            Set(ByVal value As Integer)
                _numberOfBytes = value
            End Set
        End Property
        Dim _valueType As Short = 0
        Public Property ValueType As Short
            Get
                Return _valueType
            End Get
            Set(ByVal value As Short)
                _valueType = value
            End Set
        End Property
        Dim _bank As Short = 0
        Public Property Bank As Short
            Get
                Return _bank
            End Get
            Set(ByVal value As Short)
                _bank = value
            End Set
        End Property
        Dim _highScale As Single = 0.0
        Public Property HighScale As Single
            Get
                Return _highScale
            End Get
            Set(ByVal value As Single)
                _highScale = value
            End Set
        End Property
        Dim _lowScale As Single = 0.0
        Public Property LowScale As Single
            Get
                Return _lowScale
            End Get
            Set(ByVal value As Single)
                _lowScale = value
            End Set
        End Property
        Dim _BankNumber As Short = 1
        Public Property BankNumber As Short
            Get
                Return _BankNumber
            End Get
            Set(ByVal value As Short)
                _BankNumber = value
            End Set
        End Property
        ''' <summary>
        ''' MemberwiseClone is a shallow copy; each field declared here is a value type, so the
        ''' copy's fields do not depend on the original.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
        ''' <summary>
        ''' DirectCast throws InvalidCastException if CloneMe returns anything other than a
        ''' VarGenericParameters.
        ''' </summary>
        Public Function Clone() As VarGenericParameters
            Return DirectCast(CloneMe(), VarGenericParameters)
        End Function
    End Class
#End Region

End Namespace
