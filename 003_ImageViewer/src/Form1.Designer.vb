Partial Class Form1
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

    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents dlgNew As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents lblDimensions As System.Windows.Forms.Label
    Friend WithEvents lblImage As System.Windows.Forms.Label
    Friend WithEvents lblImageNumber As System.Windows.Forms.Label
    Friend WithEvents chkOverwrite As System.Windows.Forms.CheckBox
    Friend WithEvents dlgImport As System.Windows.Forms.OpenFileDialog
    Friend WithEvents dlgExport As System.Windows.Forms.SaveFileDialog
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnPrevious As System.Windows.Forms.Button
    Friend WithEvents picMain As System.Windows.Forms.PictureBox
    Friend WithEvents lblDimen As System.Windows.Forms.Label
    Friend WithEvents dlgSaveAs As System.Windows.Forms.SaveFileDialog
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnJump As System.Windows.Forms.Button
    Friend WithEvents mnuImage As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExporttoClipboard As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportRange As System.Windows.Forms.MenuItem
    Friend WithEvents dlgExportRange As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents lblOffsetX As System.Windows.Forms.Label
    Friend WithEvents lblOffsetY As System.Windows.Forms.Label
    Friend WithEvents mnuImportRange As System.Windows.Forms.MenuItem
    Friend WithEvents dlgImportRange As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents mnuOffsets As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMirImport As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.btnImport = New System.Windows.Forms.Button
        Me.picMain = New System.Windows.Forms.PictureBox
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuNew = New System.Windows.Forms.MenuItem
        Me.mnuOpen = New System.Windows.Forms.MenuItem
        Me.mnuSave = New System.Windows.Forms.MenuItem
        Me.mnuSaveAs = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuImage = New System.Windows.Forms.MenuItem
        Me.mnuImportRange = New System.Windows.Forms.MenuItem
        Me.mnuExporttoClipboard = New System.Windows.Forms.MenuItem
        Me.mnuExportRange = New System.Windows.Forms.MenuItem
        Me.mnuOffsets = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.dlgNew = New System.Windows.Forms.FolderBrowserDialog
        Me.lblDimensions = New System.Windows.Forms.Label
        Me.lblImage = New System.Windows.Forms.Label
        Me.lblImageNumber = New System.Windows.Forms.Label
        Me.chkOverwrite = New System.Windows.Forms.CheckBox
        Me.dlgImport = New System.Windows.Forms.OpenFileDialog
        Me.btnExport = New System.Windows.Forms.Button
        Me.dlgExport = New System.Windows.Forms.SaveFileDialog
        Me.btnNext = New System.Windows.Forms.Button
        Me.btnPrevious = New System.Windows.Forms.Button
        Me.lblDimen = New System.Windows.Forms.Label
        Me.dlgSaveAs = New System.Windows.Forms.SaveFileDialog
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog
        Me.btnJump = New System.Windows.Forms.Button
        Me.dlgExportRange = New System.Windows.Forms.FolderBrowserDialog
        Me.lblOffsetX = New System.Windows.Forms.Label
        Me.lblOffsetY = New System.Windows.Forms.Label
        Me.dlgImportRange = New System.Windows.Forms.FolderBrowserDialog
        Me.mnuMirImport = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(200, 472)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(64, 24)
        Me.btnImport.TabIndex = 0
        Me.btnImport.Text = "&Import"
        '
        'picMain
        '
        Me.picMain.BackColor = System.Drawing.Color.Black
        Me.picMain.Location = New System.Drawing.Point(8, 8)
        Me.picMain.Name = "picMain"
        Me.picMain.Size = New System.Drawing.Size(560, 416)
        Me.picMain.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picMain.TabIndex = 1
        Me.picMain.TabStop = False
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuImage, Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNew, Me.mnuOpen, Me.mnuSave, Me.mnuSaveAs, Me.MenuItem6, Me.mnuExit})
        Me.mnuFile.Text = "&File"
        '
        'mnuNew
        '
        Me.mnuNew.Index = 0
        Me.mnuNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.mnuNew.Text = "&New"
        '
        'mnuOpen
        '
        Me.mnuOpen.Index = 1
        Me.mnuOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuOpen.Text = "&Open..."
        '
        'mnuSave
        '
        Me.mnuSave.Index = 2
        Me.mnuSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mnuSave.Text = "&Save"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Index = 3
        Me.mnuSaveAs.Text = "&Save As..."
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 4
        Me.MenuItem6.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 5
        Me.mnuExit.Shortcut = System.Windows.Forms.Shortcut.AltF4
        Me.mnuExit.Text = "&Exit"
        '
        'mnuImage
        '
        Me.mnuImage.Index = 1
        Me.mnuImage.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuImportRange, Me.mnuExporttoClipboard, Me.mnuExportRange, Me.mnuOffsets, Me.mnuMirImport})
        Me.mnuImage.Text = "&Image"
        '
        'mnuImportRange
        '
        Me.mnuImportRange.Index = 0
        Me.mnuImportRange.Text = "&Import Range..."
        '
        'mnuExporttoClipboard
        '
        Me.mnuExporttoClipboard.Index = 1
        Me.mnuExporttoClipboard.Text = "&Export to Clipboard"
        '
        'mnuExportRange
        '
        Me.mnuExportRange.Index = 2
        Me.mnuExportRange.Text = "&Export Range..."
        '
        'mnuOffsets
        '
        Me.mnuOffsets.Index = 3
        Me.mnuOffsets.Text = "&Edit Offsets"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 2
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAbout})
        Me.mnuHelp.Text = "&Help"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 0
        Me.mnuAbout.Text = "&About"
        '
        'dlgNew
        '
        Me.dlgNew.Description = "Please choose a folder where you would like the image library to be created."
        '
        'lblDimensions
        '
        Me.lblDimensions.Location = New System.Drawing.Point(8, 440)
        Me.lblDimensions.Name = "lblDimensions"
        Me.lblDimensions.Size = New System.Drawing.Size(72, 16)
        Me.lblDimensions.TabIndex = 2
        Me.lblDimensions.Text = "Dimensions:"
        '
        'lblImage
        '
        Me.lblImage.Location = New System.Drawing.Point(360, 440)
        Me.lblImage.Name = "lblImage"
        Me.lblImage.Size = New System.Drawing.Size(48, 16)
        Me.lblImage.TabIndex = 3
        Me.lblImage.Text = "Image: "
        '
        'lblImageNumber
        '
        Me.lblImageNumber.Location = New System.Drawing.Point(408, 440)
        Me.lblImageNumber.Name = "lblImageNumber"
        Me.lblImageNumber.Size = New System.Drawing.Size(80, 16)
        Me.lblImageNumber.TabIndex = 4
        Me.lblImageNumber.Text = "0 of 0"
        '
        'chkOverwrite
        '
        Me.chkOverwrite.Location = New System.Drawing.Point(496, 440)
        Me.chkOverwrite.Name = "chkOverwrite"
        Me.chkOverwrite.Size = New System.Drawing.Size(72, 16)
        Me.chkOverwrite.TabIndex = 5
        Me.chkOverwrite.Text = "Overwrite"
        '
        'dlgImport
        '
        Me.dlgImport.Filter = "Image Files|*.bmp;*.jpg|All files|*.*"
        Me.dlgImport.Title = "Please select an image to import."
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(280, 472)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(64, 24)
        Me.btnExport.TabIndex = 6
        Me.btnExport.Text = "&Export"
        '
        'dlgExport
        '
        Me.dlgExport.Filter = "Bitmap (*.bmp)|*.bmp|All files|*.*"
        Me.dlgExport.Title = "Please choose a destination for your exported image."
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(120, 472)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(64, 24)
        Me.btnNext.TabIndex = 7
        Me.btnNext.Text = "&Next"
        '
        'btnPrevious
        '
        Me.btnPrevious.Location = New System.Drawing.Point(40, 472)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Size = New System.Drawing.Size(64, 24)
        Me.btnPrevious.TabIndex = 8
        Me.btnPrevious.Text = "&Previous"
        '
        'lblDimen
        '
        Me.lblDimen.Location = New System.Drawing.Point(80, 440)
        Me.lblDimen.Name = "lblDimen"
        Me.lblDimen.Size = New System.Drawing.Size(80, 16)
        Me.lblDimen.TabIndex = 9
        Me.lblDimen.Text = "0 x 0"
        '
        'dlgSaveAs
        '
        Me.dlgSaveAs.Filter = "Game Image Library (*.gil)|*.gil|All files|*.*"
        Me.dlgSaveAs.Title = "Please choose a destination for your image library to be saved."
        '
        'dlgOpen
        '
        Me.dlgOpen.Filter = "Game Image Library (*.gil)|*.gil|All files|*.*"
        Me.dlgOpen.Title = "Please select an image library to open."
        '
        'btnJump
        '
        Me.btnJump.Location = New System.Drawing.Point(360, 472)
        Me.btnJump.Name = "btnJump"
        Me.btnJump.Size = New System.Drawing.Size(64, 24)
        Me.btnJump.TabIndex = 10
        Me.btnJump.Text = "&Jump"
        '
        'dlgExportRange
        '
        Me.dlgExportRange.Description = "Please choose a folder to export the images."
        '
        'lblOffsetX
        '
        Me.lblOffsetX.Location = New System.Drawing.Point(176, 440)
        Me.lblOffsetX.Name = "lblOffsetX"
        Me.lblOffsetX.Size = New System.Drawing.Size(88, 16)
        Me.lblOffsetX.TabIndex = 11
        Me.lblOffsetX.Text = "Offset X: 0"
        '
        'lblOffsetY
        '
        Me.lblOffsetY.Location = New System.Drawing.Point(264, 440)
        Me.lblOffsetY.Name = "lblOffsetY"
        Me.lblOffsetY.Size = New System.Drawing.Size(88, 16)
        Me.lblOffsetY.TabIndex = 12
        Me.lblOffsetY.Text = "Offset Y: 0"
        '
        'dlgImportRange
        '
        Me.dlgImportRange.Description = "Please select the path that contains your images to import."
        Me.dlgImportRange.ShowNewFolderButton = False
        '
        'mnuMirImport
        '
        Me.mnuMirImport.Index = 4
        Me.mnuMirImport.Text = "&Mir Import"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(584, 513)
        Me.Controls.Add(Me.lblOffsetY)
        Me.Controls.Add(Me.lblOffsetX)
        Me.Controls.Add(Me.btnJump)
        Me.Controls.Add(Me.lblDimen)
        Me.Controls.Add(Me.btnPrevious)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.chkOverwrite)
        Me.Controls.Add(Me.lblImageNumber)
        Me.Controls.Add(Me.lblImage)
        Me.Controls.Add(Me.lblDimensions)
        Me.Controls.Add(Me.picMain)
        Me.Controls.Add(Me.btnImport)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.mnuMain
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "[ Image Viewer ]"
        Me.ResumeLayout(False)

    End Sub

End Class
