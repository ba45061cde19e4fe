''' <summary>
''' The pulse counter window's protected pages, by their tab index once LoadAfterModelDetecting has
''' put setup, datalogger and printer after the real-time page.
''' </summary>
Public Enum ModbusCtlIndex
    Setup = 2
    Datalogger = 3
    Printer = 4
End Enum
