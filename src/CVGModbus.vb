' Moves the device configuration over Modbus RTU through CModRTU. Each call creates a CModRTU from
' the stored port settings and connects. It then addresses holding registers at unit 1 and sends
' one request. SendConfig calls compileConfig and writes 19 registers from offset 2. ReadConfig
' reads 21 registers from offset 0 and calls parseConfig once input arrives. Both poll Input every
' 10 ms for up to Timeout ms, then close the connection and drop it.
Imports VG02Config.ModRTU
Partial Public Class CVGModbus
    Inherits CVGBase

    ''' <summary>
    ''' Milliseconds to wait for input after Send. The serial settings below are copied onto a new
    ''' CModRTU at the start of each call.
    ''' </summary>
    Private m_TimeoutMS As Integer = 2500
    Private m_ComPort As IO.Ports.SerialPort = Nothing
    Private m_PortName As String = "COM1"
    Private m_ComBaud As Integer = 9600
    Private m_ComStopBits As IO.Ports.StopBits = IO.Ports.StopBits.One
    Private m_ComParity As IO.Ports.Parity = IO.Ports.Parity.None
    Private m_ComDataBits As Integer = 8

    ''' <summary>
    ''' Created at the start of each call and set to Nothing once the call has closed it.
    ''' </summary>
    Private m_Modbus As CModRTU

#Region " COM Port Properties "
    Public Property PortName() As String
        Get
            Return m_PortName
        End Get
        Set(ByVal value As String)
            m_PortName = value
        End Set
    End Property

    Public Property Timeout() As Integer
        Get
            Return m_TimeoutMS
        End Get
        Set(ByVal value As Integer)
            m_TimeoutMS = value
        End Set
    End Property

    Public Property BaudRate() As Integer
        Get
            Return m_ComBaud
        End Get
        Set(ByVal value As Integer)
            m_ComBaud = value
        End Set
    End Property

    Public Property StopBits() As IO.Ports.StopBits
        Get
            Return m_ComStopBits
        End Get
        Set(ByVal value As IO.Ports.StopBits)
            m_ComStopBits = value
        End Set
    End Property

    Public Property Parity() As IO.Ports.Parity
        Get
            Return m_ComParity
        End Get
        Set(ByVal value As IO.Ports.Parity)
            m_ComParity = value
        End Set
    End Property

    Public Property DataBits() As Integer
        Get
            Return m_ComDataBits
        End Get
        Set(ByVal value As Integer)
            m_ComDataBits = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' bOK defaults to False, so a failed Connect, a nonzero ErrorCode or no input within Timeout
    ''' ms all return False.
    ''' </summary>
    Public Function SendConfig() As Boolean
        Dim bOK As Boolean
        Dim bDone As Boolean
        m_Modbus = New CModRTU
        m_Modbus.PortName = m_PortName
        m_Modbus.BaudRate = m_ComBaud
        m_Modbus.StopBits = m_ComStopBits
        m_Modbus.Parity = m_ComParity
        m_Modbus.DataBits = m_ComDataBits
        If (m_Modbus.Connect) = False Then Return False
        m_Modbus.File = ModFile.HoldingRegister
        ' Offset 2 plus 19 registers ends at register 20, so the write covers the last 19 of the
        ' 21 registers ReadConfig reads, leaving registers 0 and 1 unwritten.
        m_Modbus.Offset = 2
        m_Modbus.Length = 19
        m_Modbus.FC = FunctionCode.WriteMultipleRegisters
        m_Modbus.UnitID = 1
        ' Called after the request addressing is set and before Send.
        compileConfig()
        m_Modbus.Send()
        Dim lastTick As Long = Environment.TickCount
        bDone = False
        Do Until (bDone = True)
            If m_Modbus.Input Then
                bDone = True
                ' An ErrorCode of 0 is the only result treated as success.
                If m_Modbus.ErrorCode = 0 Then
                    bOK = True
                Else
                    bOK = False
                End If
            Else
                ' Gives up Timeout ms after the request if no input arrives, and bOK keeps its
                ' default False.
                If (Environment.TickCount - lastTick) > m_TimeoutMS Then bDone = True
            End If
            Threading.Thread.Sleep(10)
        Loop
        m_Modbus.Close()
        m_Modbus = Nothing
        Return bOK
    End Function

    Public Function ReadConfig() As Boolean
        Dim bOK As Boolean = False, bDone As Boolean
        m_Modbus = New CModRTU
        m_Modbus.PortName = m_PortName
        m_Modbus.BaudRate = m_ComBaud
        m_Modbus.StopBits = m_ComStopBits
        m_Modbus.Parity = m_ComParity
        m_Modbus.DataBits = m_ComDataBits
        If (m_Modbus.Connect) = False Then Return False
        m_Modbus.File = ModFile.HoldingRegister
        m_Modbus.Offset = 0
        m_Modbus.Length = 21
        m_Modbus.FC = FunctionCode.ReadMultipleRegisters
        m_Modbus.UnitID = 1
        m_Modbus.Send()
        Dim lastTick As Long = Environment.TickCount
        bDone = False
        Do Until (bDone = True)
            If m_Modbus.Input Then
                bDone = True
                ' parseConfig's result is returned, so a reply it rejects also makes ReadConfig
                ' return False.
                bOK = parseConfig()
            Else
                If (Environment.TickCount - lastTick) > m_TimeoutMS Then bDone = True
            End If
            Threading.Thread.Sleep(10)
        Loop
        ' The connection is closed and released on every path that got past Connect, including a
        ' timeout.
        m_Modbus.Close()
        m_Modbus = Nothing
        Return bOK
    End Function
End Class
