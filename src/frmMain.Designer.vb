Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents treeConfig As System.Windows.Forms.TreeView
    Friend WithEvents mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents menuFile As System.Windows.Forms.MenuItem
    Friend WithEvents menuFile_Read As System.Windows.Forms.MenuItem
    Friend WithEvents menuFile_Send As System.Windows.Forms.MenuItem
    Friend WithEvents menuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents menuFile_Exit As System.Windows.Forms.MenuItem
    Friend WithEvents menuPref As System.Windows.Forms.MenuItem
    Friend WithEvents menuPref_Comm As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelp_Program As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelp_Hardware As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelp_About As System.Windows.Forms.MenuItem
    Friend WithEvents pbRefImage As System.Windows.Forms.PictureBox
    Friend WithEvents groupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents lblCurrentProperty As System.Windows.Forms.Label
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarMsg As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarType As System.Windows.Forms.StatusBarPanel

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Number of Screens")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("d")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Calculation Units")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Basic Configuration", New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3})
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("rd")
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("l_in")
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("h_entry")
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("h_tot")
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Angle")
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("3-Input Configuration", New System.Windows.Forms.TreeNode() {TreeNode5, TreeNode6, TreeNode7, TreeNode8, TreeNode9})
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.treeConfig = New System.Windows.Forms.TreeView
        Me.mainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.menuFile = New System.Windows.Forms.MenuItem
        Me.menuFile_Read = New System.Windows.Forms.MenuItem
        Me.menuFile_Send = New System.Windows.Forms.MenuItem
        Me.menuItem1 = New System.Windows.Forms.MenuItem
        Me.menuFile_Exit = New System.Windows.Forms.MenuItem
        Me.menuPref = New System.Windows.Forms.MenuItem
        Me.menuPref_Comm = New System.Windows.Forms.MenuItem
        Me.menuHelp = New System.Windows.Forms.MenuItem
        Me.menuHelp_Program = New System.Windows.Forms.MenuItem
        Me.menuHelp_Hardware = New System.Windows.Forms.MenuItem
        Me.menuHelp_About = New System.Windows.Forms.MenuItem
        Me.pbRefImage = New System.Windows.Forms.PictureBox
        Me.groupBox1 = New System.Windows.Forms.GroupBox
        Me.btnEdit = New System.Windows.Forms.Button
        Me.lblCurrentProperty = New System.Windows.Forms.Label
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusBarMsg = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarType = New System.Windows.Forms.StatusBarPanel
        CType(Me.pbRefImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupBox1.SuspendLayout()
        CType(Me.StatusBarMsg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'treeConfig
        '
        Me.treeConfig.Location = New System.Drawing.Point(8, 16)
        Me.treeConfig.Name = "treeConfig"
        TreeNode1.Name = ""
        TreeNode1.Text = "Number of Screens"
        TreeNode2.Name = ""
        TreeNode2.Text = "d"
        TreeNode3.Name = ""
        TreeNode3.Text = "Calculation Units"
        TreeNode4.Name = ""
        TreeNode4.Text = "Basic Configuration"
        TreeNode5.Name = ""
        TreeNode5.Text = "rd"
        TreeNode6.Name = ""
        TreeNode6.Text = "l_in"
        TreeNode7.Name = ""
        TreeNode7.Text = "h_entry"
        TreeNode8.Name = ""
        TreeNode8.Text = "h_tot"
        TreeNode9.Name = ""
        TreeNode9.Text = "Angle"
        TreeNode10.Name = ""
        TreeNode10.Text = "3-Input Configuration"
        Me.treeConfig.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode4, TreeNode10})
        Me.treeConfig.Scrollable = False
        Me.treeConfig.Size = New System.Drawing.Size(176, 288)
        Me.treeConfig.TabIndex = 3
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFile, Me.menuPref, Me.menuHelp})
        '
        'menuFile
        '
        Me.menuFile.Index = 0
        Me.menuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFile_Read, Me.menuFile_Send, Me.menuItem1, Me.menuFile_Exit})
        Me.menuFile.Text = "&File"
        '
        'menuFile_Read
        '
        Me.menuFile_Read.Index = 0
        Me.menuFile_Read.Text = "Read Config"
        '
        'menuFile_Send
        '
        Me.menuFile_Send.Index = 1
        Me.menuFile_Send.Text = "S&end Config"
        '
        'menuItem1
        '
        Me.menuItem1.Index = 2
        Me.menuItem1.Text = "-"
        '
        'menuFile_Exit
        '
        Me.menuFile_Exit.Index = 3
        Me.menuFile_Exit.Text = "E&xit"
        '
        'menuPref
        '
        Me.menuPref.Index = 1
        Me.menuPref.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuPref_Comm})
        Me.menuPref.Text = "&Preferences"
        '
        'menuPref_Comm
        '
        Me.menuPref_Comm.Index = 0
        Me.menuPref_Comm.Text = "&Communications"
        '
        'menuHelp
        '
        Me.menuHelp.Index = 2
        Me.menuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuHelp_Program, Me.menuHelp_Hardware, Me.menuHelp_About})
        Me.menuHelp.Text = "&Help"
        '
        'menuHelp_Program
        '
        Me.menuHelp_Program.Index = 0
        Me.menuHelp_Program.Text = "VG02 Config Help"
        '
        'menuHelp_Hardware
        '
        Me.menuHelp_Hardware.Index = 1
        Me.menuHelp_Hardware.Text = "VG02 Hardware Manual"
        '
        'menuHelp_About
        '
        Me.menuHelp_About.Index = 2
        Me.menuHelp_About.Text = "About..."
        '
        'pbRefImage
        '
        Me.pbRefImage.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.pbRefImage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pbRefImage.Image = CType(resources.GetObject("pbRefImage.Image"), System.Drawing.Image)
        Me.pbRefImage.Location = New System.Drawing.Point(184, 16)
        Me.pbRefImage.Name = "pbRefImage"
        Me.pbRefImage.Size = New System.Drawing.Size(496, 288)
        Me.pbRefImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbRefImage.TabIndex = 4
        Me.pbRefImage.TabStop = False
        '
        'groupBox1
        '
        Me.groupBox1.Controls.Add(Me.btnEdit)
        Me.groupBox1.Controls.Add(Me.lblCurrentProperty)
        Me.groupBox1.Location = New System.Drawing.Point(7, 312)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(673, 48)
        Me.groupBox1.TabIndex = 5
        Me.groupBox1.TabStop = False
        Me.groupBox1.Text = "Property"
        '
        'btnEdit
        '
        Me.btnEdit.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.btnEdit.Location = New System.Drawing.Point(536, 16)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(120, 24)
        Me.btnEdit.TabIndex = 6
        Me.btnEdit.Text = "EDIT"
        '
        'lblCurrentProperty
        '
        Me.lblCurrentProperty.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCurrentProperty.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentProperty.Location = New System.Drawing.Point(64, 16)
        Me.lblCurrentProperty.Name = "lblCurrentProperty"
        Me.lblCurrentProperty.Size = New System.Drawing.Size(456, 24)
        Me.lblCurrentProperty.TabIndex = 5
        Me.lblCurrentProperty.Text = ". . ."
        Me.lblCurrentProperty.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 361)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarMsg, Me.StatusBarType})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(688, 24)
        Me.StatusBar1.SizingGrip = False
        Me.StatusBar1.TabIndex = 6
        Me.StatusBar1.Text = "StatusBar1"
        '
        'StatusBarMsg
        '
        Me.StatusBarMsg.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusBarMsg.Name = "StatusBarMsg"
        Me.StatusBarMsg.Text = "Welcome to VG02Config"
        Me.StatusBarMsg.Width = 488
        '
        'StatusBarType
        '
        Me.StatusBarType.Name = "StatusBarType"
        Me.StatusBarType.Text = "Current Type: Unknown"
        Me.StatusBarType.Width = 200
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(688, 385)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.groupBox1)
        Me.Controls.Add(Me.pbRefImage)
        Me.Controls.Add(Me.treeConfig)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.mainMenu1
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.Text = "VG02 Config"
        CType(Me.pbRefImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupBox1.ResumeLayout(False)
        CType(Me.StatusBarMsg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
