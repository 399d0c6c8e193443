Imports System.Reflection

''' <summary>
''' The main window and its dialogs, driven through frmMain's own menus and buttons. A dialog that
''' frmMain shows with ShowDialog is answered through its own buttons by WhenShown.
''' </summary>
Public Class FormsTests

    ''' <summary>
    ''' Reads frmMain's private m_arrayConfig by reflection; GetField gives Nothing for a wrong
    ''' name, so renaming the field makes the GetValue call throw.
    ''' </summary>
    Friend Shared Function Config(ByVal frm As frmMain) As String()
        Return GetType(frmMain).GetField("m_arrayConfig", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
    End Function

    Private Shared Sub SelectPath(ByVal frm As frmMain, ByVal szPath As String)
        ' Only the first two names are walked, a top-level node and then one child, each matched
        ' by exact Text; First throws when nothing matches.
        Dim szNames() As String = szPath.Split("\"c)
        Dim node As TreeNode = frm.treeConfig.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = szNames(0))
        If szNames.Length > 1 Then node = node.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = szNames(1))
        frm.treeConfig.SelectedNode = node
    End Sub

    ''' <summary>
    ''' Runs answer on the dialog of type T once a modal loop has shown it.
    ''' </summary>
    Private Shared Sub WhenShown(Of T As Form)(ByVal answer As Action(Of T))
        ' Tick runs on the UI thread and so also inside the modal loop ShowDialog starts; call
        ' WhenShown before the click that opens the dialog, since that click returns only once the
        ' dialog closes.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dlg As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                   ' A form can be in OpenForms before it is visible, and the
                                   ' timer is stopped before answering so later ticks cannot
                                   ' answer another dialog of the same type.
                                   If dlg IsNot Nothing AndAlso dlg.Visible Then
                                       timer.Stop()
                                       answer(dlg)
                                   End If
                               End Sub
        timer.Start()
    End Sub

    <Fact>
    Public Sub MainWindowOpensAndFileExitClosesIt()
        ' Kept out of a Using block because the test closes the window through its own Exit item
        ' and then checks that this disposed it.
        Dim frm As New frmMain()
        frm.Show()
        Assert.NotNull(frm.pbRefImage.Image)
        Assert.NotNull(frm.Icon)
        Assert.Equal(2, frm.treeConfig.Nodes.Count)
        Assert.Equal("Welcome to VG02Config", frm.StatusBarMsg.Text)
        Assert.Equal("Current Type: Unknown", frm.StatusBarType.Text)
        frm.menuFile_Exit.PerformClick()
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub SelectingAFieldShowsItsPathAndEnablesEdit()
        Using frm As New frmMain()
            frm.Show()
            SelectPath(frm, "Basic Configuration\d")
            Assert.Equal("Basic Configuration\d", frm.lblCurrentProperty.Text)
            ' A field enables Edit and a group node disables it.
            Assert.True(frm.btnEdit.Enabled)
            SelectPath(frm, "Basic Configuration")
            Assert.Equal("Basic Configuration", frm.lblCurrentProperty.Text)
            Assert.False(frm.btnEdit.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub SelectOffersOnlyTheCurrentOptionsAndOkStoresTheChoice()
        Using frm As New frmMain()
            frm.Show()
            ' Calculation Units leaves a third option behind that Number of Screens does not offer.
            SelectPath(frm, "Basic Configuration\Calculation Units")
            ' Its two options reach the dialog through slots that Calculation Units filled with
            ' three, so only refNumOptions of them may be offered.
            SelectPath(frm, "Basic Configuration\Number of Screens")
            Dim offered() As String = Nothing, chosen As String = Nothing
            ' Registered before btnEdit is clicked, because that click blocks in ShowDialog until
            ' the answer presses OK.
            WhenShown(Of frmSelect)(Sub(dlg)
                                        offered = dlg.cboValue.Items.Cast(Of String)().ToArray()
                                        chosen = dlg.cboValue.Text
                                        dlg.cboValue.SelectedIndex = 1
                                        dlg.OK_Button.PerformClick()
                                    End Sub)
            frm.btnEdit.PerformClick()
            ' "2" was preselected by FindStringExact, and choosing index 1 stores "3" at index 0
            ' of the configuration.
            Assert.Equal({"2", "3"}, offered)
            Assert.Equal("2", chosen)
            Assert.Equal("3", Config(frm)(0))
        End Using
    End Sub

    <Fact>
    Public Sub TextOkStoresTheTypedTextAndCancelKeepsIt()
        Using frm As New frmMain()
            frm.Show()
            SelectPath(frm, "3-Input Configuration\l_in")
            Dim shown As String = Nothing
            WhenShown(Of frmText)(Sub(dlg)
                                      shown = dlg.txtValue.Text
                                      dlg.txtValue.Text = "25.5"
                                      dlg.OK_Button.PerformClick()
                                  End Sub)
            frm.btnEdit.PerformClick()
            ' The dialog opens on the new window's value for l_in, and OK stores the typed "25.5"
            ' at index 4 unchanged.
            Assert.Equal("24.166", shown)
            Assert.Equal("25.5", Config(frm)(4))
            ' Typing "99" and cancelling must leave the value that the first edit stored.
            WhenShown(Of frmText)(Sub(dlg)
                                      dlg.txtValue.Text = "99"
                                      dlg.Cancel_Button.PerformClick()
                                  End Sub)
            frm.btnEdit.PerformClick()
            Assert.Equal("25.5", Config(frm)(4))
        End Using
    End Sub

    <Fact>
    Public Sub CommunicationsOkStoresPortAndKindAndCancelKeepsThem()
        Using frm As New frmMain()
            frm.Show()
            ' Needs no tree selection; the answer types a port path and picks VG02B before OK.
            WhenShown(Of frmComm)(Sub(dlg)
                                      dlg.cboPort.Text = "/tmp/vg02b"
                                      dlg.optVG02B.Checked = True
                                      dlg.OK_Button.PerformClick()
                                  End Sub)
            frm.menuPref_Comm.PerformClick()
            Assert.Equal("Current Type: VG02B", frm.StatusBarType.Text)
            ' m_PortName is private, so reflection checks that OK stored the typed path.
            Assert.Equal("/tmp/vg02b", GetType(frmMain).GetField("m_PortName", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm))
            Dim bVG02B As Boolean
            WhenShown(Of frmComm)(Sub(dlg)
                                      ' The reopened dialog must show the stored kind; switching
                                      ' to Legacy and then cancelling must leave the status on
                                      ' VG02B.
                                      bVG02B = dlg.optVG02B.Checked
                                      dlg.optLegacy.Checked = True
                                      dlg.Cancel_Button.PerformClick()
                                  End Sub)
            frm.menuPref_Comm.PerformClick()
            Assert.True(bVG02B)
            Assert.Equal("Current Type: VG02B", frm.StatusBarType.Text)
        End Using
    End Sub

    <Fact>
    Public Sub HelpAboutShowsNameAndVersion()
        Using frm As New frmMain()
            frm.Show()
            Dim szName As String = Nothing, szVersion As String = Nothing
            ' frmAbout builds lblVersion from the assembly version, so this test holds only while
            ' that version begins with 1.0, and lblName must equal the main window's title.
            WhenShown(Of frmAbout)(Sub(dlg)
                                       szName = dlg.lblName.Text
                                       szVersion = dlg.lblVersion.Text
                                       dlg.OK_Button.PerformClick()
                                   End Sub)
            frm.menuHelp_About.PerformClick()
            Assert.Equal(frm.Text, szName)
            Assert.StartsWith("Version 1.0", szVersion)
        End Using
    End Sub

End Class
