Partial Public Class CVGModbus

#Region "Register Map"

    ''' <summary>
    ''' Loads m_Modbus's Data for a write of registers 2 to 20, so Data(0) is register 2: the input
    ''' count, the units, then D, RD, LIN, hEntry, hTotal and Angle, each in thousandths as a signed
    ''' 32-bit integer, high word first. Data(14) to Data(18), the reserved registers 16 to 20,
    ''' stay 0 in a new CModRTU.
    ''' </summary>
    Private Sub compileConfig()
        Dim values() As Decimal = {D, RD, LIN, hEntry, hTotal, Angle}
        Dim iThousandths As Integer

        m_Modbus(0) = NumInputs
        m_Modbus(1) = CalcUnits
        For i As Integer = 0 To values.Length - 1
            iThousandths = CInt(values(i) * 1000)
            m_Modbus(2 + (2 * i)) = (iThousandths >> 16) And &HFFFF
            m_Modbus(3 + (2 * i)) = iThousandths And &HFFFF
        Next i
    End Sub

    ''' <summary>
    ''' Sets the properties from a read of registers 0 to 20, so Data(n) is register n; the
    ''' firmware version stands in registers 0 and 1.
    ''' </summary>
    Private Function parseConfig() As Boolean
        FirmwareMajor = m_Modbus(0)
        FirmwareMinor = m_Modbus(1)
        NumInputs = m_Modbus(2)
        CalcUnits = m_Modbus(3)
        D = getThousandths(4)
        RD = getThousandths(6)
        LIN = getThousandths(8)
        hEntry = getThousandths(10)
        hTotal = getThousandths(12)
        Angle = getThousandths(14)
        Return True
    End Function

    ''' <summary>
    ''' Joins two registers, high word first, into a signed 32-bit count of thousandths.
    ''' </summary>
    Private Function getThousandths(ByVal iRegister As Integer) As Decimal
        Return ((m_Modbus(iRegister) << 16) Or m_Modbus(iRegister + 1)) / 1000D
    End Function

#End Region

End Class
