Imports PeldedorLegacy.Dorsara
Imports PeldedorLegacy.PeldedorFunctions.ZF
Imports CALRAVEL.Exceptions
Imports CALRAVEL
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Metabase
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.C308.Tasks

Namespace Devices

    ' Name:         enum device_origin_LDP
    '               
    ' Candidates:
    ' Usage:
    '		how the device was introduced in the database
    ' Side Effects:
    '----------------------------------------------------------------------------
    Public Enum DEVICE_ORIGIN_C308 As Short
        DO_FIELD = 0   ' added automatically by discovery
        DO_FILE = 1   ' added by import from file
    End Enum

    ' Name:        enum DEVICE_MODEL_LDP
    '               
    ' Candidates:
    ' Usage:
    '		identify hw model and their performanced variables
    ' Side Effects:
    '----------------------------------------------------------------------------

    <DriverMetaDevicesAttribute("C308 CALRAVEL Driver")> _
    Public Enum DEVICE_MODEL_C308 As Short
        ''' <summary>
        ''' The driver acts only on B21 and B22; a DM_UNKNOWN device gets no hardware call and no
        ''' error.
        ''' </summary>
        DM_UNKNOWN = 0
        DM_C308_B21 = 1
        DM_C308_B22 = 2
    End Enum

    ' Name:        enum VARS_LDP
    ' Candidates:
    ' Usage:
    '		declaration common vars id
    ' Side Effects:
    '----------------------------------------------------------------------------
    Public Enum VARS_C308
        ' system group
        VAR_SERIAL_NUMBER

        ' Common variables
        VAR_MODEL
        ''' <summary>
        ''' Members have implicit values counted from 0 in declaration order (VAR_SERIAL_NUMBER = 0,
        ''' VAR_MODEL = 1, VAR_SETUP_PARAMS = 2, and so on). Inserting or reordering members shifts
        ''' every later value.
        ''' </summary>
        VAR_SETUP_PARAMS
        VAR_START
        VAR_TEMPLOG
        VAR_DISABLE_CLOCK
        VAR_DEVICE_CONNECTED

        VAR_CLEAR_MISSION
        ''' <summary>
        ''' NetRequest has no case for this var or for VAR_MODEL, so reading either completes with
        ''' empty RtnArgs and no error.
        ''' </summary>
        VAR_MISSION_INPROGRESS
        ''' <summary>
        ''' Supported only on B22; on B21 reading it throws NOTSUPPORTED.
        ''' </summary>
        VAR_BATTERY


    End Enum
End Namespace
