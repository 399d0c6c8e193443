Imports System.Reflection
Imports VG02Config.ModRTU

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reads and sends through CVGModbus and CVGLegacy, and through frmMain's File menu with the kind
''' left to auto-detect, against the stand-in units.
''' </summary>
Public Class UnitTests

    ''' <summary>
    ''' A main window whose port is set as Preferences, Communications sets it, kind Unknown.
    ''' </summary>
    Private Shared Function MainWindowOn(ByVal szPortName As String) As frmMain
        ' Never shown; only its menu items are clicked, and the reflection write needs m_PortName
        ' to keep its exact name.
        Dim frm As New frmMain()
        GetType(frmMain).GetField("m_PortName", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, szPortName)
        Return frm
    End Function

    <Fact>
    Public Sub ModbusReadGivesTheSetupAndSendStoresEveryField()
        Using unit As New StandInUnit("modbus")
            ' 19200 baud is asked for so the stty check can confirm the port was opened at that
            ' speed.
            Dim vg As New CVGModbus With {.PortName = unit.m_PortName, .BaudRate = 19200}
            Assert.True(vg.ReadConfig())
            ' The port was opened at the speed asked for.
            Dim stty As Process = Process.Start(New ProcessStartInfo("stty", "-F " & unit.m_PortName & " speed") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.Equal("19200", stty.StandardOutput.ReadLine())
            Assert.Equal({2, 1, 3}, {vg.FirmwareMajor, vg.FirmwareMinor, vg.NumInputs})
            Assert.Equal(CVGBase.VGUnits.MPS, vg.CalcUnits)
            ' Each value is two registers of thousandths, so a stored 22125 reads back as 22.125
            ' and 36000 as 36.
            Assert.Equal({36D, 11D, 30.5D, 7.25D, 22.125D, 45D}, {vg.D, vg.RD, vg.LIN, vg.hEntry, vg.hTotal, vg.Angle})

            ' A negative Angle checks the sign through the split: -12.5 becomes -12500, written as
            ' high word &HFFFF and low word &HCF2C, then joined back to -12500.
            Dim sent As New CVGModbus With {.PortName = unit.m_PortName, .NumInputs = 2, .CalcUnits = CVGBase.VGUnits.TimeMS,
                .D = 12D, .RD = 11D, .LIN = 24.166D, .hEntry = 6.712D, .hTotal = 20.785D, .Angle = -12.5D}
            Assert.True(sent.SendConfig())
            ' A new instance, so the values can only come from the unit; the firmware stays 2.1
            ' because the write starts at register 2.
            vg = New CVGModbus With {.PortName = unit.m_PortName}
            Assert.True(vg.ReadConfig())
            Assert.Equal({2, 1, 2}, {vg.FirmwareMajor, vg.FirmwareMinor, vg.NumInputs})
            Assert.Equal(CVGBase.VGUnits.TimeMS, vg.CalcUnits)
            Assert.Equal({12D, 11D, 24.166D, 6.712D, 20.785D, -12.5D}, {vg.D, vg.RD, vg.LIN, vg.hEntry, vg.hTotal, vg.Angle})
        End Using

        ' A unit that does not answer is given up on after Timeout: about 2 s here with the reader's
        ' 1 s reads, against 4 s for the default 2500 ms.
        Using silent As New StandInUnit("legacy")
            ' The legacy unit never gives a Modbus reply, so ReadConfig must fail within the bound
            ' below.
            Dim vg As New CVGModbus With {.PortName = silent.m_PortName, .Timeout = 20}
            Dim watch As Stopwatch = Stopwatch.StartNew()
            Assert.False(vg.ReadConfig())
            Assert.InRange(watch.ElapsedMilliseconds, 0, 3000)
        End Using
    End Sub

    <Fact>
    Public Sub ModbusReconnectStopsTheOldReaderAndAnExceptionReplyIsComplete()
        Using unit As New StandInUnit("modbus")
            ' Registers 15 to 24 run past register 20, the last of the configuration map, so the
            ' unit answers with a Modbus exception.
            Dim rtu As New CModRTU With {.PortName = unit.m_PortName, .Offset = 15, .Length = 10, .FC = FunctionCode.ReadMultipleRegisters}
            ' The reader thread lives in a Shared field, read with Nothing as the instance, so
            ' every CModRTU shares one.
            Dim reader As FieldInfo = GetType(CModRTU).GetField("m_threadRead", BindingFlags.NonPublic Or BindingFlags.Static)
            Assert.True(rtu.Connect())
            Dim firstReader As Threading.Thread = reader.GetValue(Nothing)
            Assert.True(rtu.Connect())
            ' The second Connect must end the first reader before it returns.
            Assert.False(firstReader.IsAlive)
            rtu.Send()
            Dim lastTick As Long = Environment.TickCount
            ' Input is polled every 10 ms for at most 2500 ms; its turning True on the exception
            ' reply shows that reply counts as complete.
            Do Until rtu.Input() OrElse Environment.TickCount - lastTick > 2500
                Threading.Thread.Sleep(10)
            Loop
            rtu.Close()
            ' 2 is the Modbus exception code for an illegal data address.
            Assert.Equal(2, rtu.ErrorCode)
        End Using
    End Sub

    <Fact>
    Public Sub ModbusRepliesAreTakenOnlyWholeWithAGoodChecksum()
        Dim rtu As New CModRTU
        ' The buffer and its length are Shared, so a reply is written straight into them and the
        ' private parsers run with no port.
        Dim rxBuffer() As Byte = GetType(CModRTU).GetField("m_rxBuffer", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim rxLength As FieldInfo = GetType(CModRTU).GetField("m_rxLength", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim parse As MethodInfo = GetType(CModRTU).GetMethod("parseReadMultiple", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Unit 1, function 3, four data bytes holding 0x0002 and 0xFFFE, then two checksum bytes.
        Dim reply() As Byte = {1, 3, 4, 0, 2, &HFF, &HFE, &H9B, &H83}
        reply.CopyTo(rxBuffer, 0)

        ' A reply one byte short, and then a full one with a wrong checksum byte, must both be
        ' refused.
        rxLength.SetValue(Nothing, reply.Length - 1)
        Assert.False(parse.Invoke(rtu, Nothing))
        rxBuffer(7) = &H83
        rxLength.SetValue(Nothing, reply.Length)
        Assert.False(parse.Invoke(rtu, Nothing))
        rxBuffer(7) = &H9B
        Assert.True(parse.Invoke(rtu, Nothing))
        ' Four data bytes give two registers, and &HFFFE comes back as 65534 without sign
        ' extension.
        Assert.Equal({2, 2, &HFFFE}, {rtu.DataLength, rtu(0), rtu(1)})

        ' A write reply echoes a start address that may have the top bit set.
        Dim parseWrite As MethodInfo = GetType(CModRTU).GetMethod("parseWriteMultiple", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Offset and Length are set to the start and count this reply echoes, &H8000 and 1.
        rtu.Offset = &H8000
        rtu.Length = 1
        reply = {1, 16, &H80, 0, 0, 1, &H28, &H9}
        reply.CopyTo(rxBuffer, 0)
        rxLength.SetValue(Nothing, reply.Length)
        Assert.True(parseWrite.Invoke(rtu, Nothing))
    End Sub

    <Fact>
    Public Sub LegacyReadGivesTheSetupAndSendStoresIt()
        ' The legacy unit starts from a different setup, and no firmware version is checked for
        ' this kind.
        Using unit As New StandInUnit("legacy")
            Dim vg As New CVGLegacy With {.PortName = unit.m_PortName}
            Assert.True(vg.ReadConfig())
            Assert.Equal(3, vg.NumInputs)
            Assert.Equal(CVGBase.VGUnits.TimeMS, vg.CalcUnits)
            Assert.Equal({6D, 11D, 20.125D, 5.25D, 18.5D, 60D}, {vg.D, vg.RD, vg.LIN, vg.hEntry, vg.hTotal, vg.Angle})

            Dim sent As New CVGLegacy With {.PortName = unit.m_PortName, .NumInputs = 2, .CalcUnits = CVGBase.VGUnits.MPS,
                .D = 12D, .RD = 11D, .LIN = 24.166D, .hEntry = 6.712D, .hTotal = 20.785D, .Angle = 30D}
            Assert.True(sent.SendConfig())
            vg = New CVGLegacy With {.PortName = unit.m_PortName}
            Assert.True(vg.ReadConfig())
            Assert.Equal(2, vg.NumInputs)
            Assert.Equal(CVGBase.VGUnits.MPS, vg.CalcUnits)
            Assert.Equal({12D, 11D, 24.166D, 6.712D, 20.785D, 30D}, {vg.D, vg.RD, vg.LIN, vg.hEntry, vg.hTotal, vg.Angle})
        End Using
    End Sub

    <Fact>
    Public Sub AutoDetectFindsTheVG02BAndReadTakesItsValues()
        ' With the kind Unknown, File, Read must try the port and settle on VG02B.
        Using unit As New StandInUnit("modbus"), frm As frmMain = MainWindowOn(unit.m_PortName)
            frm.menuFile_Read.PerformClick()
            Assert.Equal("Current Type: VG02B", frm.StatusBarType.Text)
            ' The configuration array orders fields unlike the registers: inputs, D, units as
            ' display text, then RD, LIN, hEntry, hTotal and Angle.
            Assert.Equal({"3", "36", "Meters/Second", "11", "30.5", "7.25", "22.125", "45"}, FormsTests.Config(frm).Take(8))
        End Using
    End Sub

    <Fact>
    Public Sub AutoDetectFindsTheLegacyUnitForReadAndSend()
        ' sender is never read, so it sends a new window's defaults; both windows use the one port
        ' in turn.
        Using unit As New StandInUnit("legacy"), frm As frmMain = MainWindowOn(unit.m_PortName), sender As frmMain = MainWindowOn(unit.m_PortName)
            frm.menuFile_Read.PerformClick()
            Assert.Equal("Current Type: Legacy", frm.StatusBarType.Text)
            Assert.Equal({"3", "6", "Time (milliseconds)", "11", "20.125", "5.25", "18.5", "60"}, FormsTests.Config(frm).Take(8))

            ' A new window sends its defaults, and a second read takes them back.
            sender.menuFile_Send.PerformClick()
            Assert.Equal("Current Type: Legacy", sender.StatusBarType.Text)
            Assert.Equal("Configuration sent successfully.", sender.StatusBarMsg.Text)
            frm.menuFile_Read.PerformClick()
            ' The whole arrays must match, not just the first eight entries.
            Assert.Equal(FormsTests.Config(sender), FormsTests.Config(frm))
        End Using
    End Sub

End Class
