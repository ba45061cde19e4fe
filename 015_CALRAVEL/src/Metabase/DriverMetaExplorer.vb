Imports System.Collections.Generic
Imports System.Reflection
Imports ZabutLegacy.Calcara
Imports CALRAVEL.Metabase

Namespace Metabase
    ''' <summary>
    ''' Marks an enum whose fields describe the devices of a driver.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Enum)>
    Public NotInheritable Class DriverMetaDevicesAttribute
        Inherits Attribute
        Private _name As String
        ''' <summary>
        ''' The explorer only tests whether this attribute is present on an enum, so the stored name
        ''' is exposed solely through the Name property.
        ''' </summary>
        Public Sub New(ByVal name As String)
            Me._name = name
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return Me._name
            End Get
        End Property
    End Class
    ''' <summary>
    ''' ID becomes the key in DriverMetaExplorer.Devices.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field)>
    Public NotInheritable Class DriverMetaDeviceAttribute
        Inherits Attribute
        ''' <summary>
        ''' ID and Name are set as named arguments where the attribute is applied; if ID is left
        ''' Nothing, LoadDevices fills it with the enum member's name, so a member Pump with no ID
        ''' is keyed "Pump".
        ''' </summary>
        Public ID As String
        Public Name As String
        Sub New()
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Field)>
    Public NotInheritable Class DriverMetaVarBehaviourAttribute
        Inherits Attribute
    End Class

    <AttributeUsage(AttributeTargets.Enum)>
    Public NotInheritable Class DriverVarsAttribute

        Inherits Attribute
        Sub New()
        End Sub
    End Class
    <AttributeUsage(AttributeTargets.Field)>
    Public NotInheritable Class DriverMetaVarAttribute
        Inherits Attribute

        Private _vars As New List(Of DriverMetaVarBehaviourAttribute)
        ''' <summary>
        ''' The ParamArray copies the behaviours into the list in the order they were written; with
        ''' no arguments the list stays empty.
        ''' </summary>
        Public Sub New(ByVal ParamArray behaviours As DriverMetaVarBehaviourAttribute())
            For Each item In behaviours
                _vars.Add(item)
            Next
        End Sub
        ''' <summary>
        ''' Returns the list instance itself, not a copy, so callers that change it change the
        ''' attribute's contents.
        ''' </summary>
        Public ReadOnly Property Behaviours As List(Of DriverMetaVarBehaviourAttribute)
            Get
                Return _vars
            End Get
        End Property

    End Class
    Public Class DriverMetaVar
        Public Name As String
        Public ID As String
        ''' <summary>
        ''' The Friend constructor means only code in the same assembly can create instances.
        ''' </summary>
        Friend Sub New()

        End Sub
    End Class
    Public Class DriverMetaDevice
        Public ID As String
        Public Name As String
        Public Vars As New List(Of DriverMetaVar)
        ''' <summary>
        ''' ID and Name are copied from the attribute after LoadDevices has already filled in a
        ''' missing ID.
        ''' </summary>
        Friend Sub New(ByVal ddia As DriverMetaDeviceAttribute)
            Me.ID = ddia.ID
            Me.Name = ddia.Name
        End Sub
    End Class
    ''' <summary>
    ''' Scans every type in a driver assembly. Enums marked with DriverMetaDevices fill Devices.
    ''' </summary>
    Public Class DriverMetaExplorer
        Public AssemblyName As String
        ''' <summary>
        ''' The dictionary uses the default string comparer, so keys that differ only in case count
        ''' as separate devices.
        ''' </summary>
        Public Devices As New Dictionary(Of String, DriverMetaDevice)
#Region "New"
        Public Sub New(ByVal asmFilePathName As String)
            ' The path is turned into an Assembly first, and all scanning is then done by the
            ' Assembly constructor.
            Me.New(AssemblyEx.LoadAssembly(asmFilePathName))
        End Sub
        Public Sub New(ByVal asm As Assembly)
            ' GetTypes throws ReflectionTypeLoadException if any type in the assembly cannot be
            ' loaded.
            For Each tp As Type In asm.GetTypes()
                ' A type carrying both marker attributes is passed to both LoadDevices and
                ' LoadVars, one call for each attribute found.
                For Each att As Attribute In Attribute.GetCustomAttributes(tp)
                    If TypeOf att Is DriverMetaDevicesAttribute Then
                        Me.LoadDevices(tp)
                    ElseIf TypeOf att Is DriverVarsAttribute Then
                        Me.LoadVars(tp)
                    End If
                Next
            Next
        End Sub
#End Region
#Region "Metodi di caricamento"
        Private Sub LoadDevices(ByVal tp As Type)
            ' AttributeUsage already restricts the marker to enums, but this check still rejects
            ' any non-enum type that reaches the method.
            If Not tp.IsEnum Then
                Throw New ArgumentException("Non-enum type passed to LoadDevices()")
            End If
            ' Each value is turned back into a member name with ToString, and that name is used to
            ' fetch the field; enum members that share a value can resolve to the same name.
            For Each v As Object In [Enum].GetValues(tp)
                ' Because the attribute type is passed as a filter, the returned array is typed
                ' for it, so the CType cast holds; False leaves out inherited attributes.
                Dim ddia() As DriverMetaDeviceAttribute = CType(tp.GetField(v.ToString).GetCustomAttributes(GetType(DriverMetaDeviceAttribute), False), DriverMetaDeviceAttribute())
                If ddia.Length > 0 Then
                    ' Fields without the attribute are skipped. An attribute without ID takes the
                    ' field's name; a duplicate ID makes Dictionary.Add throw.
                    If ddia(0).ID Is Nothing Then ddia(0).ID = v.ToString
                    Me.Devices.Add(ddia(0).ID, New DriverMetaDevice(ddia(0)))
                End If
            Next
        End Sub
        Private Sub LoadVars(ByVal tp As Type)
            If Not tp.IsEnum Then
                Throw New ArgumentException("Non-enum type passed to LoadVars()")
            End If
            For Each v As Object In [Enum].GetValues(tp)
                ' Each member's DriverMetaVarAttribute array is looked up the same way as in
                ' LoadDevices.
                Dim dmva() As DriverMetaVarAttribute = CType(tp.GetField(v.ToString).GetCustomAttributes(GetType(DriverMetaVarAttribute), False), DriverMetaVarAttribute())
            Next
        End Sub
#End Region
    End Class
End Namespace
