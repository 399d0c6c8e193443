' Talks to a Modbus RTU device over a serial port: it builds request frames that read or write
' holding registers, sends them, and parses the reply that a background reader thread collects.
' Connect opens the shared SerialPort and starts Read, which appends incoming bytes to a shared
' receive buffer under a mutex. A caller sets UnitID, Offset, Length, FC and, for writes, the Data
' values, then calls Send, which builds m_txBuffer, clears the receive count and writes the frame.
' The caller then polls Input, which parses the buffered bytes under the same mutex and returns
' True once a whole reply is accepted, leaving values in Data and DataLength or an exception code
' in ErrorCode. The port, buffers, thread and mutex are Shared, so every instance uses one port
' and one receive buffer, while the request settings belong to each instance.
Imports System.IO.Ports
Imports System.Threading

Namespace ModRTU
    Partial Public Class CModRTU

#Region "Member Variables"

        ''' <summary>
        ''' Holds the frame that ReadMultipleRegisters or WriteMultipleRegisters builds; Send writes
        ''' all of it. ReDim sizes it to the exact frame on each build.
        ''' </summary>
        Private Shared m_txBuffer As Byte()
        Private Shared m_txLength As Integer = 0
        ''' <summary>
        ''' Receive buffer of 301 bytes filled by the reader thread; m_rxLength counts the valid
        ''' bytes from index 0, and Read drops any bytes that would go past the end.
        ''' </summary>
        Private Shared m_rxBuffer(300) As Byte
        Private Shared m_rxLength As Integer = 0
        ''' <summary>
        ''' Loop flag for the reader thread. Connect sets it before starting the thread, and Connect
        ''' or Close clears it to stop the thread.
        ''' </summary>
        Private Shared m_bContinue As Boolean = False

        ''' <summary>
        ''' Guards m_rxBuffer and m_rxLength between Read and Input; each successful Connect creates
        ''' a new one.
        ''' </summary>
        Private Shared m_rxMutex As Mutex = Nothing
        Private Shared m_ComPort As SerialPort = Nothing

        Private Shared m_threadRead As Thread = Nothing

#End Region

#Region "Properites"

        Private m_ComBaud As Int32 = 9600
        Private m_ComStopBits As StopBits = StopBits.One
        Private m_ComParity As Parity = Parity.None
        Private m_ComDataBits As Int32 = 8
        Private m_PortName As String = "COM1"

        ''' <summary>
        ''' Request settings for this instance; parseResponse overwrites m_UnitID and m_FunctionCode
        ''' with the values from the reply.
        ''' </summary>
        Dim m_UnitID As Byte = 1
        Dim m_File As ModFile = ModFile.HoldingRegister
        Dim m_Offset As Int32 = 0
        Dim m_Length As Int32 = 1
        Dim m_FunctionCode As FunctionCode = FunctionCode.ReadMultipleRegisters
        Dim m_CRC16 As Int32 = 0
        ''' <summary>
        ''' Register values in 256 slots, indices 0 to 255. WriteMultipleRegisters reads them and
        ''' parseReadMultiple fills them.
        ''' </summary>
        Dim m_Data(255) As Int32
        Dim m_DataLength As Int32 = 0
        ''' <summary>
        ''' Only parseResponse sets this, from an exception reply; a later normal reply leaves it
        ''' unchanged.
        ''' </summary>
        Dim m_ErrorCode As Int32 = 0
        Dim m_TimeoutMS As Int32 = 2500

#End Region

#Region "CRC Lookup Tables"

        ''' <summary>
        ''' calcCRC16 reads this table at idx, which is the running low byte XOR'd with the next
        ''' message byte, so idx lies between 0 and 255. The entry is XOR'd with the running high
        ''' byte to give the new low byte.
        ''' </summary>
        Private auchCRCHi() As Integer = New Integer() {&H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H0, &HC1, &H81, &H40, &H1, &HC0, &H80, &H41, _
                                                        &H1, &HC0, &H80, &H41, &H0, &HC1, &H81, &H40}

        ''' <summary>
        ''' calcCRC16 reads this table at the same idx, and the entry becomes the new high byte
        ''' directly.
        ''' </summary>
        Private auchCRCLo() As Integer = New Integer() {&H0, &HC0, &HC1, &H1, &HC3, _
                                                        &H3, &H2, &HC2, &HC6, &H6, _
                                                        &H7, &HC7, &H5, &HC5, &HC4, _
                                                        &H4, &HCC, &HC, &HD, &HCD, _
                                                        &HF, &HCF, &HCE, &HE, &HA, _
                                                        &HCA, &HCB, &HB, &HC9, &H9, _
                                                        &H8, &HC8, &HD8, &H18, &H19, _
                                                        &HD9, &H1B, &HDB, &HDA, &H1A, _
                                                        &H1E, &HDE, &HDF, &H1F, &HDD, _
                                                        &H1D, &H1C, &HDC, &H14, &HD4, _
                                                        &HD5, &H15, &HD7, &H17, &H16, _
                                                        &HD6, &HD2, &H12, &H13, &HD3, _
                                                        &H11, &HD1, &HD0, &H10, &HF0, _
                                                        &H30, &H31, &HF1, &H33, &HF3, _
                                                        &HF2, &H32, &H36, &HF6, &HF7, _
                                                        &H37, &HF5, &H35, &H34, &HF4, _
                                                        &H3C, &HFC, &HFD, &H3D, &HFF, _
                                                        &H3F, &H3E, &HFE, &HFA, &H3A, _
                                                        &H3B, &HFB, &H39, &HF9, &HF8, _
                                                        &H38, &H28, &HE8, &HE9, &H29, _
                                                        &HEB, &H2B, &H2A, &HEA, &HEE, _
                                                        &H2E, &H2F, &HEF, &H2D, &HED, _
                                                        &HEC, &H2C, &HE4, &H24, &H25, _
                                                        &HE5, &H27, &HE7, &HE6, &H26, _
                                                        &H22, &HE2, &HE3, &H23, &HE1, _
                                                        &H21, &H20, &HE0, &HA0, &H60, _
                                                        &H61, &HA1, &H63, &HA3, &HA2, _
                                                        &H62, &H66, &HA6, &HA7, &H67, _
                                                        &HA5, &H65, &H64, &HA4, &H6C, _
                                                        &HAC, &HAD, &H6D, &HAF, &H6F, _
                                                        &H6E, &HAE, &HAA, &H6A, &H6B, _
                                                        &HAB, &H69, &HA9, &HA8, &H68, _
                                                        &H78, &HB8, &HB9, &H79, &HBB, _
                                                        &H7B, &H7A, &HBA, &HBE, &H7E, _
                                                        &H7F, &HBF, &H7D, &HBD, &HBC, _
                                                        &H7C, &HB4, &H74, &H75, &HB5, _
                                                        &H77, &HB7, &HB6, &H76, &H72, _
                                                        &HB2, &HB3, &H73, &HB1, &H71, _
                                                        &H70, &HB0, &H50, &H90, &H91, _
                                                        &H51, &H93, &H53, &H52, &H92, _
                                                        &H96, &H56, &H57, &H97, &H55, _
                                                        &H95, &H94, &H54, &H9C, &H5C, _
                                                        &H5D, &H9D, &H5F, &H9F, &H9E, _
                                                        &H5E, &H5A, &H9A, &H9B, &H5B, _
                                                        &H99, &H59, &H58, &H98, &H88, _
                                                        &H48, &H49, &H89, &H4B, &H8B, _
                                                        &H8A, &H4A, &H4E, &H8E, &H8F, _
                                                        &H4F, &H8D, &H4D, &H4C, &H8C, _
                                                        &H44, &H84, &H85, &H45, &H87, _
                                                        &H47, &H46, &H86, &H82, &H42, _
                                                        &H43, &H83, &H41, &H81, &H80, _
                                                        &H40}

#End Region

#Region "Properties"

        Public Property PortName() As String
            Get
                Return m_PortName
            End Get
            Set(ByVal value As String)
                m_PortName = value
            End Set
        End Property

        Public Property UnitID() As Byte
            Get
                Return m_UnitID
            End Get
            Set(ByVal Value As Byte)
                m_UnitID = Value
            End Set
        End Property

        Public Property File() As ModFile
            Get
                Return m_File
            End Get
            Set(ByVal Value As ModFile)
                m_File = Value
            End Set
        End Property

        Public Property Offset() As Int32
            Get
                Return m_Offset
            End Get
            Set(ByVal Value As Int32)
                m_Offset = Value
            End Set
        End Property

        ''' <summary>
        ''' Sets the number of registers a read requests. For a write, Send copies it into
        ''' m_DataLength, so it also sets how many Data values are sent. Only the low 16 bits reach
        ''' the frame.
        ''' </summary>
        Public Property Length() As Int32
            Get
                Return m_Length
            End Get
            Set(ByVal Value As Int32)
                m_Length = Value
            End Set
        End Property

        Public Property FC() As FunctionCode
            Get
                Return m_FunctionCode
            End Get
            Set(ByVal Value As FunctionCode)
                m_FunctionCode = Value
            End Set
        End Property

        ''' <summary>
        ''' Default property, so an instance can be indexed directly, as in modbus(0). An Index
        ''' outside 0 to 255 throws IndexOutOfRangeException.
        ''' </summary>
        Default Public Property Data(ByVal Index As Int32) As Int32
            Get
                Return m_Data(Index)
            End Get
            Set(ByVal Value As Int32)
                m_Data(Index) = Value
            End Set
        End Property

        ''' <summary>
        ''' parseReadMultiple sets this to the number of registers received. For a write, Send
        ''' overwrites it with Length, so setting it before a write does not change the frame.
        ''' </summary>
        Public Property DataLength() As Int32
            Get
                Return m_DataLength
            End Get
            Set(ByVal Value As Int32)
                m_DataLength = Value
            End Set
        End Property

        Public Property Timeout() As Int32
            Get
                Return m_TimeoutMS
            End Get
            Set(ByVal Value As Int32)
                m_TimeoutMS = Value
            End Set
        End Property

        Public Property BaudRate() As Int32
            Get
                Return m_ComBaud
            End Get
            Set(ByVal Value As Int32)
                m_ComBaud = Value
            End Set
        End Property

        Public Property StopBits() As StopBits
            Get
                Return m_ComStopBits
            End Get
            Set(ByVal Value As StopBits)
                m_ComStopBits = Value
            End Set
        End Property

        Public Property Parity() As Parity
            Get
                Return m_ComParity
            End Get
            Set(ByVal Value As Parity)
                m_ComParity = Value
            End Set
        End Property

        Public Property DataBits() As Int32
            Get
                Return m_ComDataBits
            End Get
            Set(ByVal Value As Int32)
                m_ComDataBits = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the exception code from the last exception reply; it stays 0 until such a reply
        ''' arrives.
        ''' </summary>
        Public Function ErrorCode() As Int32
            Return m_ErrorCode
        End Function

#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Joins two bytes with the high byte first: &amp;H12 and &amp;H34 give 4660 (&amp;H1234).
        ''' Byte times Integer widens to Integer, so the product does not overflow.
        ''' </summary>
        Private Function getWord(ByVal HiByte As Byte, ByVal LoByte As Byte) As Int32
            Return ((HiByte * 256) + LoByte)
        End Function

        ''' <summary>
        ''' The And with &amp;HFF00 widens to Integer, so a negative value such as -1 still gives
        ''' 255 here, and also in getLoByte.
        ''' </summary>
        Private Function getHiByte(ByVal Value As Int16) As Byte
            Return CByte((Value And &HFF00) >> 8)
        End Function

        Private Function getLoByte(ByVal Value As Int16) As Byte
            Return CByte(Value And &HFF)
        End Function

        ''' <summary>
        ''' Body of the reader thread. Each pass takes the mutex, blocks in SerialPort.Read for up
        ''' to 50 bytes or until ReadTimeout, appends what arrived and releases the mutex. The mutex
        ''' stays held while Read blocks, so when no bytes arrive Input may wait up to the 1000 ms
        ''' ReadTimeout that Connect sets.
        ''' </summary>
        Private Shared Sub Read()
            Dim bRead(50) As Byte
            Dim Count As Integer = 0

            Do While m_bContinue

                m_rxMutex.WaitOne()
                If Not m_ComPort Is Nothing Then
                    Try
                        ' A TimeoutException after ReadTimeout with no data, or an error from a
                        ' closed port, falls into the empty Catch. The loop then tries again for
                        ' as long as m_bContinue is True.
                        Count = m_ComPort.Read(bRead, 0, 50)
                        If Count > 0 Then
                            ' Clamps the count to the space left. With m_rxLength 290 and 20 bytes
                            ' read, room is 11, so 9 bytes are dropped and m_rxLength ends at 301.
                            Dim room As Integer = m_rxBuffer.Length - m_rxLength
                            If room < 0 Then room = 0
                            If Count > room Then Count = room

                            For i As Integer = 0 To Count - 1
                                m_rxBuffer(m_rxLength + i) = bRead(i)
                            Next

                            m_rxLength += Count
                        End If
                    Catch ex As Exception
                    End Try
                End If

                ' Wrapped in Try so an exception from ReleaseMutex does not end the reader thread.
                Try
                    m_rxMutex.ReleaseMutex()
                Catch ex As Exception
                End Try
                ' A mutex is not handed to a waiting thread in turn, so the reader yields here to let
                ' a waiting Input take the lock before the next Read.
                Thread.Sleep(1)
            Loop
        End Sub

#End Region

#Region "ModBUS Functions"

        ''' <summary>
        ''' Table-driven CRC over the first Length bytes, with both register halves starting at
        ''' &amp;HFF. For each byte, idx = lo Xor byte; lo becomes hi Xor auchCRCHi(idx) and hi
        ''' becomes auchCRCLo(idx). The result puts lo in the upper byte: lo &amp;HAB and hi
        ''' &amp;HCD return &amp;HABCD. The builders therefore put lo on the wire first, and the
        ''' parsers compare against getWord of the received bytes taken in that same order.
        ''' </summary>
        Private Function calcCRC16(ByVal byteArray() As Byte, ByVal Length As Integer) As Integer
            Dim hi As Byte = &HFF
            Dim lo As Byte = &HFF
            Dim idx As Integer

            For i As Integer = 0 To Length - 1
                idx = lo Xor byteArray(i)
                lo = CByte(hi Xor auchCRCHi(idx))
                hi = CByte(auchCRCLo(idx))
            Next i

            Return (lo * 256 + hi)
        End Function

        ''' <summary>
        ''' Builds the 8-byte read request: unit, function code, then start address and register
        ''' count, each high byte first, then the checksum. Offset 16 with Length 2 gives address
        ''' bytes 00 10 and count bytes 00 02.
        ''' </summary>
        Private Sub ReadMultipleRegisters()
            Dim crc As Integer

            ' unit id
            ReDim m_txBuffer(7)

            m_txBuffer(0) = m_UnitID

            ' function code
            m_txBuffer(1) = FunctionCode.ReadMultipleRegisters

            ' starting address
            m_txBuffer(2) = CByte((m_Offset And &HFF00) >> 8)
            m_txBuffer(3) = CByte(m_Offset And &HFF)

            ' quantity of registers
            m_txBuffer(4) = CByte((m_Length And &HFF00) >> 8)
            m_txBuffer(5) = CByte(m_Length And &HFF)


            ' crc16
            crc = calcCRC16(m_txBuffer, 6)
            ' The checksum's upper byte goes first, the order the parse functions read it in.
            m_txBuffer(6) = CByte((crc And &HFF00) >> 8)
            m_txBuffer(7) = CByte(crc And &HFF)

        End Sub

        ''' <summary>
        ''' Builds the write request. With n = m_DataLength, Length is 8 + 2n, and ReDim(Length)
        ''' makes Length + 1 bytes: 7 header bytes, 2n value bytes at 7 to 6 + 2n, and the checksum
        ''' at Length - 1 and Length. For n = 2, Length is 12 and the buffer holds 13 bytes; values
        ''' fill 7 to 10 and the checksum 11 and 12.
        ''' </summary>
        Private Sub WriteMultipleRegisters()
            Dim Pos As Integer = 0
            Dim Length As Integer = 8 + (m_DataLength * 2)

            ReDim m_txBuffer(Length)

            ' unit id
            m_txBuffer(Pos) = m_UnitID
            Pos += 1

            ' function code
            m_txBuffer(Pos) = FunctionCode.WriteMultipleRegisters
            Pos += 1

            ' starting address
            m_txBuffer(Pos) = CByte((m_Offset And &HFF00) >> 8)
            Pos += 1

            m_txBuffer(Pos) = CByte(m_Offset And &HFF)
            Pos += 1

            ' quantity of registers
            m_txBuffer(Pos) = CByte((m_DataLength And &HFF00) >> 8)
            Pos += 1

            m_txBuffer(Pos) = CByte(m_DataLength And &HFF)
            Pos += 1

            ' byte count 
            m_txBuffer(Pos) = CByte(m_DataLength * 2 And &HFF)
            Pos += 1

            ' registers values
            For i As Integer = 0 To m_DataLength - 1
                ' Value i goes to 7 + 2i and 8 + 2i, high byte first, whatever Pos holds; only the
                ' low 16 bits of each Int32 are sent. The byte count above keeps only the low 8
                ' bits of 2n (n = 130 gives 260, written as 4). An n above 256 throws
                ' IndexOutOfRangeException here once m_Data runs out.
                m_txBuffer(7 + (2 * i)) = CByte((m_Data(i) And &HFF00) >> 8)
                m_txBuffer(8 + (2 * i)) = CByte(m_Data(i) And &HFF)
            Next i

            ' crc16
            Dim crc As Integer = calcCRC16(m_txBuffer, Length - 1)
            ' The checksum covers Length - 1 bytes, indices 0 to Length - 2, which is every byte
            ' before the checksum itself.
            m_txBuffer(Length - 1) = CByte((crc And &HFF00) >> 8)
            m_txBuffer(Length) = CByte(crc And &HFF)
        End Sub

        ''' <summary>
        ''' Checks a write reply. It needs at least 4 bytes and a checksum over all but the last two
        ''' bytes that matches those two. The echoed start address and register count in bytes 2 to
        ''' 5 must then match Offset and Length. DataLength is cleared before those comparisons, so
        ''' it is 0 after any reply that gets that far, accepted or not.
        ''' </summary>
        Private Function parseWriteMultiple() As Boolean

            ' abort if invalid size
            If m_rxLength < 4 Then Return False

            ' verify CRC16
            Dim iCRC As Integer = calcCRC16(m_rxBuffer, m_rxLength - 2)
            If iCRC <> getWord(m_rxBuffer(m_rxLength - 2), m_rxBuffer(m_rxLength - 1)) Then Return False

            ' ensure the offset and length match
            Dim iOffset As Int32 = getWord(m_rxBuffer(2), m_rxBuffer(3))
            Dim iLength As Int32 = getWord(m_rxBuffer(4), m_rxBuffer(5))

            DataLength = 0

            If iOffset <> m_Offset Then Return False
            If iLength <> m_Length Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Checks a read reply: unit, function, byte count, that many bytes of register values
        ''' (high byte first), then the checksum. Returns False while the frame is not yet whole or
        ''' fails its checksum; else loads the values into m_Data and DataLength.
        ''' </summary>
        Private Function parseReadMultiple() As Boolean
            ' Byte 2 is the byte count of the reply, so the frame before the checksum is 3 + count
            ' bytes. With count 4, iFrame is 7, at least 9 bytes are needed, and the checksum
            ' covers bytes 0 to 6 and is read from bytes 7 and 8.
            Dim iFrame As Integer = 3 + m_rxBuffer(2)

            ' abort if the frame is not yet whole
            If m_rxLength < iFrame + 2 Then Return False

            ' verify CRC16
            Dim iCRC As Integer = calcCRC16(m_rxBuffer, iFrame)
            If iCRC <> getWord(m_rxBuffer(iFrame), m_rxBuffer(iFrame + 1)) Then Return False

            ' Two bytes make one register, so an odd count drops the last byte: count 5 gives 2
            ' registers. Value i comes from bytes 3 + 2i and 4 + 2i.
            DataLength = m_rxBuffer(2) \ 2
            For i As Integer = 0 To DataLength - 1
                m_Data(i) = getWord(m_rxBuffer(3 + (2 * i)), m_rxBuffer(4 + (2 * i)))
            Next i

            Return True
        End Function

        ''' <summary>
        ''' Copies unit and function from the reply into m_UnitID and m_FunctionCode, replacing the
        ''' request's values, then dispatches on that function code. It returns False while too few
        ''' bytes have arrived or the frame is rejected, and Input then keeps the bytes and tries
        ''' again on its next call.
        ''' </summary>
        Private Function parseResponse() As Boolean

            ' abort if invalid size
            If m_rxLength < 3 Then Return False

            ' get reply data
            m_UnitID = m_rxBuffer(0)
            m_FunctionCode = m_rxBuffer(1)

            ' if the server returns an error, get the error code
            If (m_rxBuffer(1) And &H80) <> 0 Then
                ' A function byte with its high bit set marks an exception reply, whose byte 2 is
                ' the code. Such a reply counts as complete without a checksum check.
                ' m_FunctionCode then keeps the high bit, which matches neither case in Send, so
                ' FC must be set again before the next Send.
                m_ErrorCode = m_rxBuffer(2)
                Return True
            End If

            ' parse according to the current function code
            Select Case m_FunctionCode
                Case FunctionCode.ReadMultipleRegisters
                    Return parseReadMultiple()
                Case FunctionCode.WriteMultipleRegisters
                    Return parseWriteMultiple()
                ' A reply with any other function code is never accepted, so Input keeps returning
                ' False for it.
                Case Else
                    Return False
            End Select

        End Function

#End Region

#Region "Serial Port"

        ''' <summary>
        ''' Replaces any existing connection: it stops and joins the old reader, closes the old
        ''' port, then opens a new SerialPort with this instance's settings. An exception from Open,
        ''' such as for a missing port, is not caught here and reaches the caller. On success it
        ''' resets the receive count, creates a new mutex and starts Read as a background thread, so
        ''' the thread does not keep the process alive.
        ''' </summary>
        Public Function Connect() As Boolean
            ' have we already connected to the port?
            If Not m_ComPort Is Nothing Then
                ' kill any previous connection, and its reader if Close has not stopped it
                m_bContinue = False
                If Not m_threadRead Is Nothing Then m_threadRead.Join()
                m_ComPort.Close()
                m_ComPort = Nothing
            End If

            Dim bConnected As Boolean = False

            ' create the serial port object
            m_ComPort = New SerialPort

            ' configure the port
            m_ComPort.BaudRate = m_ComBaud
            m_ComPort.PortName = Me.m_PortName
            m_ComPort.Parity = m_ComParity
            m_ComPort.DataBits = m_ComDataBits
            m_ComPort.StopBits = m_ComStopBits
            ' Bounds each blocking Read in the reader. This is how long the reader may take to
            ' notice that m_bContinue was cleared, and how long Input may wait for the mutex.
            m_ComPort.ReadTimeout = 1000
            m_ComPort.WriteTimeout = 1000

            ' open the port
            m_ComPort.Open()

            ' is it open?
            bConnected = m_ComPort.IsOpen

            ' if so, start the read thread.
            If bConnected Then

                m_bContinue = True
                m_rxLength = 0
                m_rxMutex = New Mutex

                ' The mutex is held while the thread starts, so Read's first WaitOne blocks until
                ' ReleaseMutex. The Sleep(50) that follows lets the reader begin before Connect
                ' returns.
                m_rxMutex.WaitOne()
                m_threadRead = New Thread(AddressOf Read)
                m_threadRead.IsBackground = True
                m_threadRead.Start()
                m_rxMutex.ReleaseMutex()

                Thread.Sleep(50)

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Clearing m_bContinue lets the reader leave its loop at its next check, within the port's
        ''' ReadTimeout. It is waited for before the port closes, so it cannot read from a port that
        ''' a following Connect opens.
        ''' </summary>
        Public Sub Close()

            m_bContinue = False
            m_threadRead.Join()

            ' The port is closed but m_ComPort is not set to Nothing, so the next Connect finds it
            ' and closes it again before replacing it. Close needs a successful Connect first,
            ' because without a reader thread the Join call throws NullReferenceException.
            m_ComPort.Close()
            m_threadRead = Nothing

        End Sub

#End Region

#Region "Main Interface Functions"

        ''' <summary>
        ''' Builds the frame for the current FC and writes it. Only the two register functions are
        ''' handled; any other FC returns False without writing. Connect must have succeeded first,
        ''' since m_ComPort is used directly.
        ''' </summary>
        Public Function Send() As Boolean
            Dim ok As Boolean = False

            Select Case m_FunctionCode
                Case FunctionCode.ReadMultipleRegisters

                    ReadMultipleRegisters()
                    ok = True

                Case FunctionCode.WriteMultipleRegisters
                    ' Length decides how many Data values are written, and any DataLength the
                    ' caller set is replaced.
                    m_DataLength = m_Length
                    WriteMultipleRegisters()
                    ok = True

            End Select

            If ok = True Then
                ' Discards bytes left from an earlier reply, so parsing starts at the first byte
                ' of the new reply.
                m_rxLength = 0
                m_ComPort.Write(m_txBuffer, 0, m_txBuffer.Length)
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' The polling half of a transaction: call it repeatedly after Send until it returns True.
        ''' It never parses fewer than 4 buffered bytes. On success it clears the receive count; on
        ''' False the bytes stay so Read can append more.
        ''' </summary>
        Public Function Input() As Boolean
            Dim bComplete As Boolean = False

            m_rxMutex.WaitOne()
            If m_rxLength > 3 Then
                If parseResponse() Then
                    m_rxLength = 0
                    bComplete = True
                End If
            End If

            m_rxMutex.ReleaseMutex()

            Return bComplete
        End Function

#End Region

    End Class
End Namespace
