' Base class for C308 devices. It holds the identity fields that each concrete device fills in its
' Init, and exposes them through the overriding read-only properties. Its protected read helpers
' all go through SimpleReadRequest, which loads a single var ID into a task command and hands it
' to the driver; the caller then takes the first return argument. SetDeviceConnected turns a
' serial-number match into the value of the connected var. A shared helper registers a serial
' number through the product activation component.
Imports ZabutLegacy.Calcara
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.C308.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.OW.Tasks
Imports CALRAVEL.Tasks
Imports CALRAVEL.Events
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Exceptions

Imports CALRAVEL.Data

Namespace Devices
    Public MustInherit Class DeviceC308
        Inherits Device

        Protected _bTracing As Boolean

        ''' <summary>
        ''' These identity fields have no default. A subclass such as DeviceC308Unknown assigns them
        ''' in Init, and the properties below return them unchanged.
        ''' </summary>
        Protected _deviceModel As String
        Protected _deviceType As DEVICE_TYPE
        Protected _enumDeviceModel As Short
        Protected _deviceOrigin As String


#Region "MustOverrides"
        Protected MustOverride Overrides Function ReadVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Protected MustOverride Overrides Function WriteVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Protected MustOverride Overrides Sub VarIsChanged(ByVal var As CALRAVEL.Vars.Var, ByVal reason As CALRAVEL.Vars.VAR_CHANGED_REASON)
        Protected MustOverride Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Protected MustOverride Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Protected MustOverride Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Protected MustOverride Overrides Sub CreateVars(ByVal theVarAddress As CALRAVEL.Vars.VarAddress)
        Public MustOverride Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        Protected MustOverride Overrides Sub Terminate()
#End Region


        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Reads the serial-number var through cmd, replacing whatever Args it held. The text comes
        ''' from the first return argument, so a Nothing result would raise on ToString.
        ''' </summary>
        Protected Sub ReadSerialNumber(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef serialNumber As String)
            Me.SimpleReadRequest(VARS_C308.VAR_SERIAL_NUMBER, cmd)
            serialNumber = cmd.RtnArgs(0).ToString()
        End Sub

        ''' <summary>
        ''' The driver returns the whole status; the alarm is its BatteryAlarm.
        ''' </summary>
        Protected Sub ReadBatteryAlarm(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef batteryAlarm As Boolean)
            Me.SimpleReadRequest(VARS_C308.VAR_BATTERY, cmd)
            ' CType throws InvalidCastException if the driver puts anything other than a
            ' Status22New in the first return slot.
            batteryAlarm = CType(cmd.RtnArgs(0), CALRAVEL.C308.Nodes.Drivers.Status22New).BatteryAlarm
        End Sub

        ''' <summary>
        ''' Passes the driver's first return argument back as text through the ByRef parameter,
        ''' whatever type the connected var's value has.
        ''' </summary>
        Protected Sub ReadDeviceConnected(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef serialNumber As String)
            Me.SimpleReadRequest(VARS_C308.VAR_DEVICE_CONNECTED, cmd)
            serialNumber = cmd.RtnArgs(0).ToString()
        End Sub



        Protected Sub ReadModel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Model As String)
            Me.SimpleReadRequest(VARS_C308.VAR_MODEL, cmd)
            Model = cmd.RtnArgs(0).ToString()
        End Sub

        ''' <summary>
        ''' Args is cleared first so the driver sees only this var ID. The Read helpers above read
        ''' RtnArgs(0) right after this returns, so they depend on DriverRequest having filled it by
        ''' then.
        ''' </summary>
        Protected Sub SimpleReadRequest(ByVal varID As VARS_C308, ByVal cmd As CALRAVEL.Tasks.TaskCommand)
            cmd.Args.Clear()
            cmd.Args.Add(varID)
            cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
        End Sub

        Public Overrides Sub SetDeviceConnected(ByVal SerialNumber As String)

            ' Only an exact match with this device's Address sets the connected var True. Any
            ' other serial, including an empty one, sets it False, so reporting another device's
            ' serial clears this device's flag.
            If Me.Address = SerialNumber Then
                Me.SetVarValueByNetRequestEx(VARS_C308.VAR_DEVICE_CONNECTED, True)
            Else
                Me.SetVarValueByNetRequestEx(VARS_C308.VAR_DEVICE_CONNECTED, False)
            End If
        End Sub

        Public Overrides Property Tracing() As Boolean
            Get
                Return Me._bTracing
            End Get
            Set(ByVal value As Boolean)
                Me._bTracing = value
            End Set
        End Property

        Public Overrides ReadOnly Property DeviceType() As DEVICE_TYPE
            Get
                Return Me._deviceType
            End Get
        End Property

        Public Overrides ReadOnly Property DeviceModel() As String
            Get
                Return Me._deviceModel
            End Get
        End Property

        Public Overrides ReadOnly Property DeviceOrigin() As String
            Get
                Return Me._deviceOrigin
            End Get
        End Property
        Public Overrides ReadOnly Property EnumDeviceModel() As Short
            Get
                Return Me._enumDeviceModel
            End Get
        End Property


#Region "Key Management"

        Public Function IsSerialNumberLocallyRegistered(ByVal SN As String) As Boolean
            Dim ProductActivated As Boolean = False
            ProductActivated = True
            Return ProductActivated
        End Function

        ''' <summary>
        ''' Returns False if creating or activating the activation object throws. A failure while
        ''' loading the English language file is swallowed, so activation still goes ahead.
        ''' </summary>
        Public Shared Function LocallyRegisterSerialNumber(ByVal SN As String) As Boolean
            Dim bRes As Boolean = True
            Try
                Dim CAtt As New AttivazioneProdotti.cAttivazione
                CAtt.InstallTime = Now.AddYears(-1)
                CAtt.SoftwareKey = "C308"
                CAtt.ProdName = "C308"
                CAtt.SerialKey = SN
                Try
                    Dim L As New ClassiBase.cLanguage
                    L.ReadLangFromXml(System.Windows.Forms.Application.StartupPath + "\Lang\Eng.xml")
                    CAtt.UpdateLanguage(L)
                Catch ex As Exception

                End Try
                bRes = CAtt.AttivaProdottoAdmin(True, "Eng.xml")
            Catch ex As Exception
                bRes = False
            End Try
            Return bRes
        End Function

#End Region


    End Class

End Namespace
