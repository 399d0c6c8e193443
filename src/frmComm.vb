''' <summary>
''' Dialog for choosing a serial port from those found on the machine, preselecting the port passed
''' to the constructor and checking a radio option for the unit type. On OK the combo text is copied
''' into m_PortName, which the caller reads after the dialog closes; Cancel leaves it as given.
''' </summary>
Public Class frmComm
    Public m_PortName As String = ""

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        m_PortName = Me.cboPort.Text

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmComm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sName As String
        Dim sPorts() As String = System.IO.Ports.SerialPort.GetPortNames()

        cboPort.Items.Clear()

        For Each sName In sPorts
            cboPort.Items.Add(sName)
        Next
        ' Sorting is set before the lookup so the index found matches the final sorted order.
        cboPort.Sorted = True

        ' An empty or absent name gives -1, leaving nothing selected.
        cboPort.SelectedIndex = cboPort.FindStringExact(Me.m_PortName)

    End Sub

    Public Sub New(ByVal refPortName As String, ByVal refVGType As VG02Config.frmMain.UnitType)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.m_PortName = refPortName
        ' Any other value leaves the options as the designer set them.
        Select Case refVGType
            Case VG02Config.frmMain.UnitType.Legacy
                optLegacy.Checked = True
            Case VG02Config.frmMain.UnitType.Modbus
                optVG02B.Checked = True
            Case VG02Config.frmMain.UnitType.Unknown
                optAuto.Checked = True
        End Select

    End Sub
End Class
