' Holds the VG02 configuration as eight string slots indexed by the K_ constants, lets the user
' edit them through a tree of setting paths, and reads or writes them over a serial port.
' Selecting a tree node calls main_handleSelect, which records which slot is edited and whether a
' free-text or a preset-option dialog is used. btnEdit_Click then opens that dialog and stores the
' result only on OK. Read and Send first need a non-empty m_PortName, then call main_AutoDetect
' while m_UnitType is Unknown, and copy values between m_arrayConfig and a freshly created
' CVGLegacy or CVGModbus object. Preferences can set the port and unit type directly, and Load
' picks an initial port.
Imports System.IO.Ports

Public Class frmMain

    ''' <summary>
    ''' These indices address m_arrayConfig, and main_handleSelect sets m_iInputIndex to them.
    ''' </summary>
    Private Const K_NUMINPUTS = 0
    Private Const K_D = 1
    Private Const K_CALCUNITS = 2
    Private Const K_RD = 3
    Private Const K_LIN = 4
    Private Const K_HENTRY = 5
    Private Const K_HTOT = 6
    Private Const K_ANGLE = 7

    ''' <summary>
    ''' Full path of the last selected tree node, passed to the edit dialogs along with the current
    ''' value of the selected slot.
    ''' </summary>
    Private m_szCurrentPath As String = ""
    ''' <summary>
    ''' Chooses the dialog in btnEdit_Click: 0 opens frmText for free text, 1 opens frmSelect with
    ''' m_arrayOptions; main_handleSelect sets it together with m_iInputIndex.
    ''' </summary>
    Private m_iInputType As Integer = 0
    Private m_iInputIndex As Integer = 0
    ''' <summary>
    ''' An upper bound of 8 gives nine slots, but only 0 through 7, the K_ indices, are used; the
    ''' values are kept as strings and assigned directly to and from the device object properties.
    ''' </summary>
    Private m_arrayConfig(8) As String
    ''' <summary>
    ''' Preset choices for the selected setting, resized with Preserve; only the first m_iNumOptions
    ''' entries belong to the current setting.
    ''' </summary>
    Private m_arrayOptions() As String
    Private m_iNumOptions As Integer = 0
    Private m_Modbus As ModRTU.CModRTU  'modbus config for VG02B
    ''' <summary>
    ''' Holds the result of detection or of the Preferences choice; while it is Unknown, Read and
    ''' Send run main_AutoDetect before talking to the unit.
    ''' </summary>
    Private m_UnitType As UnitType = UnitType.Unknown
    ''' <summary>
    ''' Empty means no port has been chosen, and Read and Send then stop with a message;
    ''' frmMain_Load and the Preferences dialog set it.
    ''' </summary>
    Private m_PortName As String = ""

    Public Enum UnitType
        Unknown
        Legacy
        Modbus
    End Enum

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' No setting is selected yet, so editing stays off until main_handleSelect matches a path.
        btnEdit.Enabled = False
        ' Every used slot gets a default here, so Send has a complete configuration to write even
        ' before any Read.
        m_arrayConfig(K_NUMINPUTS) = "2"
        m_arrayConfig(K_D) = "12"
        m_arrayConfig(K_CALCUNITS) = "Feet/Second"
        m_arrayConfig(K_RD) = "11"
        m_arrayConfig(K_LIN) = "24.166"
        m_arrayConfig(K_HENTRY) = "6.712"
        m_arrayConfig(K_HTOT) = "20.785"
        m_arrayConfig(K_ANGLE) = "30"

    End Sub

    ''' <summary>
    ''' Compares the node's full path, with the TreeView's backslash separator, exactly against the
    ''' known setting paths. Each match enables editing and records the slot and the dialog kind.
    ''' Any other path disables the button, so btnEdit_Click never runs with a stale selection.
    ''' </summary>
    Private Sub main_handleSelect(ByVal szPath As String)
        If (szPath.CompareTo("Basic Configuration\Number of Screens") = 0) Then
            'configure GUI
            btnEdit.Enabled = True
            m_iInputType = 1
            m_iInputIndex = K_NUMINPUTS
            ' ReDim with bound 2 leaves three slots; m_iNumOptions records that only two of them
            ' are filled.
            ReDim Preserve m_arrayOptions(2)
            m_arrayOptions(0) = "2"
            m_arrayOptions(1) = "3"
            m_iNumOptions = 2
        ElseIf (szPath.CompareTo("Basic Configuration\d") = 0) Then
            'configure GUI
            btnEdit.Enabled = True
            m_iInputType = 1
            m_iInputIndex = K_D
            ReDim Preserve m_arrayOptions(3)
            m_arrayOptions(0) = "6"
            m_arrayOptions(1) = "12"
            m_arrayOptions(2) = "36"
            m_iNumOptions = 3
        ElseIf (szPath.CompareTo("Basic Configuration\Calculation Units") = 0) Then
            'configure GUI
            btnEdit.Enabled = True
            m_iInputType = 1
            m_iInputIndex = K_CALCUNITS
            ReDim Preserve m_arrayOptions(3)
            m_arrayOptions(0) = "Feet/Second"
            m_arrayOptions(1) = "Meters/Second"
            m_arrayOptions(2) = "Time (milliseconds)"
            m_iNumOptions = 3
        ElseIf (szPath.CompareTo("3-Input Configuration\rd") = 0) Then
            'configure GUI
            btnEdit.Enabled = True
            m_iInputType = 1
            m_iInputIndex = K_RD
            ' Bound 1 gives two slots with one filled, so this setting offers the single preset
            ' 11.
            ReDim Preserve m_arrayOptions(1)
            m_arrayOptions(0) = "11"
            m_iNumOptions = 1
        ElseIf (szPath.CompareTo("3-Input Configuration\l_in") = 0) Then
            'configure GUI
            btnEdit.Enabled = True
            ' Free-text settings set m_iNumOptions to zero and leave m_arrayOptions as it was,
            ' since frmText is not given the option list.
            m_iInputType = 0
            m_iInputIndex = K_LIN
            m_iNumOptions = 0
        ElseIf (szPath.CompareTo("3-Input Configuration\h_entry") = 0) Then
            'configure GUI
            btnEdit.Enabled = True
            m_iInputType = 0
            m_iInputIndex = K_HENTRY
            m_iNumOptions = 0
        ElseIf (szPath.CompareTo("3-Input Configuration\h_tot") = 0) Then
            'configure GUI
            btnEdit.Enabled = True
            m_iInputType = 0
            m_iInputIndex = K_HTOT
            m_iNumOptions = 0
        ElseIf (szPath.CompareTo("3-Input Configuration\Angle") = 0) Then
            'configure GUI
            btnEdit.Enabled = True
            m_iInputType = 0
            m_iInputIndex = K_ANGLE
            m_iNumOptions = 0
        Else
            btnEdit.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Probes the port at fixed settings of 9600 baud, 8 data bits, no parity and one stop bit. It
    ''' tries the legacy protocol first and the Modbus one only if that ReadConfig fails. The result
    ''' lands in m_UnitType and the status bar, and Unknown means the next Read or Send will probe
    ''' again.
    ''' </summary>
    Private Sub main_AutoDetect()
        Dim lv02 As New CVGLegacy
        Dim mbus As CVGModbus
        Dim bSuccess As Boolean = False

        lv02.PortName = m_PortName
        lv02.BaudRate = 9600
        lv02.DataBits = 8
        lv02.StopBits = StopBits.One
        lv02.Parity = Parity.None
        StatusBarMsg.Text = "Checking for Legacy VG02..."
        bSuccess = lv02.ReadConfig()
        If (bSuccess) Then
            'found Legacy VG02
            StatusBarMsg.Text = "Legacy VG02 found."
            m_UnitType = UnitType.Legacy
            StatusBarType.Text = "Current Type: Legacy"
        Else
            StatusBarMsg.Text = "Detection of Legacy VG02 failed..."
            ' Short pause between the failed legacy attempt and the Modbus attempt on the same
            ' port.
            System.Threading.Thread.Sleep(30)
            StatusBarMsg.Text = "Checking for VG02B..."

            mbus = New CVGModbus()
            mbus.PortName = m_PortName
            mbus.BaudRate = 9600
            mbus.DataBits = 8
            mbus.StopBits = StopBits.One
            mbus.Parity = Parity.None

            bSuccess = mbus.ReadConfig()
            If (bSuccess) Then
                'found VG02B
                StatusBarMsg.Text = "VG02B found."
                m_UnitType = UnitType.Modbus
                StatusBarType.Text = "Current Type: VG02B"
            Else
                StatusBarMsg.Text = "Failed to find a VG02 connected to the system."
                m_UnitType = UnitType.Unknown
                StatusBarType.Text = "Current Type: Unknown"
            End If      'detection of modbus VG02

        End If          'detection of legacy VG02
    End Sub

    Private Sub treeConfig_AfterSelect(ByVal sender As Object, _
       ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeConfig.AfterSelect

        ' The path is kept both for display and for the edit dialogs, then main_handleSelect
        ' decides whether btnEdit becomes usable.
        lblCurrentProperty.Text = e.Node.FullPath
        m_szCurrentPath = e.Node.FullPath
        main_handleSelect(m_szCurrentPath)
    End Sub

    ''' <summary>
    ''' Uses the slot and dialog kind left by the last main_handleSelect; the button is enabled only
    ''' after a matched path, so m_iInputIndex then points at that setting.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        Dim frmTxt As frmText
        Dim frmSel As frmSelect
        ' The current value seeds the dialog, and a cancelled dialog leaves the slot unchanged.
        Dim szTemp As String = m_arrayConfig(m_iInputIndex)

        Select Case m_iInputType
            Case 0  'plain old text
                frmTxt = New frmText(szTemp, m_szCurrentPath)
                If (frmTxt.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    m_arrayConfig(m_iInputIndex) = frmTxt.m_szValue
                End If
            Case 1  'preset options
                frmSel = New frmSelect(szTemp, m_szCurrentPath, m_arrayOptions, m_iNumOptions)
                If (frmSel.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    m_arrayConfig(m_iInputIndex) = frmSel.m_szValue
                End If
        End Select
    End Sub

    Private Sub menuFile_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFile_Exit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the unit's configuration into m_arrayConfig. Unlike main_AutoDetect, the reading
    ''' object here gets only PortName set. If ReadConfig returns False, neither m_arrayConfig nor
    ''' the status bar changes.
    ''' </summary>
    Private Sub menuFile_Read_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFile_Read.Click
        Dim mbus As CVGModbus
        Dim lv02 As CVGLegacy

        'first check to make sure our port name is okay
        If (m_PortName.Length = 0) Then
            MessageBox.Show("A valid COM PORT has not been selected. Please select a COM PORT using the Preferences menu.")
            Exit Sub    'forced an early exit
        End If

        'then detect the unit type
        If (m_UnitType = UnitType.Unknown) Then
            ' Detection runs only while the type is Unknown; a type already set by detection or
            ' Preferences is used as is.
            main_AutoDetect()
        End If

        'then create the class for reading
        Select Case m_UnitType
            Case UnitType.Modbus
                mbus = New CVGModbus()
                mbus.PortName = m_PortName
                If (mbus.ReadConfig()) Then
                    m_arrayConfig(K_NUMINPUTS) = mbus.NumInputs
                    m_arrayConfig(K_D) = mbus.D
                    'calc units
                    Select Case mbus.CalcUnits
                        Case CVGBase.VGUnits.FPS
                            m_arrayConfig(K_CALCUNITS) = "Feet/Second"
                        Case CVGBase.VGUnits.MPS
                            m_arrayConfig(K_CALCUNITS) = "Meters/Second"
                        Case CVGBase.VGUnits.TimeMS
                            m_arrayConfig(K_CALCUNITS) = "Time (milliseconds)"
                    End Select
                    m_arrayConfig(K_RD) = mbus.RD
                    m_arrayConfig(K_LIN) = mbus.LIN
                    m_arrayConfig(K_HENTRY) = mbus.hEntry
                    m_arrayConfig(K_HTOT) = mbus.hTotal
                    m_arrayConfig(K_ANGLE) = mbus.Angle
                    StatusBarMsg.Text = "Configuration of VG02 read successfully."
                End If  'mbus.readCconfig()
            Case UnitType.Legacy
                lv02 = New CVGLegacy()
                lv02.PortName = m_PortName
                If (lv02.ReadConfig()) Then
                    m_arrayConfig(K_NUMINPUTS) = lv02.NumInputs
                    m_arrayConfig(K_D) = lv02.D
                    'calc units
                    Select Case lv02.CalcUnits
                        Case CVGBase.VGUnits.FPS
                            m_arrayConfig(K_CALCUNITS) = "Feet/Second"
                        Case CVGBase.VGUnits.MPS
                            m_arrayConfig(K_CALCUNITS) = "Meters/Second"
                        Case CVGBase.VGUnits.TimeMS
                            m_arrayConfig(K_CALCUNITS) = "Time (milliseconds)"
                    End Select
                    m_arrayConfig(K_RD) = lv02.RD
                    m_arrayConfig(K_LIN) = lv02.LIN
                    m_arrayConfig(K_HENTRY) = lv02.hEntry
                    m_arrayConfig(K_HTOT) = lv02.hTotal
                    m_arrayConfig(K_ANGLE) = lv02.Angle
                    StatusBarMsg.Text = "Configuration of VG02 read successfully."
                End If  'lv02.readConfig()
            ' Reached when auto-detection found neither protocol on the port.
            Case UnitType.Unknown
                MessageBox.Show("VG02 Config could not detect the VelociGraph connected to the computer. " & _
                    "Please check the unit and all connections, then retry.")
        End Select

    End Sub

    ''' <summary>
    ''' Writes m_arrayConfig to the unit, following the same port check and detection steps as
    ''' menuFile_Read, and copies each slot to the device object's matching property before
    ''' SendConfig.
    ''' </summary>
    Private Sub menuFile_Send_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFile_Send.Click
        Dim mbus As CVGModbus
        Dim lv02 As CVGLegacy
        Dim szUnit As String

        'first check to make sure the port name is okay
        If (m_PortName.Length = 0) Then
            MessageBox.Show("A valid COM PORT has not been selected. Please select a COM PORT using the Preferences menu.")
            Exit Sub    'forced an early exit
        End If

        'then detect the unit type
        If (m_UnitType = UnitType.Unknown) Then
            main_AutoDetect()
        End If

        Select Case m_UnitType
            Case UnitType.Legacy
                lv02 = New CVGLegacy
                lv02.PortName = m_PortName
                lv02.NumInputs = m_arrayConfig(K_NUMINPUTS)
                lv02.D = m_arrayConfig(K_D)
                ' The unit text is mapped back to the enum by exact match against the three preset
                ' labels; any other text falls back to FPS.
                szUnit = m_arrayConfig(K_CALCUNITS)
                If (szUnit = "Feet/Second") Then
                    lv02.CalcUnits = CVGBase.VGUnits.FPS
                ElseIf (szUnit = "Meters/Second") Then
                    lv02.CalcUnits = CVGBase.VGUnits.MPS
                ElseIf (szUnit = "Time (milliseconds)") Then
                    lv02.CalcUnits = CVGBase.VGUnits.TimeMS
                Else
                    lv02.CalcUnits = CVGBase.VGUnits.FPS    'set a default value, there's an error
                End If
                lv02.RD = m_arrayConfig(K_RD)
                lv02.LIN = m_arrayConfig(K_LIN)
                lv02.hEntry = m_arrayConfig(K_HENTRY)
                lv02.hTotal = m_arrayConfig(K_HTOT)
                lv02.Angle = m_arrayConfig(K_ANGLE)
                If (lv02.SendConfig()) Then
                    StatusBarMsg.Text = "Configuration sent successfully."
                Else
                    StatusBarMsg.Text = "Failed to send configuration. Please check device."
                End If
            Case UnitType.Modbus
                mbus = New CVGModbus
                mbus.PortName = m_PortName
                mbus.NumInputs = m_arrayConfig(K_NUMINPUTS)
                mbus.D = m_arrayConfig(K_D)
                szUnit = m_arrayConfig(K_CALCUNITS)
                If (szUnit = "Feet/Second") Then
                    mbus.CalcUnits = CVGBase.VGUnits.FPS
                ElseIf (szUnit = "Meters/Second") Then
                    mbus.CalcUnits = CVGBase.VGUnits.MPS
                ElseIf (szUnit = "Time (milliseconds)") Then
                    mbus.CalcUnits = CVGBase.VGUnits.TimeMS
                Else
                    mbus.CalcUnits = CVGBase.VGUnits.FPS    'set a default value, there's an error
                End If
                mbus.RD = m_arrayConfig(K_RD)
                mbus.LIN = m_arrayConfig(K_LIN)
                mbus.hEntry = m_arrayConfig(K_HENTRY)
                mbus.hTotal = m_arrayConfig(K_HTOT)
                mbus.Angle = m_arrayConfig(K_ANGLE)
                If (mbus.SendConfig()) Then
                    StatusBarMsg.Text = "Configuration sent successfully."
                Else
                    StatusBarMsg.Text = "Failed to send configuration. Please check device."
                End If
            ' Covers Unknown after detection failed to find either protocol.
            Case Else
                MessageBox.Show("VG02 Config could not detect the VelociGraph connected to the computer. " & _
                    "Please check the unit and all connections, then retry.")
                StatusBarMsg.Text = "Failed to send configuration. Please check device."
        End Select

    End Sub

    Private Sub menuPref_Comm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPref_Comm.Click
        ' frmComm receives the current port and type so it can show them as the starting choice.
        Dim frm As New frmComm(m_PortName, m_UnitType)
        If (frm.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            m_PortName = frm.m_PortName
            ' The unit type follows the radio buttons; with neither checked it becomes Unknown, so
            ' the next Read or Send auto-detects.
            If (frm.optVG02B.Checked = True) Then
                m_UnitType = UnitType.Modbus
                StatusBarType.Text = "Current Type: VG02B"
            ElseIf (frm.optLegacy.Checked = True) Then
                m_UnitType = UnitType.Legacy
                StatusBarType.Text = "Current Type: Legacy"
            Else
                m_UnitType = UnitType.Unknown
                StatusBarType.Text = "Current Type: Unknown"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks every port name the system reports and keeps the last one in the array returned by
    ''' GetPortNames. With no ports, m_PortName stays empty and Read and Send ask for a port. Any
    ''' exception from the lookup is shown to the user, and the form still loads.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim portName As String

        Try
            Dim portNames As String() = SerialPort.GetPortNames()
            For Each portName In portNames
                m_PortName = portName
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub menuHelp_About_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelp_About.Click
        ' Shown modally, so the main form waits until the About dialog closes.
        Dim frm As New frmAbout()
        frm.ShowDialog()
    End Sub
End Class         'End of file
