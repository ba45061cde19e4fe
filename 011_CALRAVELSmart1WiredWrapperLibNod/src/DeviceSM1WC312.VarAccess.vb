' Compiled only when the _SUPPORTO_SMART_1_ symbol is defined, this part of the device class
' provides variable access for the device. Protected helpers fill a task command's Args with a
' command entry followed by a byte payload, call DriverRequest on it, and for reads take the reply
' from RtnArgs item 0. Public overrides route names: log-variable names map to internal fields,
' and variable names are resolved to a VARS_SM1W ID that picks a read, write or property path,
' with overridable Else hooks for everything else. Multi-value variables cross this boundary as
' BinSerializeEx byte arrays in both directions. Every helper clears Args before filling it, so a
' reply must be read before the same command object is reused.
#If _SUPPORTO_SMART_1_ Then

Imports System.Threading.Thread
Imports System.Runtime.CompilerServices
Imports System.Text
Imports ZabutLegacy.Adranon
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Zambra
Imports StruttureDati
Imports StruttureDati.Datalogger
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars
Imports CALRAVEL.Tasks

Partial Public Class DeviceSM1WC312
    Inherits DeviceSM1W


#Region "Proprietà e metodi"

    ''' <summary>
    ''' Sends a two-entry request: a two-byte operation block and a 21-byte password block. A
    ''' receive error with the driver's ACK message is turned into a "Wrong Password" exception, and
    ''' any other failure is rethrown.
    ''' </summary>
    Protected Sub SetPassword(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal pwd_level As Byte, ByVal old_pwd As String, ByVal new_pwd As String)

        'Tentativo di ctr
        Dim e As New TaskCommandEventArgs(CType(cmd, ZabutLegacy.Calcara.TaskCommand))

        'Imposto i parametri per l'SCRITTURA TENTATIVO CONNESSIONE
        Dim objArr1(1) As Byte
        ' The second byte of the operation block stays zero. Only byte 0 carries the operation
        ' code.
        objArr1(1) = Byte.MinValue
        objArr1(0) = 12 '(Operazione di tentativo di CTR)

        'IMPOSTO LA PASSWORD DI CONNESSIONE
        Dim objArr2(20) As Byte

        'Livello password
        objArr2(0) = pwd_level

        'Vecchia password dal byte 1, nuova password dal byte 11
        Dim en As New UTF8Encoding
        ' The old password is encoded into bytes 1 to 10 and the new one from byte 11 onward. New
        ' arrays are zero-filled, so any unused bytes stay zero. UTF8Encoding.GetBytes throws
        ' ArgumentException if the encoded text does not fit in the space left in the buffer.
        en.GetBytes(old_pwd, 0, old_pwd.Length, objArr2, 1)
        en.GetBytes(new_pwd, 0, new_pwd.Length, objArr2, 11)

        ' The same object is used under both TaskCommand types. Args are filled through the
        ' Calcara view and the request is issued through the Tasks view.
        Dim tc = CType(cmd, CALRAVEL.Tasks.TaskCommand)

        With CType(tc, ZabutLegacy.Calcara.TaskCommand).Args

            ' Clearing is required because the command object may still hold arguments from an
            ' earlier request. Order matters: entry 0 is the operation block and entry 1 is the
            ' password block.
            .Clear()
            .Add(objArr1)
            .Add(objArr2)

        End With

        ' The exception message is compared as exact text. If the driver words the ACK failure
        ' differently, the original exception propagates instead of "Wrong Password".
        Try
            tc.DriverRequest(e)
        Catch ex As Exception
            If ex.Message = "Errore di ricezione ACK0 ACK1" Then
                Throw New Exception("Wrong Password")
            Else
                Throw ex
            End If
        End Try

        ' Only the local reference is released. The caller's command object is left untouched.
        tc = Nothing

    End Sub

    ''' <summary>
    ''' Relies on SimpleReadRequest leaving the reply in RtnArgs item 0 with at least three bytes.
    ''' Those bytes are copied in order into the three fields of DispOpt. A shorter reply raises
    ''' IndexOutOfRangeException.
    ''' </summary>
    Protected Sub ReadDisplayOptions(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef DispOpt As C312_DisplayOptions)
        SimpleReadRequest(VARS_SM1W.VAR_DISPLAY_OPTIONS, cmd)
        Dim DispArr As Byte()
        DispArr = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs.Item(0), Byte())
        ' The fields are assigned through ByRef, so the caller's structure is updated in place.
        DispOpt.menu_level = DispArr(0)
        DispOpt.exit_timeout = DispArr(1)
        DispOpt.blank_time = DispArr(2)
    End Sub


    ''' <summary>
    ''' This is the mirror of ReadDisplayOptions. The byte order here must match the order the
    ''' reader expects: menu level, exit timeout, then blank time.
    ''' </summary>
    Protected Sub WriteDisplayOptions(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal DispOpt As C312_DisplayOptions)

        Const vprop As VARS_SM1W = VARS_SM1W.VAR_DISPLAY_OPTIONS

        Dim e As New TaskCommandEventArgs(CType(cmd, ZabutLegacy.Calcara.TaskCommand))

        ' The upper bound is 2, so the payload is three bytes.
        Dim objArr(2) As Byte
        objArr(0) = DispOpt.menu_level
        objArr(1) = DispOpt.exit_timeout
        objArr(2) = DispOpt.blank_time

        Dim tc = CType(cmd, CALRAVEL.Tasks.TaskCommand)

        With CType(tc, ZabutLegacy.Calcara.TaskCommand).Args

            ' The write command looked up for this variable ID goes first and the payload second.
            ' The driver reads the arguments in this order.
            .Clear()
            ' Comando di comunicazione
            .Add(WriteCommands(VARS_SM1W.VAR_DISPLAY_OPTIONS))

            .Add(objArr)

        End With

        ' The protocol settings are copied from the variable definition before the request, so the
        ' write uses the same configuration as that variable.
        tc.ProtocolConfig = _vars.ItemFromID(vprop).ProtocolConfig
        tc.DriverRequest(e)

    End Sub

    ''' <summary>
    ''' Returns only the first byte of the reply. Any extra bytes are ignored.
    ''' </summary>
    Protected Sub ReadSignal(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Sig As Byte)
        SimpleReadRequest(VARS_SM1W.VAR_SIGNAL, cmd)
        Dim signalArr As Byte()
        signalArr = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs.Item(0), Byte())
        Sig = signalArr(0)
    End Sub

    ''' <summary>
    ''' Builds a one-byte payload with the same command-then-payload layout and protocol-config step
    ''' as WriteDisplayOptions.
    ''' </summary>
    Protected Sub WriteSignal(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Sig As Byte)

        Const vprop As VARS_SM1W = VARS_SM1W.VAR_SIGNAL

        Dim e As New TaskCommandEventArgs(CType(cmd, ZabutLegacy.Calcara.TaskCommand))

        Dim objArr(0) As Byte
        objArr(0) = Sig

        Dim tc = CType(cmd, CALRAVEL.Tasks.TaskCommand)

        With CType(tc, ZabutLegacy.Calcara.TaskCommand).Args

            .Clear()
            ' Comando di comunicazione
            .Add(WriteCommands(VARS_SM1W.VAR_SIGNAL))

            .Add(objArr)

        End With

        tc.ProtocolConfig = _vars.ItemFromID(vprop).ProtocolConfig
        tc.DriverRequest(e)

    End Sub


    ''' <summary>
    ''' Unlike the other read helpers, this one builds its own argument list: the model read
    ''' command, an empty entry, and the byte 1. It then converts each reply byte to one character
    ''' with Chr.
    ''' </summary>
    Protected Sub ReadModelD9040(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef model As String)

        Dim e As TaskCommandEventArgs
        Dim tc = CType(cmd, ZabutLegacy.Calcara.TaskCommand)

        With tc.Args
            .Clear()
            .Add(ReadCommands(VARS_SM1W.VAR_MODEL))
            ' The Nothing placeholder keeps the byte 1 at argument index 2, where this request
            ' expects it.
            .Add(Nothing)
            .Add(CByte(1))
        End With

        e = New TaskCommandEventArgs(CType(cmd, ZabutLegacy.Calcara.TaskCommand))
        cmd.DriverRequest(e)

        ' The reply is taken from RtnArgs right after the request. A later request on the same
        ' command replaces it.
        Dim bArr As Byte() = CType(tc.RtnArgs.Item(0), Byte())

        Dim tmpModelName As String = String.Empty

        ' Produces one character per byte, so a three-byte reply gives a three-character name and
        ' an empty reply gives an empty string.
        For c As Integer = 0 To (bArr.Length - 1)
            tmpModelName = tmpModelName & Chr(bArr(c))
        Next

        model = tmpModelName

    End Sub

    ''' <summary>
    ''' Sends the same arguments as ReadModelD9040 plus a fourth byte 1. It reads no reply.
    ''' </summary>
    Protected Sub ResetD9040(ByVal cmd As CALRAVEL.Tasks.TaskCommand)

        Dim e As TaskCommandEventArgs
        Dim tc = CType(cmd, ZabutLegacy.Calcara.TaskCommand)

        With tc.Args
            .Clear()
            .Add(ReadCommands(VARS_SM1W.VAR_MODEL))
            .Add(Nothing)
            .Add(CByte(1))
            .Add(CByte(1))
        End With

        e = New TaskCommandEventArgs(CType(cmd, ZabutLegacy.Calcara.TaskCommand))
        cmd.DriverRequest(e)

    End Sub

    ''' <summary>
    ''' Overridable so derived device classes can report a different model string through the
    ''' "DeviceModel" log variable.
    ''' </summary>
    Protected Overridable Function GetDeviceModel() As String

        Return "SM1WC312"

    End Function


    ''' <summary>
    ''' Any name starting with "Ch" is handled first and never reaches the Select Case. An unknown
    ''' name returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object

        If Name.StartsWith("Ch") Then

            ' Parses the text after "Ch" as the channel number. For example, "Ch3" gives channel 3
            ' and variable ID 200 + 2 = 202. A bare "Ch" or a non-numeric suffix makes CInt throw.
            Dim channel As Integer = CInt(Name.Substring(2, Name.Length - 2))
            Dim chVar = _vars.ItemFromID(CShort(200 + (channel - 1)))
            Dim blocks As New List(Of DLBlock)

            ' Drains the channel's datalogger queue. Each call consumes the blocks it returns, so
            ' a second call only returns blocks queued since the first.
            While chVar.Datalogger.Blocks.Read()
                blocks.Add(chVar.Datalogger.Blocks.Dequeue())
            End While

            ' The block list is returned serialized as bytes, not as a list.
            Return BinSerializeEx.ObjectToBytes(blocks)

        End If

        Select Case Name

            Case "DeviceModel"
                Return GetDeviceModel()

            Case "AddressDriver"
                Return MyBase.Address

            Case "FullAddress"
                ' Joins the grandparent node's address and this device's address with an
                ' underscore. For example, addresses 5 and 12 give "5_12".
                Return MyBase.Parent.Parent.Address & "_" & MyBase.Address

            Case "LastLifeMsg"
                Return _lastLifeMessage

            Case "LifeMsgTime"
                Return _tempoLifeMessage

            Case "DownloadInProgress"
                Return _downloadInProgress

            Case "IsNewVersion"
                Return _isNewVersion

            Case "DeviceBooked"
                Return _deviceBooked

            Case "FineDati"
                Return _fineDati

            Case "StatoDownload"
                ' The download state is converted to a Byte so the caller receives a plain number.
                Return CType(StatoDownload, Byte)

            Case "DownloadProcessing"
                Return Me.IsDownloadInProcess()

            Case "DetectSleeping"
                Return _detectSleeping

            Case "IsVersion2_01"
                Return Me._isVersion2_01

            Case "IsVersion2_03"
                Return Me._isVersion2_03

            Case "IsVersion2_10"
                Return Me._isVersion2_10

            Case "FromFile"
                Return mFromFile

            Case "FileName"
                Return mFileName

            Case "HardwareVersion"
                Return Me._hardwareVersion

            Case "IsUsb"
                Return Me._isUSB


            Case Else

                Return Nothing

        End Select

    End Function


    ''' <summary>
    ''' Names that are not listed are ignored without error. Each conversion uses CBool or CByte, so
    ''' a value that cannot be converted throws to the caller.
    ''' </summary>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)

        Select Case Name

            Case "DeviceBooked"
                _deviceBooked = CBool(Value)
                ' The booking flag is set before SaveBookingInfo runs, so the saved state includes
                ' the new value.
                SaveBookingInfo()

            Case "FineDati"
                _fineDati = CBool(Value)

            Case "DetectSleeping"
                _detectSleeping = CBool(Value)

            Case "_calChannel"
                _calChannel = CByte(Value)

            Case "_rtChannel"
                _rtChannel = CByte(Value)

            Case "IsAlsoServer"
                ' This setting is stored on the driver of the grandparent node, not on this
                ' device.
                MyBase.Parent.Parent.Driver.IsAlsoServer = CBool(Value)

        End Select


    End Sub

    ''' <remarks>Lettura dello stato della var di polling</remarks>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object

        ' Any exception raised while resolving the variable or reading its properties is caught,
        ' and Nothing is returned instead.
        Try

            Dim v = MyBase.Vars.ItemFromID(VarName)

            Dim vprop As VARS_SM1W = CType(v.Address.EnumID, VARS_SM1W)

            Select Case vprop

                ' Only the variable IDs listed here answer property queries. Every other ID
                ' returns Nothing at the outer Case Else.
                Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_ERASE_RAM, VARS_SM1W.VAR_SENSOR_TYPE, VARS_SM1W.VAR_RESET_DEVICE, VARS_SM1W.VAR_START_CALIBRATION, VARS_SM1W.VAR_ALARMS, VARS_SM1W.VAR_RAW_SAMPLE, VARS_SM1W.VAR_UNCAL_SAMPLE, VARS_SM1W.VAR_SAMPLE, VARS_SM1W.VAR_RSSI, VARS_SM1W.VAR_DEBUG_ON, VARS_SM1W.VAR_DEBUG_OFF, VARS_SM1W.VAR_LIFEMESSAGE_TIME, VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE, VARS_SM1W.VAR_ACK_REC_TIMEOUT, VARS_SM1W.VAR_FORCE_DOWNLOAD, VARS_SM1W.VAR_BATTERY_STATUS, VARS_SM1W.VAR_PRINTER_SETTINGS, VARS_SM1W.VAR_PASSWORD, VARS_SM1W.VAR_DISPLAY_OPTIONS, VARS_SM1W.VAR_SIGNAL

                    Select Case PropName

                        Case "VarMon"
                            ' VarMon is returned as a Short. SetVarProp expects a Short and
                            ' converts it back to VAR_MON, so the two stay symmetric.
                            Return CShort(v.VarMon)

                        Case "Value"

                            'Le var multivalore restituiscono un oggetto serializzato
                            If vprop = VARS_SM1W.VAR_REALTIME_PARAMS _
                            Or vprop = VARS_SM1W.VAR_MISSION_PROPERTIES _
                            Or vprop = VARS_SM1W.VAR_OUT_PARAMS _
                            Or vprop = VARS_SM1W.VAR_DL_TRIGGERTIME _
                            Or vprop = VARS_SM1W.VAR_ALARMS _
                            Or vprop = VARS_SM1W.VAR_CALIBRATION_PARAMS _
                            Or vprop = VARS_SM1W.VAR_RAW_SAMPLE _
                            Or vprop = VARS_SM1W.VAR_UNCAL_SAMPLE _
                            Or vprop = VARS_SM1W.VAR_SAMPLE _
                            Or vprop = VARS_SM1W.VAR_BATTERY_STATUS _
                            Or vprop = VARS_SM1W.VAR_PRINTER_SETTINGS _
                            Or vprop = VARS_SM1W.VAR_SENSOR_TYPE _
                            Or vprop = VARS_SM1W.VAR_DISPLAY_OPTIONS Then

                                ' Multi-value variables are serialized to a byte array, which
                                ' callers must deserialize with BinSerializeEx. Single values are
                                ' returned as they are.
                                Return BinSerializeEx.ObjectToBytes(v.Value)

                            Else

                                Return v.Value

                            End If

                        Case "PolledValueAcquired"
                            Return v.PolledValueAcquired

                        Case "Interval"
                            Return v.Interval

                        Case "ValueIsValid"
                            Return v.ValueIsValid

                        Case Else
                            ' Property names not handled above are passed to the overridable hook
                            ' with the original variable name.
                            Return GetVarPropElse(VarName, PropName)

                    End Select

                Case Else
                    Return Nothing

            End Select

        Catch ex As Exception

            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Ottiene una proprietà di una variabile in modo "elastico"
    ''' </summary>
    ''' <param name="VarName">Nome della variabile</param>
    ''' <param name="PropName">Nome della proprietà</param>
    ''' <remarks>La sovrascrittura del metodo avviene a livello di derivazione concreta del device</remarks>
    Public Overridable Function GetVarPropElse(ByVal VarName As String, ByVal PropName As String) As Object

        ' Returns Nothing at this level until a derived class overrides it.
        Return Nothing

    End Function

    ''' <summary>
    ''' Imposta una prioprietà user-defined di una variabile
    ''' </summary>
    ''' <param name="VarName">Nome della variabile</param>
    ''' <param name="PropName">Nome della proprietà</param>
    ''' <param name="Value">Valore della proprietà</param>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)

        ' Exceptions are swallowed. A failed cast leaves the property unchanged, and the caller
        ' gets no error.
        Try

            Dim v = MyBase.Vars.ItemFromID(VarName)

            Dim vprop As VARS_SM1W = CType(v.Address.EnumID, VARS_SM1W)

            Select Case vprop

                ' Only these two variables accept VarMon and Interval here. Any other property
                ' name for them is ignored without reaching the hook.
                Case VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_BATTERY_STATUS

                    ' Alcune proprietà sono debolmente tipizzate ed il contenuto
                    ' è incapsulato in un oggetto
                    ' A cura del designer devono essere fortemente tipizzate
                    Select Case PropName
                        Case "VarMon"
                            ' Value must convert to Short before becoming a VAR_MON, matching the
                            ' Short that GetVarProp returns.
                            v.VarMon = CType(CType(Value, Short), VAR_MON)

                        Case "Interval"
                            v.Interval = CType(Value, Double)

                    End Select

                ' Every other variable ID is passed to SetVarPropElse, which does nothing in this
                ' class.
                Case Else
                    ' 07/02/2006
                    SetVarPropElse(VarName, PropName, Value)


            End Select

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Empty hook for derived classes, so unrecognized property writes do nothing at this level.
    ''' </summary>
    Public Overridable Sub SetVarPropElse(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)

    End Sub

    ''' <summary>
    ''' 31/03/2005:07/01/2015:Modificata per supportare varmon=STD
    ''' </summary>
    ''' <param name="VarName"></param>
    ''' <remarks>Invocata dal metodo ReadPolledVars().
    ''' Al metodo vengono passati i parametri in ingresso necessari; in uscita vengono ritornati il codice di ritorno dell'esecuzione del task
    ''' ed il valore letto/convertito.
    ''' </remarks>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult

        ' There is no Try here. An exception from resolving the variable or from the read
        ' propagates to the caller.
        Dim v = MyBase.Vars.ItemFromID(VarName)
        Dim vprop As VARS_SM1W = CType(v.Address.EnumID, VARS_SM1W)

        Select Case vprop

            ' #### VARIABILI SEMPLICI ####
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_ERASE_RAM, VARS_SM1W.VAR_SENSOR_TYPE, VARS_SM1W.VAR_RESET_DEVICE, VARS_SM1W.VAR_START_CALIBRATION, VARS_SM1W.VAR_ALARMS, VARS_SM1W.VAR_RAW_SAMPLE, VARS_SM1W.VAR_UNCAL_SAMPLE, VARS_SM1W.VAR_SAMPLE, VARS_SM1W.VAR_RSSI, VARS_SM1W.VAR_DEBUG_ON, VARS_SM1W.VAR_DEBUG_OFF, VARS_SM1W.VAR_LIFEMESSAGE_TIME, VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE, VARS_SM1W.VAR_ACK_REC_TIMEOUT, VARS_SM1W.VAR_FORCE_DOWNLOAD, VARS_SM1W.VAR_BATTERY_STATUS, VARS_SM1W.VAR_PRINTER_SETTINGS, VARS_SM1W.VAR_DISPLAY_OPTIONS, VARS_SM1W.VAR_SIGNAL

                ' The listed variables are read through the variable itself, with an empty
                ' argument list.
                Return v.Read(New ArrayList)

            Case Else
                ' Other IDs go to the hook, which returns Nothing here, so the caller gets no task
                ' result.
                Return ExecuteVarReadElse(VarName)

        End Select

    End Function

    ''' <summary>
    ''' Returns Nothing until a derived class overrides it.
    ''' </summary>
    Public Overridable Function ExecuteVarReadElse(ByVal VarName As String) As TaskAsyncResult

        Return Nothing

    End Function

    ''' <summary>
    ''' 23/02/2006:Scrittura di variabili monitorabili e non monitorabili
    ''' </summary>
    ''' <param name="VarName">Nome della variabile da scrivere</param>
    ''' <param name="Value">Valore da scrivere</param>
    ''' <remarks>
    ''' Al metodo vengono passati i parametri in ingresso necessari; in uscita vengono ritornati il codice
    ''' di ritorno dell'esecuzione del task ed il valore scritto.
    ''' </remarks>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult

        ' Value must already be in the form the variable expects. For the serialized types below,
        ' that form is a Byte array.
        Dim v = MyBase.Vars.ItemFromID(VarName)
        Dim vprop As VARS_SM1W = CType(v.Address.EnumID, VARS_SM1W)

        Select Case vprop

            ' #### VARIABILI SEMPLICI ####
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_SENSOR_TYPE, VARS_SM1W.VAR_START_MISSION, VARS_SM1W.VAR_STOP_MISSION, VARS_SM1W.VAR_ALARMS, VARS_SM1W.VAR_LIFEMESSAGE_TIME, VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE, VARS_SM1W.VAR_ACK_REC_TIMEOUT, VARS_SM1W.VAR_MISSION_AUTO_PARAMS, VARS_SM1W.VAR_BATTERY_STATUS, VARS_SM1W.VAR_PRINTER_SETTINGS, VARS_SM1W.VAR_PASSWORD, VARS_SM1W.VAR_DISPLAY_OPTIONS, VARS_SM1W.VAR_SIGNAL

                ' The variable's Write receives the value as the single element of this list.
                Dim ar As New ArrayList

                If vprop = VARS_SM1W.VAR_MISSION_PROPERTIES _
                Or vprop = VARS_SM1W.VAR_OUT_PARAMS _
                Or vprop = VARS_SM1W.VAR_DL_TRIGGERTIME _
                Or vprop = VARS_SM1W.VAR_ALARMS _
                Or vprop = VARS_SM1W.VAR_CALIBRATION_PARAMS _
                Or vprop = VARS_SM1W.VAR_PRINTER_SETTINGS _
                Or vprop = VARS_SM1W.VAR_PASSWORD _
                Or vprop = VARS_SM1W.VAR_DISPLAY_OPTIONS Then

                    ' Byte arrays from callers are deserialized back into objects before writing.
                    ' A non-array value makes the CType throw InvalidCastException, which is not
                    ' caught here.
                    ar.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))

                ElseIf Me._isVersion2_03 AndAlso vprop = VARS_SM1W.VAR_SENSOR_TYPE Then

                    ' 20170707 GESTIONE NUOVI CANALI INGRESSI WIFI
                    ' 1.3.74 LA VARIABILE CANALI INGRESSO E' DI TIPO SensOutModelSettings ED E' STATA SERIALIZZATA
                    ar.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))

                Else

                    ' All other values, including the sensor type when _isVersion2_03 is False,
                    ' are passed through unchanged.
                    ar.Add(Value)

                End If

                ' Returns the task result from the variable's own write.
                Return v.Write(ar)

            Case Else
                ' Unlisted IDs go to the overridable hook, which returns Nothing in this class.
                Return ExecuteVarWriteElse(VarName, Value)

        End Select

    End Function

    ''' <summary>
    ''' Scrive un variabile con valore "elastico"
    ''' </summary>
    ''' <param name="VarName">Nome della variabile</param>
    ''' <param name="Value">Valore</param>
    Public Overridable Function ExecuteVarWriteElse(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult

        ' Returns Nothing here. Derived devices override it to write extra variables.
        Return Nothing

    End Function

    ''' <summary>
    ''' Recupera un'istanza di un oggetto di ascolto per la tipologia di device
    ''' </summary>
    ''' <param name="configPort">Configurazione di porta</param>
    ''' <remarks>La classe di base restituisce un valore nullo, le derivazioni concrete invece 
    ''' restituiscono un'istanza di un oggetto di ascolto
    ''' </remarks>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener

        ' No client listener is created for this device, so callers receive Nothing.
        Return Nothing

    End Function

    ''' <summary>
    ''' Each access loads and initializes a new window instance from the UI library.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
        Get
            ' The window is looked up by assembly file name and type name, then initialized with
            ' an empty string and this device passed twice.
            Dim idw As iDeviceWindow = MyBase.LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WC312_2")
            idw.Init("", Me, Me)
            ' During a network scan, the device address is stored on the driver. CInt requires
            ' that address to be numeric.
            If MyBase.IsNetScan Then
                'Prelevo la variabile di driver "DeviceWindowAddress" (INTERFACCIA DEVICE)
                MyBase.Parent.Parent.Driver.DeviceWindowAddress = CInt(MyBase.Address)
            End If
            ' The window is returned even when no network scan is running. In that case the
            ' driver's DeviceWindowAddress is left as it was.
            Return idw
        End Get
    End Property

#End Region

End Class
#End If
