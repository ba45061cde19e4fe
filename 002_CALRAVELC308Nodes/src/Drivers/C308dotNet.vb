' Drives 1-Wire temperature loggers through one serial adapter per instance. Initialize opens the
' adapter on the configured COM port, and Dispose releases it. Methods ending in 22 cast to
' OneWireContainer41 and wrap the main reads, writes and mission commands in retry loops, while
' most methods ending in 21 cast to OneWireContainer21 and call each device operation once. Every
' device method holds exclusive use of the adapter, records a failure in MyEx and returns False
' instead of throwing. The GetDeviceStatus methods return status objects that carry the raw device
' state, which later mission, log and clock calls modify or read, so a status read normally comes
' first.
Option Strict On

Imports CALRAVEL.OneWire
Imports CALRAVEL.OneWire.Container
Imports CALRAVEL.OneWire.Adapter
Imports CALRAVEL.OneWire.Utils
Imports System.Threading
Imports System.Text

Namespace Drivers

    ''' <summary>
    ''' Plain container of mission fields with only a default constructor. The Serializable
    ''' attribute lets .NET serializers write these public fields, so renaming or retyping one
    ''' changes the serialized form.
    ''' </summary>
    <Serializable()> Public Class MissionData21New
        ''' <summary>
        ''' Indica se la missione è stata avviata ed 
        ''' è in corso l'acquisizione di campioni nella 
        ''' memoria.
        ''' L'avvio della registrazione è dato 
        ''' dall'impostazione di una serie di parametri:
        ''' Rate (intervallo di tempo tra i campioni)
        ''' Delay (ritardo della prima lettura, '0' per 
        ''' far partire immediatamente la registrazione)
        ''' rollover
        ''' flag di primo campione.
        ''' </summary>
        Public InProgress As Boolean
        Public UnixDate As Double
        ''' <summary>
        ''' Data e Ora assoluta della registrazione del 
        ''' primo campione, o data e ora relativa al 
        ''' primo campione prevista.
        ''' </summary>
        Public FirstSampleDate As System.DateTime
        ''' <summary>
        ''' rappresenta il numero totale dei campioni 
        ''' disponibili da eventualmente scaricare, alla 
        ''' data del momento. Questo campo è quello che 
        ''' interessa maggiormente nella visualizzazione 
        ''' dei dati.
        ''' Il numero Totale di campioni disponibili, 
        ''' potrebbe essere inferiore rispetto 
        ''' al numero massimo possibile per il device.
        ''' Se il filo 1-W non e' piu' in grado di 
        ''' leggere il dato dalla memoria (e' stato 
        ''' disconnesso dal bottone) questo dato potrebbe 
        ''' contenere un valore 'Not a number' (se e' stato 
        ''' raggiunto il massimo nella memoria di campioni 
        ''' mancanti...).
        ''' </summary>
        Public MissionSamples As Integer
        Public TotMissionSamples As Integer
        Public TotDeviceSamples As Integer
        ''' <summary>
        ''' Numero massimo teorico di campioni che è 
        ''' possibile immagazzinare nel device.
        ''' </summary>
        Public MaxSamples As Integer
        Public RolloverOccurred As Boolean
        ''' <summary>
        ''' Intervallo di tempo in secondi che intecorre 
        ''' tra le successive letture nella memoria dei 
        ''' campioni.
        ''' </summary>
        Public Rate As Integer
        ''' <summary>
        ''' Ritardo (in secondi) di attesa della partenza 
        ''' della registrazione dei campioni, rispetto 
        ''' all'impostazione della missione. Un valore '0' 
        ''' fa avviare immediatamente la registrazione al 
        ''' momento della scrittura di stato.
        ''' </summary>
        Public Delay As Integer
        Public Rollover As Boolean
        Public TimeSync As Boolean
        ''' <summary>
        ''' Soglia superiore per l'allarme temperatura.
        ''' </summary>
        Public HighTemp As Single
        ''' <summary>
        ''' Lower alarm threshold, the counterpart of HighTemp.
        ''' </summary>
        Public LowTemp As Single
        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' <summary>
    ''' Each instance owns one adapter, and every operation brackets its bus traffic with
    ''' BeginExclusive and EndExclusive on it.
    ''' </summary>
    Public Class C308dotNet

        ''' <summary>
        ''' Defaults to 1, so Initialize opens "COM1" unless SerialPort is set before it.
        ''' </summary>
        Private mSerialPort As Integer = 1
        ''' <summary>
        ''' Starts as an empty Exception, so MyEx is never Nothing. It is overwritten by the latest
        ''' recorded failure and never cleared on success, so read it only after a call returned
        ''' False.
        ''' </summary>
        Private mMyEx As New Exception
        ''' <summary>
        ''' Stays Nothing until Initialize. Device methods called earlier fail inside their Try
        ''' blocks and report False, and Dispose resets it so Initialize can open a port again.
        ''' </summary>
        Private Myadapter As PortAdapter

        ''' <summary>
        ''' Milliseconds to pause before each device attempt, so consecutive tries are at least this
        ''' far apart.
        ''' </summary>
        Private Const SLEEP_CONST As Integer = 20

        ''' <summary>
        ''' A new value has no effect on an adapter that is already open; only Dispose followed by
        ''' Initialize reopens on the new port.
        ''' </summary>
        Public Property SerialPort() As Integer
            Get
                SerialPort = mSerialPort
            End Get
            Set(ByVal Value As Integer)
                mSerialPort = Value
            End Set
        End Property

        Public ReadOnly Property MyEx() As Exception
            Get
                MyEx = mMyEx
            End Get
        End Property

        ''' <summary>
        ''' Appends the address of each device found on the bus to devs as 16 hex characters,
        ''' skipping any whose model C308.ButtonModelFromAddress reports as BUTTON_INTERFACE.
        ''' Existing items in devs are kept. On an exhausted retry the exception goes to mMyEx, the
        ''' result is False, and devs keeps whatever was found before the failure.
        ''' </summary>
        Friend Function FriendGetDeviceList(ByVal devs As List(Of String), ByVal IncludeReader As Boolean) As Boolean

            Dim s As String = ""
            ' Preset to True so that only the Catch below can turn the result to False.
            FriendGetDeviceList = True

            Try

                Myadapter.BeginExclusive(True)
                ' Searches every device of every family at regular speed, so no filter or speed
                ' left on the shared adapter narrows the result.
                Myadapter.SetSearchAllDevices()
                Myadapter.TargetAllFamilies()
                Myadapter.Speed = OWSpeed.SPEED_REGULAR
                ' Visual Basic array bounds are inclusive, so this is nine bytes, indexes 0 to 8;
                ' Print1WireHexAddress reads only indexes 0 to 7.
                Dim address(8) As Byte
                Dim done As Boolean = False
                ' Counts failed attempts of the current search step. The first-device step gives
                ' up on its eighth failure and each next-device step on its fourth.
                Dim safety As Integer = 0
                Dim success As Boolean = True

                'Searches for the first 1-Wire device
                'and read the addresses into the given buffer.
                'If no devices found then it will do the search again
                'up to 8 times.
                While (Not done)
                    Try
                        Thread.Sleep(SLEEP_CONST)
                        ' Only an exception leads to a retry. A False result still sets done and
                        ' leaves success False, so the next-device loop is skipped and devs gets
                        ' nothing.
                        success = Myadapter.GetFirstDevice(address, 0)

                        If success Then
                            s = Print1WireHexAddress(address)
                            ' Addresses whose model is BUTTON_INTERFACE are left out of the list.
                            If (C308.ButtonModelFromAddress(s) <> C308.BUTTON_MODEL.BUTTON_INTERFACE) Then
                                devs.Add(s)
                            End If
                        End If

                        done = True
                    Catch ex As Exception
                        safety += 1
                        If (safety >= 8) Then
                            ' Rethrows to the outer Catch, which records the error and returns
                            ' False.
                            Throw ex
                        End If
                    End Try
                End While

                'Continues looking for other devices until
                'there are no more devices in the network.
                If (done) Then
                    ' Each pass finds one more device, and the loop ends when GetNextDevice
                    ' returns False. For example, two loggers on the bus give one GetFirstDevice
                    ' hit, one GetNextDevice hit, then a False that ends the loop.
                    While success
                        done = False
                        ' Reset for every device, so each next-device step gets its own four
                        ' attempts regardless of earlier failures.
                        safety = 0
                        While (Not done)
                            Try
                                Thread.Sleep(SLEEP_CONST)
                                success = Myadapter.GetNextDevice(address, 0)

                                If success Then
                                    s = Print1WireHexAddress(address)
                                    If (C308.ButtonModelFromAddress(s) <> C308.BUTTON_MODEL.BUTTON_INTERFACE) Then
                                        devs.Add(s)
                                    End If
                                End If

                                done = True
                            Catch ex As Exception
                                safety += 1
                                If (safety >= 4) Then
                                    Throw ex
                                End If
                            End Try
                        End While
                    End While
                End If

            Catch ex1 As Exception
                mMyEx = ex1
                FriendGetDeviceList = False
            Finally
                Try
                    ' An error while releasing is swallowed so it cannot replace the result or the
                    ' recorded exception.
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function

        ''' <summary>
        ''' Writes bytes 7 down to 0 as two uppercase hex digits each, so the last byte comes first.
        ''' For example, byte 0 = &amp;H28, bytes 1 to 6 = 0 and byte 7 = &amp;HAB give
        ''' "AB00000000000028".
        ''' </summary>
        Private Function Print1WireHexAddress(ByVal buff() As Byte) As String
            Dim sb As New StringBuilder(buff.Length * 3)
            For i As Integer = 7 To 0 Step -1
                sb.Append(buff(i).ToString("X2"))
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Turns each byte of the string's UTF-16 encoding into one character, so every input
        ''' character yields two. For example, "A" gives bytes 65 and 0, which become "A" followed
        ''' by Chr(0). An empty string returns "".
        ''' </summary>
        Private Function AddressToString(ByVal s As String) As String
            Dim mys As String = ""
            If (s.Length > 0) Then
                Dim b() As Byte = Encoding.Unicode.GetBytes(s)
                For i As Integer = 0 To b.Length - 1
                    mys &= Chr(b(i))
                Next
            End If
            Return mys
        End Function

        ''' <summary>
        ''' Maps each character to one byte of its character code, so "AB" gives bytes 65 and 66. A
        ''' code outside 0 to 255 makes CByte throw an OverflowException, and an empty string
        ''' returns Nothing rather than an empty array.
        ''' </summary>
        Private Function StringToAddress(ByVal s As String) As Byte()
            Dim myb() As Byte
            If (s.Length > 0) Then
                ReDim myb(s.Length - 1)
                For i As Integer = 0 To s.Length - 1
                    myb(i) = CByte(Asc(s.Chars(i)))
                Next
            Else
                myb = Nothing
            End If
            Return myb
        End Function

        ''' <summary>
        ''' Any non-zero value is True, so 1, -1 and 5 all give True and only 0 gives False.
        ''' </summary>
        Public Shared Function ShortToBool(ByVal s As Short) As Boolean
            If (s = 0) Then
                ShortToBool = False
            Else
                ShortToBool = True
            End If
        End Function

        ''' <summary>
        ''' True becomes -1, the integer form Visual Basic uses for True, so passing the result to
        ''' ShortToBool returns True again.
        ''' </summary>
        Public Shared Function BoolToShort(ByVal b As Boolean) As Short
            If (b) Then
                BoolToShort = -1
            Else
                BoolToShort = 0
            End If
        End Function

        ''' <summary>
        ''' Creates the adapter only when none exists, so repeat calls leave the current one in
        ''' place. The port string is built from mSerialPort at this moment, for example "COM3" when
        ''' SerialPort is 3.
        ''' </summary>
        Public Sub Initialize()
            If (Myadapter Is Nothing) Then
                Myadapter = AccessProvider.GetAdapter( _
                    "DS9097U", _
                    "COM" & mSerialPort.ToString)
            End If
        End Sub

        ''' <summary>
        ''' FriendGetDeviceList catches its own errors, so this Catch is only a second guard.
        ''' Addresses are appended to DeviceList.
        ''' </summary>
        Public Function GetDeviceList(ByVal DeviceList As List(Of String)) As Boolean
            Try
                Return FriendGetDeviceList(DeviceList, False)
            Catch ex As Exception
                GetDeviceList = False
                mMyEx = ex
            End Try
        End Function

        ''' <summary>
        ''' Searches into a temporary string list, then clears DeviceList and adds each address with
        ''' its model from C308.ButtonModelFromAddressStr. The list is rebuilt even after a failed
        ''' search, so a False return can come with a partial list. The result is the search result
        ''' unless building an entry throws.
        ''' </summary>
        Public Function GetDeviceListWithType(ByVal DeviceList As List(Of C308DeviceWithType)) As Boolean
            Dim DeviceListStr As New List(Of String)
            GetDeviceListWithType = GetDeviceList(DeviceListStr)
            Try
                DeviceList.Clear()
                For Each c308str As String In DeviceListStr
                    DeviceList.Add(New C308DeviceWithType(c308str, C308.ButtonModelFromAddressStr(c308str)))
                Next
            Catch ex As Exception
                GetDeviceListWithType = False
                mMyEx = ex
            End Try
        End Function

        ''' <summary>
        ''' Legge lo status del device, assegnandolo alla variabile
        ''' "Status" del chiamante.
        ''' Il nuovo status contine dei dati aggiuntivi che non
        ''' erano implementati nella versione precedente: nella 
        ''' struttura troviamo l'indicatore dello stato di batteria
        ''' scarica, o prossima ad essere scarica.
        ''' </summary>
        ''' <param name="SerialNumber">Seriale in formato stringa del dispositivo.</param>
        ''' <param name="Status">
        ''' Status dello strumento, conterrà in uscita lo status attuale 
        ''' del dispositivo.
        ''' <seealso cref="Status22New"></seealso></param>
        ''' <returns>Booleano, riferisce dello stato dell'operazione.</returns>
        Public Function GetDeviceStatus22(ByVal SerialNumber As String, ByRef Status As Status22New) As Boolean
            ' Results go into a fresh Status22New that is assigned to Status only after every step
            ' succeeds, so on failure the caller's Status keeps its previous value.
            Dim s22 As Status22New
            Dim c41 As OneWireContainer41
            Dim b() As Byte
            Dim done As Boolean
            Dim safety As Integer
            Dim clock As Long

            GetDeviceStatus22 = True
            s22 = New Status22New

            Try
                Myadapter.BeginExclusive(True)

                ' DirectCast throws InvalidCastException when the address belongs to a different
                ' container type, and the Catch turns that into a False return.
                c41 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer41)

                b = Nothing

                done = False
                safety = 0

                'Reads the current device state of the 
                'temperature logger.
                While (Not done)
                    ' Every attempt, including the first, waits SLEEP_CONST. The eighth failure is
                    ' rethrown to the outer Catch.
                    Thread.Sleep(SLEEP_CONST)
                    Try
                        b = c41.ReadDevice()
                        done = True
                    Catch ex As Exception
                        safety += 1
                        If (safety >= 8) Then
                            Throw ex
                        End If
                    End Try
                End While

                ' Turned off before the temperature values and alarms below are read, matching the
                ' setting StartMission22 uses before writing alarms.
                c41.SetTemperatureCalibrationRegisterUsage(False)
                ' The raw state bytes are kept so that StartMission22 and DisableClock22 can
                ' change them and write them back to the device.
                s22.State = b
                clock = c41.GetClock(b)
                ' The 1-Wire clock counts milliseconds since 1970.
                s22.RTCDate = C308.FromUnixTime(clock / 1000)
                s22.IsClockEnabled = c41.IsClockRunning(b)

                'get base config parameters
                s22.Config.adDeviceBits = c41.GetADDeviceBitCount()
                s22.Config.adReferenceVoltage = c41.GetADReferenceVoltage()
                ' CInt turns the Boolean into -1 for True and 0 for False.
                s22.Config.hasHumidity = CInt(c41.HasHumidityAlarms())
                ' CInt rounds to the nearest integer, with halves going to the even neighbour, so
                ' 85.5 becomes 86 and 84.5 becomes 84.
                s22.Config.HighTemp = CInt(c41.GetMaxTemperature())
                s22.Config.LowTemp = CInt(c41.GetMinTemperature())
                ' Only the first element of the returned resolutions array is stored.
                s22.Config.tempCoeffA = c41.GetTemperatureResolutions()(0)

                done = False
                safety = 0

                'Loads the mission results of the device.
                While (Not done)
                    ' Loaded here, before any GetMission call below reads mission data, with up to
                    ' eight attempts.
                    Thread.Sleep(SLEEP_CONST)
                    Try
                        c41.LoadMissionResults()
                        done = True
                    Catch ex As Exception
                        safety += 1
                        If (safety >= 8) Then
                            Throw ex
                        End If
                    End Try
                End While

                ' The channel 0 timestamp is in milliseconds and is divided by 1000 like the
                ' clock, so 1500 ms gives 1.5 s.
                s22.Mission.FirstSampleDate = C308.FromUnixTime(c41.GetMissionTimeStamp(0) / 1000)
                s22.Mission.RolloverOccurred = c41.HasMissionRolloverOccurred()
                s22.Mission.InProgress = c41.IsMissionRunning()
                ' Exact comparison: only 0.0625 sets HighTempResolution, and any other value, such
                ' as 0.5, leaves it False. StartMission22 maps True back to 0.0625 and False to
                ' 0.5.
                If c41.GetMissionResolution(0) = 0.0625 Then
                    s22.Mission.HighTempResolution = True
                Else
                    s22.Mission.HighTempResolution = False
                End If
                ' MissionSamples and TotMissionSamples both take the channel 0 count, and
                ' GetTempLog22 later reads exactly MissionSamples values.
                s22.Mission.MissionSamples = c41.GetMissionSampleCount(0)
                s22.Mission.Rate = c41.GetMissionSampleRate(0)
                s22.Mission.TotMissionSamples = c41.GetMissionSampleCount(0)
                s22.Mission.Delay = c41.GetMissionDelay(b)
                s22.Mission.Rollover = c41.GetMissionEnableRollover(b)
                ' Alarm index 1 holds the high threshold and index 0 the low one, the same indexes
                ' StartMission22 writes.
                s22.Mission.HighTemp = CSng(c41.GetTemperatureAlarm(1, b))
                s22.Mission.LowTemp = CSng(c41.GetTemperatureAlarm(0, b))
                ' Same flag and mask that ReadBatteryAlarm21 reads, taken here from the state
                ' bytes read above.
                s22.BatteryAlarm = c41.GetFlag(532, &H80, b)
                Status = s22

            Catch ex As Exception
                mMyEx = ex
                GetDeviceStatus22 = False
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function

        '#################### MISSION 
        Public Function StartMission22(ByVal SerialNumber As String, ByRef Status As Status22New) As Boolean

            ' Status.State must already hold device state bytes, as filled by GetDeviceStatus22,
            ' because that buffer is changed and written back below. Thresholds, resolution and
            ' mission parameters all come from Status.
            Dim c41 As OneWireContainer41
            Dim transaction() As Boolean
            Dim done As Boolean
            Dim safety As Integer
            Dim res As Double

            StartMission22 = True

            Try
                Myadapter.BeginExclusive(True)
                c41 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer41)

                done = False
                safety = 0

                While (Not done)
                    Thread.Sleep(SLEEP_CONST)
                    Try
                        c41.ReadDevice()
                        done = True
                    Catch ex As Exception
                        safety += 1
                        If (safety >= 8) Then
                            Throw ex
                        End If
                    End Try
                End While

                ' The clock is started only when the status says it is stopped. It gets its own
                ' write, so it is running before the alarm write that follows.
                If (Not Status.IsClockEnabled) Then
                    c41.SetClockRunEnable(True, Status.State)
                    c41.WriteDevice(Status.State)
                End If

                c41.SetTemperatureCalibrationRegisterUsage(False)
                ' Both thresholds go into Status.State and reach the device in one WriteDevice,
                ' which has no retry loop.
                c41.SetTemperatureAlarm(1, CDbl(Status.Mission.HighTemp), Status.State)
                c41.SetTemperatureAlarm(0, CDbl(Status.Mission.LowTemp), Status.State)
                c41.WriteDevice(Status.State)

                ' Passed unchanged as the last argument of StartNewMission.
                transaction = New Boolean() {True, False}

                ' True selects 0.0625 and False selects 0.5, the same two values GetDeviceStatus22
                ' tells apart.
                If (Status.Mission.HighTempResolution) Then
                    res = 0.0625R
                Else
                    res = 0.5R
                End If

                ' Set for channel 0 before the mission starts.
                c41.SetMissionResolution(0, res)

                done = False
                safety = 0

                While (Not done)
                    Thread.Sleep(SLEEP_CONST)
                    Try
                        ' Rate, delay, rollover and the time-sync flag come straight from
                        ' Status.Mission, with up to eight attempts.
                        c41.StartNewMission( _
                                        Status.Mission.Rate, _
                                        Status.Mission.Delay, _
                                        Status.Mission.Rollover, _
                                        Status.Mission.TimeSync, _
                                        transaction)
                        done = True
                    Catch ex As Exception
                        safety += 1
                        If (safety >= 8) Then
                            Throw ex
                        End If
                    End Try
                End While

            Catch ex As Exception
                StartMission22 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function

        ''' <summary>
        ''' Stops the running mission with up to eight attempts of StopMission, each preceded by a
        ''' SLEEP_CONST pause.
        ''' </summary>
        Public Function StopMission22(ByVal SerialNumber As String) As Boolean

            Dim c41 As OneWireContainer41
            Dim done As Boolean
            Dim safety As Integer

            StopMission22 = True

            Try
                Myadapter.BeginExclusive(True)
                c41 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer41)

                done = False
                safety = 0

                While (Not done)
                    Thread.Sleep(SLEEP_CONST)
                    Try
                        c41.StopMission()
                        done = True
                    Catch ex As Exception
                        safety += 1
                        If (safety >= 8) Then
                            Throw ex
                        End If
                    End Try
                End While

            Catch ex As Exception
                StopMission22 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function

        ''' <summary>
        ''' The number of values read comes from Status.Mission.MissionSamples, not from the results
        ''' just loaded, so Status should come from a recent GetDeviceStatus22. For example, a
        ''' MissionSamples of 3 reads channel 0 samples 0, 1 and 2, and 0 or less gives an empty
        ''' list.
        ''' </summary>
        Public Function GetTempLog22(ByVal SerialNumber As String, ByRef Status As Status22New, ByRef Values As List(Of Single)) As Boolean

            Dim c41 As OneWireContainer41
            Dim vals() As Single
            Dim i As Integer
            Dim done As Boolean
            Dim safety As Integer

            GetTempLog22 = True

            Try
                Myadapter.BeginExclusive(True)
                c41 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer41)

                done = False
                safety = 0

                'Fills in all mission status data.
                While (Not done)
                    Thread.Sleep(SLEEP_CONST)
                    Try
                        ' Reloads the mission results before GetMissionSample reads from them.
                        c41.LoadMissionResults()
                        done = True
                    Catch ex As Exception
                        safety += 1
                        If (safety >= 8) Then
                            Throw ex
                        End If
                    End Try
                End While

                If Status.Mission.MissionSamples > 0 Then
                    ReDim vals(Status.Mission.MissionSamples - 1)
                    For i = 0 To Status.Mission.MissionSamples - 1
                        ' Values is assigned only after the loop, so a failing sample read leaves
                        ' it as the caller passed it.
                        vals(i) = CSng(c41.GetMissionSample(0, i))
                    Next
                    Values = New List(Of Single)(vals)
                Else
                    Values = New List(Of Single)
                End If

            Catch ex As Exception
                GetTempLog22 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function


        '#################### CLOCK 
        Public Function DisableClock22(ByVal SerialNumber As String, ByRef Status As Status22New) As Boolean
            ' Clears the clock-run bit in Status.State and writes that buffer, so it must hold
            ' state from GetDeviceStatus22; every other setting in the buffer is written back as
            ' it was read.
            Dim c41 As OneWireContainer41
            Dim Ports As New List(Of String)
            Dim done As Boolean
            Dim safety As Integer

            DisableClock22 = True

            Try
                ' A full device search runs first under its own exclusive section. A failure there
                ' is caught inside FriendGetDeviceList and only sets mMyEx, so this method can
                ' still return True; the same holds for every method that starts with this call.
                FriendGetDeviceList(Ports, False)
                Myadapter.BeginExclusive(True)
                c41 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer41)

                'Stops the Real Time Clock on the temperature logger
                c41.SetClockRunEnable(False, Status.State)

                done = False
                safety = 0

                'Writes the new device state to the device.
                While (Not done)
                    Thread.Sleep(SLEEP_CONST)
                    Try
                        ' The write is retried up to eight times.
                        c41.WriteDevice(Status.State)
                        done = True
                    Catch ex As Exception
                        safety += 1
                        If (safety >= 8) Then
                            Throw ex
                        End If
                    End Try
                End While

            Catch ex As Exception
                DisableClock22 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function
        Public Function ClearMission22(ByVal SerialNumber As String) As Boolean

            Dim c41 As OneWireContainer41
            Dim Ports As New List(Of String)
            Dim done As Boolean
            Dim safety As Integer

            ClearMission22 = True

            Try
                FriendGetDeviceList(Ports, False)
                Myadapter.BeginExclusive(True)
                c41 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer41)

                'Clears the logger's mission status and the
                'data stored in the memory.

                done = False
                safety = 0

                While (Not done)
                    Thread.Sleep(SLEEP_CONST)

                    Try
                        ' Both clears share one attempt, so a failure in ClearMemory repeats
                        ' ClearMissionResults on the next try, for up to eight attempts.
                        c41.ClearMissionResults()
                        Thread.Sleep(SLEEP_CONST)
                        c41.ClearMemory()
                        done = True
                    Catch ex As Exception
                        safety += 1
                        If (safety >= 8) Then
                            Throw ex
                        End If
                    End Try
                End While

            Catch ex As Exception
                ClearMission22 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function

        '#################### BATTERY 
        Public Function ReadBatteryAlarm21(ByVal SerialNumber As String, ByRef BatteryAlarm As Boolean) As Boolean

            ' Works on a OneWireContainer41 and reads the state once, with no retry; BatteryAlarm
            ' is set only when that read succeeds.
            Dim c41 As OneWireContainer41
            Dim b() As Byte
            Dim Ports As New List(Of String)

            ReadBatteryAlarm21 = True

            Try
                FriendGetDeviceList(Ports, False)
                Myadapter.BeginExclusive(True)
                c41 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer41)

                'Gets the value of the battery flag from the shared memory page.
                b = c41.ReadDevice()
                ' Same offset and mask that GetDeviceStatus22 uses for BatteryAlarm.
                BatteryAlarm = c41.GetFlag(532, &H80, b)

            Catch ex As Exception
                ReadBatteryAlarm21 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function

        ''' <summary>
        ''' Reads a OneWireContainer21 once, with no retry loop, into a fresh Status21New that
        ''' replaces Status only when every step succeeds.
        ''' </summary>
        Public Function GetDeviceStatus21(ByVal SerialNumber As String,
                                          ByRef Status As Status21New) As Boolean
            Dim s21 As Status21New
            Dim c21 As OneWireContainer21
            Dim b() As Byte
            Dim Ports As New List(Of String)
            Dim clock As Long

            GetDeviceStatus21 = True
            s21 = New Status21New

            Try
                FriendGetDeviceList(Ports, False)
                Myadapter.BeginExclusive(True)

                c21 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer21)

                'Reads the current device state (including memory 
                'and I/O pin).
                b = c21.ReadDevice()
                s21.State = b
                clock = c21.GetClock(b)
                s21.RTCDate = C308.FromUnixTime(clock / 1000)
                s21.IsClockEnabled = c21.IsClockRunning(b)

                'get mission status
                s21.Mission.FirstSampleDate = C308.FromUnixTime(c21.GetMissionTimeStamp(b) / 1000)
                ' A first-sample year below 1980 is moved forward by exactly 100 years; later
                ' years are kept as read.
                If (s21.Mission.FirstSampleDate.Year < 1980) Then
                    s21.Mission.FirstSampleDate = s21.Mission.FirstSampleDate.AddYears(100)
                End If
                s21.Mission.InProgress = c21.IsMissionRunning()
                ' Taken from the counter in the state bytes; GetTempLog21 later copies this many
                ' values.
                s21.Mission.MissionSamples = c21.GetMissionSamplesCounter(b)
                s21.Mission.Rate = c21.GetSampleRate(b)
                ' A rate of zero or less is stored as 1, so this method never reports a
                ' non-positive rate.
                If s21.Mission.Rate <= 0 Then
                    s21.Mission.Rate = 1
                End If
                s21.Mission.Delay = c21.GetMissionStartDelay(b)
                s21.Mission.Rollover = c21.IsMissionRolloverEnabled()
                s21.Mission.HighTemp = CSng(c21.GetTemperatureAlarm(1, b))
                s21.Mission.LowTemp = CSng(c21.GetTemperatureAlarm(0, b))

                Status = s21

            Catch ex As Exception
                GetDeviceStatus21 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function

        '#################### MISSION 
        Public Function StartMission21(ByVal SerialNumber As String, _
                                       ByRef Status As Status21New) As Boolean
            ' Clears memory first, then reads the state, so every setting below is applied to the
            ' cleared state, sent in one WriteDevice, and only then is the mission enabled.
            ' Nothing is retried, and a failing step ends with False, possibly after ClearMemory
            ' has already erased the log.
            Dim c21 As OneWireContainer21
            Dim b() As Byte
            Dim Ports As New List(Of String)

            StartMission21 = True

            Try
                FriendGetDeviceList(Ports, False)
                Myadapter.BeginExclusive(True)
                c21 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer21)
                'Clears out any mission already in progress and
                'erases temperature log memory and mission samples
                'counter.
                c21.ClearMemory()

                b = c21.ReadDevice()

                ' set any alarm thresholds
                c21.SetTemperatureAlarm(1, CDbl(Status.Mission.HighTemp), b)
                c21.SetTemperatureAlarm(0, CDbl(Status.Mission.LowTemp), b)

                ' set a start delay if needed
                c21.SetMissionStartDelay(Status.Mission.Delay, b)

                ' set if rollover should be used
                c21.SetMissionRolloverEnabled(Status.Mission.Rollover, b)

                ' set the clock if need be
                If (Status.Mission.TimeSync) Then
                    ' The clock is set from local time in milliseconds since 1970, the unit that
                    ' GetDeviceStatus21 turns back into a Date.
                    c21.SetClock(CLng(C308.ToUnixTime(DateAndTime.Now) * 1000), b)
                End If

                ' start the clock
                If (Not Status.IsClockEnabled) Then
                    ' Decided by the caller's IsClockEnabled, not by the state just read.
                    c21.SetClockRunEnable(True, b)
                End If

                ' write all the changes to the device
                c21.WriteDevice(b)

                ' start the mission running
                c21.EnableMission(Status.Mission.Rate)

            Catch ex As Exception
                StartMission21 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function
        ''' <summary>
        ''' Calls DisableMission once, after the preliminary device search.
        ''' </summary>
        Public Function StopMission21(ByVal SerialNumber As String, _
                                      ByRef Status As Status21New) As Boolean
            Dim c21 As OneWireContainer21
            Dim Ports As New List(Of String)

            StopMission21 = True

            Try
                FriendGetDeviceList(Ports, False)
                Myadapter.BeginExclusive(True)
                c21 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer21)
                ' if mission is still in progress
                ' then stop it
                c21.DisableMission()

            Catch ex As Exception
                StopMission21 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function
        ''' <summary>
        ''' Reads the log through Status.State, so Status should come from GetDeviceStatus21, and
        ''' copies only the first MissionSamples values as Single. For example, a MissionSamples of
        ''' 2 with a log of 5 doubles keeps elements 0 and 1. A log shorter than MissionSamples
        ''' raises an index error that the Catch records, leaving Values unchanged.
        ''' </summary>
        Public Function GetTempLog21(ByVal SerialNumber As String, _
                                     ByRef Status As Status21New, _
                                     ByRef Values As List(Of Single)) As Boolean
            Dim c21 As OneWireContainer21
            Dim vals() As Single
            Dim dvals() As Double
            Dim i As Integer
            Dim Ports As New List(Of String)

            GetTempLog21 = True

            Try
                FriendGetDeviceList(Ports, False)
                Myadapter.BeginExclusive(True)
                c21 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer21)
                ' Zero or fewer samples give an empty list without reading the log.
                If Status.Mission.MissionSamples > 0 Then
                    ReDim vals(Status.Mission.MissionSamples - 1)
                    dvals = c21.GetTemperatureLogDouble(Status.State)
                    For i = 0 To Status.Mission.MissionSamples - 1
                        vals(i) = CSng(dvals(i))
                    Next
                    Values = New List(Of Single)(vals)
                Else
                    Values = New List(Of Single)
                End If

            Catch ex As Exception
                GetTempLog21 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function

        '#################### CLOCK 
        Public Function DisableClock21(ByVal SerialNumber As String,
                                       ByRef Status As Status21New) As Boolean
            ' Reads fresh state bytes from the device instead of using Status.State, clears the
            ' clock-run bit in them and writes them back once, with no retry.
            Dim c21 As OneWireContainer21
            Dim b() As Byte
            Dim Ports As New List(Of String)

            DisableClock21 = True

            Try
                FriendGetDeviceList(Ports, False)
                Myadapter.BeginExclusive(True)
                c21 = DirectCast(Myadapter.GetDeviceContainer(Address.ToByteArray(SerialNumber)), OneWireContainer21)

                'Stops the Real Time Clock on the temperature logger
                b = c21.ReadDevice()
                c21.SetClockRunEnable(False, b)

                'Writes the new clock state to the device.
                c21.WriteDevice(b)

            Catch ex As Exception
                DisableClock21 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function
        ''' <summary>
        ''' Erases the logger memory with a single ClearMemory call and no retry.
        ''' </summary>
        Public Function ClearMission21(ByVal SerialNumber As String) As Boolean
            Dim c21 As OneWireContainer21
            Dim Ports As New List(Of String)

            ClearMission21 = True

            Try
                FriendGetDeviceList(Ports, False)
                Myadapter.BeginExclusive(True)
                c21 = DirectCast(Myadapter.GetDeviceContainer( _
                    Address.ToByteArray( _
                    SerialNumber)), OneWireContainer21)
                'Clears the logger's mission status and the
                'data stored in the memory.
                c21.ClearMemory()

            Catch ex As Exception
                ClearMission21 = False
                mMyEx = ex
            Finally
                Try
                    Myadapter.EndExclusive()
                Catch ex As Exception
                End Try
            End Try
        End Function


        ''' <summary>
        ''' Frees the port and disposes the adapter, then sets it to Nothing so Initialize can open
        ''' a new one, for example after SerialPort changes. Any exception is swallowed and not
        ''' recorded in MyEx.
        ''' </summary>
        Public Sub Dispose()
            Try
                If (Not Myadapter Is Nothing) Then
                    Myadapter.FreePort()
                    Myadapter.Dispose()
                    Myadapter = Nothing
                    System.GC.Collect()
                End If
            Catch ex As Exception
            End Try
        End Sub

    End Class


End Namespace
