''' <summary>
''' Moves the device configuration over a serial port as plain ASCII text. SendConfig writes a
''' command line built from the inherited settings, and ReadConfig sends the single byte &amp;H3 and
''' parses the text reply back into those settings. Each call opens a new SerialPort and starts a
''' background Read thread that appends incoming bytes to a shared receive buffer. It then polls
''' that buffer until a reply is recognised or Timeout ms pass, and stops the reader and closes the
''' port before returning. The port, buffers, flag, mutex and thread are Shared, so every instance
''' uses one port and one receive buffer.
''' </summary>
Public Class CVGLegacy
    Inherits CVGBase

#Region " COM Port Properites "
    ''' <summary>
    ''' Milliseconds handleRead and handleWrite keep polling for a reply; separate from the port's
    ''' own 1000 ms read and write timeouts set on each open.
    ''' </summary>
    Private m_TimeoutMS As Integer = 2500
    ''' <summary>
    ''' These serial settings are copied onto a SerialPort only when SendConfig or ReadConfig
    ''' creates one, so a change takes effect on the next call.
    ''' </summary>
    Private m_PortName As String = "COM1"
    Private m_ComBaud As Integer = 9600
    Private m_ComStopBits As IO.Ports.StopBits = IO.Ports.StopBits.One
    Private m_ComParity As IO.Ports.Parity = IO.Ports.Parity.None
    Private m_ComDataBits As Integer = 8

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

    Private Shared m_ComPort As IO.Ports.SerialPort = Nothing
    ''' <summary>
    ''' compileConfig replaces this array with the encoded command text, while ReadConfig overwrites
    ''' only element 0; m_txLength is the count of bytes to write.
    ''' </summary>
    Private Shared m_txBuffer(100) As Byte, m_txLength As Integer = 0
    ''' <summary>
    ''' Holds 301 bytes, filled from index 0 by Read, with m_rxLength as the count received so far;
    ''' both calls reset the count to 0 before starting the reader.
    ''' </summary>
    Private Shared m_rxBuffer(300) As Byte, m_rxLength As Integer = 0

    ''' <summary>
    ''' Read loops while this is True; the callers set it True before starting the thread and False
    ''' to make it exit.
    ''' </summary>
    Private Shared m_bContinue As Boolean = False
    ''' <summary>
    ''' Read holds this around each read-and-append, so a chunk's bytes and the new m_rxLength are
    ''' stored together.
    ''' </summary>
    Private Shared m_rxMutex As New System.Threading.Mutex
    Private Shared m_threadRead As Threading.Thread = Nothing

    ''' <summary>
    ''' Each pass locks the mutex, reads up to 50 bytes into a local buffer, copies them to the end
    ''' of m_rxBuffer and advances m_rxLength. For example, with m_rxLength 10 and cnt 7, bytes land
    ''' at 10 to 16 and the length becomes 17.
    ''' </summary>
    Private Shared Sub Read()
        Dim inBuffer(50) As Byte
        Dim cnt As Integer = 0
        Do Until m_bContinue = False
            m_rxMutex.WaitOne()
            If m_ComPort Is Nothing = False Then
                Try
                    ' Blocks for up to the port's ReadTimeout (1000 ms). The timeout exception
                    ' falls into the empty Catch, so on a quiet line the loop rechecks m_bContinue
                    ' about once a second.
                    cnt = m_ComPort.Read(inBuffer, 0, 50)
                    If cnt > 0 Then
                        For i As Integer = 0 To cnt - 1
                            m_rxBuffer(m_rxLength + i) = inBuffer(i)
                        Next
                        m_rxLength += cnt
                    End If
                Catch ex As Exception
                End Try
            End If
            m_rxMutex.ReleaseMutex()
        Loop
    End Sub

    ''' <summary>
    ''' Reads the next token from m_rxBuffer. It skips bytes of code 32 or lower (spaces, CR,
    ''' control bytes), then collects bytes above 32 as characters into MyVal. It returns the index
    ''' just past the token. For example, "  0.05 0.2" from index 0 gives "0.05" and returns 6.
    ''' </summary>
    Private Function getValue(ByRef MyVal As String, ByVal StartIndex As Integer) As Integer
        Dim i As Integer = StartIndex
        Dim s As String = ""

        Do While m_rxBuffer(i) <= 32
            i += 1
        Loop

        Do While m_rxBuffer(i) > 32
            Try
                s = s & Chr(m_rxBuffer(i))
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
            i += 1
        Loop
        MyVal = s
        Return i
    End Function

    ''' <summary>
    ''' Builds the command as text: &amp;H10, the NumInputs digit, two unit letters, then six
    ''' numbers separated by spaces and ended by CR. The result goes to m_txBuffer and m_txLength.
    ''' </summary>
    Private Function compileConfig() As Boolean
        Dim myTxString(30) As Byte
        myTxString(0) = &H10
        ' Only the first character of NumInputs' text is sent, matching parseConfig, which reads
        ' the value back as one digit.
        myTxString(1) = Asc(NumInputs.ToString)
        myTxString(2) = &H20

        ' TimeMS sends "t f", MPS sends "v m", and any other unit value sends "v f", which
        ' parseConfig reads back as FPS.
        If CalcUnits = VGUnits.TimeMS Then
            myTxString(3) = &H74
            myTxString(4) = &H20
            myTxString(5) = &H66
        ElseIf CalcUnits = VGUnits.MPS Then
            myTxString(3) = &H76
            myTxString(4) = &H20
            myTxString(5) = &H6D
        Else
            myTxString(3) = &H76
            myTxString(4) = &H20
            myTxString(5) = &H66
        End If

        myTxString(6) = &H20

        Dim st As String = ""
        Dim i As Integer = 0

        For i = 0 To 6
            st = st & Chr(myTxString(i))
        Next

        ' Str leaves a leading space before non-negative numbers, so fields can be two spaces
        ' apart, which getValue skips. The order D, RD, hTotal, hEntry, LIN, Angle matches
        ' parseConfig.
        st = st & Str(D) & " "
        st = st & Str(RD) & " "
        st = st & Str(hTotal) & " "
        st = st & Str(hEntry) & " "
        st = st & Str(LIN) & " "
        st = st & Str(Angle) & Chr(13)

        ' ASCII encoding gives one byte per character, so st.Length equals the byte count written
        ' by SendConfig.
        m_txBuffer = System.Text.Encoding.ASCII.GetBytes(st)
        m_txLength = st.Length
    End Function

    ''' <summary>
    ''' Parses the reply in place from index 0. It skips to the first byte at or above "0", which
    ''' also passes the leading &amp;H3, takes that single byte as NumInputs, reads the unit
    ''' letters, then reads six numeric tokens with getValue.
    ''' </summary>
    Private Function parseConfig() As Boolean
            Dim i As Integer = 0

            '5 v t f 0.05000 0.05000 0.20000 0.80000 0.00000 90.00000
            Do Until m_rxBuffer(i) >= &H30
                i += 1
            Loop
            ' Val of one character yields that digit, or 0 if the character is not a digit.
            NumInputs = Val(Chr(m_rxBuffer(i)))
            i += 2
            Select Case m_rxBuffer(i)
                Case &H74   '"t"
                    CalcUnits = VGUnits.TimeMS
                    i += 2
                Case &H76   '"v"
                    i += 2
                    If m_rxBuffer(i) = &H66 Then    '"f"
                        CalcUnits = VGUnits.FPS
                    ElseIf m_rxBuffer(i) = &H6D Then    '"m"
                        CalcUnits = VGUnits.MPS
                    Else
                        MessageBox.Show("LEGERRV: An improper response was received from the VG02. Please check the device and try again.")
                        Return False
                    End If
                Case Else
                    MessageBox.Show("LEGERRT: An improper response was received from the VG02. Please check the device and try again.")
                    Return False
            End Select
            ' Both branches leave i on the second unit letter ("f" after "t" is not checked).
            ' Adding 2 steps past that letter and its space to the first number.
            i += 2

            Dim sVal As String
            sVal = ""
            ' getValue returns the delimiter's index, and i += 1 steps over it. Val gives 0 for a
            ' token that does not start as a number.
            i = getValue(sVal, i)
            D = Val(sVal)
            i += 1
            sVal = ""
            i = getValue(sVal, i)
            RD = Val(sVal)
            i += 1
            sVal = ""
            i = getValue(sVal, i)
            hTotal = Val(sVal)
            i += 1
            sVal = ""
            i = getValue(sVal, i)
            hEntry = Val(sVal)
            i += 1
            sVal = ""
            i = getValue(sVal, i)
            LIN = Val(sVal)
            i += 1
            sVal = ""
            i = getValue(sVal, i)
            Angle = Val(sVal)
            i += 1

            Return True
    End Function

    ''' <summary>
    ''' Polls every 10 ms and returns parseConfig's result once a framed reply is present. When more
    ''' than 16 bytes are in but the framing does not match, each pass sleeps twice, 20 ms.
    ''' </summary>
    Private Function handleRead() As Boolean
        Dim lastTick As Long
        Dim bDone As Boolean
        lastTick = Environment.TickCount
        bDone = False
        Do Until (bDone = True)
            ' A reply counts as complete only when more than 16 bytes have arrived, the first is
            ' &H3 and the last is CR. Otherwise the method returns False after Timeout ms.
            If m_rxLength > 16 Then
                ' Tests the last byte received so far, so the reply is accepted as soon as a chunk
                ' ending in CR arrives after a leading &H3.
                If m_rxBuffer(0) = &H3 And m_rxBuffer(m_rxLength - 1) = &HD Then
                    Return parseConfig()
                Else
                    If (Environment.TickCount - lastTick) > m_TimeoutMS Then
                        bDone = True
                    End If
                    Threading.Thread.Sleep(10)
                End If
            Else
                If (Environment.TickCount - lastTick) > m_TimeoutMS Then bDone = True
            End If
            Threading.Thread.Sleep(10)
        Loop
    End Function

    ''' <summary>
    ''' Decides on the first received byte alone. &amp;H10, the same byte that starts the command,
    ''' gives True, and any other byte gives False at once. With nothing received, it returns False
    ''' after Timeout ms.
    ''' </summary>
    Private Function handleWrite() As Boolean
        Dim lastTick As Long
        Dim bDone As Boolean

        lastTick = Environment.TickCount
        bDone = False
        Do Until (bDone = True)
            If m_rxLength > 0 Then
                If m_rxBuffer(0) = &H10 Then
                    Return True
                Else
                    Return False
                End If
            Else
                If (Environment.TickCount - lastTick) > m_TimeoutMS Then bDone = True
            End If
            Threading.Thread.Sleep(10)
        Loop
    End Function

    Public Function SendConfig() As Boolean
        Dim bOK As Boolean = False
        ' Closes any port left open by an earlier call before the shared field is replaced.
        If m_ComPort Is Nothing = False Then
            m_ComPort.Close()
            m_ComPort = Nothing
        End If
        m_ComPort = New IO.Ports.SerialPort
        m_ComPort.BaudRate = m_ComBaud
        m_ComPort.PortName = m_PortName
        m_ComPort.Parity = m_ComParity
        m_ComPort.DataBits = m_ComDataBits
        m_ComPort.StopBits = m_ComStopBits
        ' The read timeout is what lets Read return from a blocked read and notice m_bContinue
        ' turning False.
        m_ComPort.ReadTimeout = 1000
        m_ComPort.WriteTimeout = 1000
        m_ComPort.Open()
        If m_ComPort.IsOpen = True Then
            m_bContinue = True
            ' The reply must start at index 0, because handleWrite and handleRead inspect
            ' m_rxBuffer(0).
            m_rxLength = 0
            ' Holding the mutex while the thread starts keeps Read's first WaitOne waiting until
            ' the thread object is stored and started.
            m_rxMutex.WaitOne()
            m_threadRead = New Threading.Thread(AddressOf Read)
            m_threadRead.IsBackground = True
            m_threadRead.Start()
            m_rxMutex.ReleaseMutex()
            Threading.Thread.Sleep(50)
            compileConfig()
            m_ComPort.Write(m_txBuffer, 0, m_txLength)
            ' The reply is mostly gathered during this wait. handleWrite's Timeout clock starts
            ' only afterwards, so the total wait can reach about 1 s plus Timeout.
            Threading.Thread.Sleep(1000)
            bOK = handleWrite()
        End If
        ' The reader leaves its loop at its next check of m_bContinue, within the port's
        ' ReadTimeout, and is waited for so it cannot read from the next port opened.
        m_bContinue = False
        m_threadRead.Join()
        Threading.Thread.Sleep(10)
        ' Closing the port and clearing the field means the next call starts with no port open.
        m_ComPort.Close()
        m_ComPort = Nothing
        Return bOK
    End Function

    Public Function ReadConfig() As Boolean
        Dim bOK As Boolean = False
        If m_ComPort Is Nothing = False Then
            m_ComPort.Close()
            m_ComPort = Nothing
        End If
        m_ComPort = New IO.Ports.SerialPort
        m_ComPort.BaudRate = m_ComBaud
        m_ComPort.PortName = m_PortName
        m_ComPort.Parity = m_ComParity
        m_ComPort.DataBits = m_ComDataBits
        m_ComPort.StopBits = m_ComStopBits
        m_ComPort.ReadTimeout = 1000
        m_ComPort.WriteTimeout = 1000
        m_ComPort.Open()
        If m_ComPort.IsOpen = True Then
            m_bContinue = True
            m_rxLength = 0
            m_rxMutex.WaitOne()
            m_threadRead = New Threading.Thread(AddressOf Read)
            m_threadRead.IsBackground = True
            m_threadRead.Start()
            m_rxMutex.ReleaseMutex()
            Threading.Thread.Sleep(50)
            ' The request is just this one byte. handleRead then expects the reply to begin with
            ' the same &H3.
            m_txBuffer(0) = &H3
            m_ComPort.Write(m_txBuffer, 0, 1)
            Threading.Thread.Sleep(1000)
            bOK = handleRead()
        End If
        ' Same shutdown as SendConfig: clear the flag, wait for the reader to exit, then close and
        ' clear the port.
        m_bContinue = False
        m_threadRead.Join()
        Threading.Thread.Sleep(10)
        m_ComPort.Close()
        m_ComPort = Nothing
        Return bOK
    End Function
End Class
