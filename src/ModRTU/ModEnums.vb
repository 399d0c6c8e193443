Namespace ModRTU

    ''' <summary>
    ''' The Modbus table a request addresses.
    ''' </summary>
    Public Enum ModFile
        HoldingRegister
    End Enum

    ''' <summary>
    ''' Modbus function codes. parseResponse stores the reply's function byte as one of these.
    ''' </summary>
    Public Enum FunctionCode
        ReadMultipleRegisters = 3
        WriteMultipleRegisters = 16
    End Enum

End Namespace
