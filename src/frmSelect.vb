Public Class frmSelect
    Public m_szValue As String = ""

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        m_szValue = Me.cboValue.Text

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only the first refNumOptions entries of refOptions are current: later slots can still hold
    ''' options from a previously selected node, so they are not offered.
    ''' </summary>
    Public Sub New(ByVal refValue As String, ByVal refPath As String, ByVal refOptions() As String, ByVal refNumOptions As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.m_szValue = refValue
        lblPath.Text = refPath
        For i As Integer = 0 To refNumOptions - 1
            cboValue.Items.Add(refOptions(i))
        Next
        ' Gives -1 when the current value is not an option, which leaves nothing chosen.
        cboValue.SelectedIndex = cboValue.FindStringExact(refValue)

    End Sub
End Class
