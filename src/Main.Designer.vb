Partial Friend Class Main
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private WithEvents MenuGame As System.Windows.Forms.MenuItem
    Private WithEvents CentralBox As PictureBox
    Private WithEvents MenuHelpTopics As System.Windows.Forms.MenuItem
    Private WithEvents MenuExit As System.Windows.Forms.MenuItem
    Private WithEvents MenuSatellite As System.Windows.Forms.MenuItem
    Private WithEvents MenuGarrinor As System.Windows.Forms.MenuItem
    Private WithEvents CandidateBox As PictureBox
    Private WithEvents MenuAbout As System.Windows.Forms.MenuItem
    Private WithEvents DigitBox As PictureBox
    Private WithEvents MenuUndo As MenuItem
    Private WithEvents MenuWebsite As MenuItem
    Private WithEvents MenuHelp As MenuItem
    Private WithEvents MenuSaveAs As MenuItem
    Private WithEvents MenuCopyMarks As MenuItem
    Private WithEvents MainMenu1 As MainMenu
    Private WithEvents MenuOpen As MenuItem
    Private WithEvents GridBox As PictureBox
    Private WithEvents MenuPasteCS As MenuItem
    Private WithEvents MenuSACat As MenuItem
    Private WithEvents MenuGetSA As MenuItem
    Private WithEvents MenuSaveFree As MenuItem
    Private WithEvents MenuPasteCX As MenuItem
    Private WithEvents MenuShowAll As MenuItem
    Private WithEvents MenuCopy As MenuItem
    Private WithEvents MenuPaste As MenuItem
    Private WithEvents Timer1 As Timer
    Private WithEvents TimerBox As PictureBox
    Private WithEvents MenuCXCat As MenuItem
    Private WithEvents MenuGetCX As MenuItem
    Private WithEvents MenuCSCat As MenuItem
    Private WithEvents MenuGetCS As MenuItem
    Private WithEvents MenuItem3 As MenuItem
    Private WithEvents MenuEdit As MenuItem
    Private WithEvents MenuRegister As MenuItem
    Private WithEvents SaveDlg As SaveFileDialog
    Private WithEvents OpenDlg As OpenFileDialog
    Private WithEvents MenuRestart As MenuItem
    Private WithEvents MenuSave As MenuItem
    Private WithEvents PuzzleBox As PictureBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuGame = New System.Windows.Forms.MenuItem()
        Me.MenuWebsite = New System.Windows.Forms.MenuItem()
        Me.MenuGetCS = New System.Windows.Forms.MenuItem()
        Me.MenuCSCat = New System.Windows.Forms.MenuItem()
        Me.MenuGetCX = New System.Windows.Forms.MenuItem()
        Me.MenuCXCat = New System.Windows.Forms.MenuItem()
        Me.MenuGetSA = New System.Windows.Forms.MenuItem()
        Me.MenuSACat = New System.Windows.Forms.MenuItem()
        Me.MenuOpen = New System.Windows.Forms.MenuItem()
        Me.MenuSave = New System.Windows.Forms.MenuItem()
        Me.MenuSaveAs = New System.Windows.Forms.MenuItem()
        Me.MenuShowAll = New System.Windows.Forms.MenuItem()
        Me.MenuRestart = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.MenuExit = New System.Windows.Forms.MenuItem()
        Me.MenuEdit = New System.Windows.Forms.MenuItem()
        Me.MenuUndo = New System.Windows.Forms.MenuItem()
        Me.MenuCopy = New System.Windows.Forms.MenuItem()
        Me.MenuCopyMarks = New System.Windows.Forms.MenuItem()
        Me.MenuPaste = New System.Windows.Forms.MenuItem()
        Me.MenuHelp = New System.Windows.Forms.MenuItem()
        Me.MenuHelpTopics = New System.Windows.Forms.MenuItem()
        Me.MenuAbout = New System.Windows.Forms.MenuItem()
        Me.MenuRegister = New System.Windows.Forms.MenuItem()
        Me.MenuGarrinor = New System.Windows.Forms.MenuItem()
        Me.MenuSaveFree = New System.Windows.Forms.MenuItem()
        Me.MenuPasteCS = New System.Windows.Forms.MenuItem()
        Me.MenuPasteCX = New System.Windows.Forms.MenuItem()
        Me.MenuSatellite = New System.Windows.Forms.MenuItem()
        Me.PuzzleBox = New System.Windows.Forms.PictureBox()
        Me.DigitBox = New System.Windows.Forms.PictureBox()
        Me.GridBox = New System.Windows.Forms.PictureBox()
        Me.OpenDlg = New System.Windows.Forms.OpenFileDialog()
        Me.SaveDlg = New System.Windows.Forms.SaveFileDialog()
        Me.TimerBox = New System.Windows.Forms.PictureBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.CandidateBox = New System.Windows.Forms.PictureBox()
        Me.CentralBox = New System.Windows.Forms.PictureBox()
        CType(Me.PuzzleBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DigitBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TimerBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CandidateBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CentralBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuGame, Me.MenuEdit, Me.MenuHelp, Me.MenuGarrinor})
        '
        'MenuGame
        '
        Me.MenuGame.Index = 0
        Me.MenuGame.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuWebsite, Me.MenuOpen, Me.MenuSave, Me.MenuSaveAs, Me.MenuShowAll, Me.MenuRestart, Me.MenuItem3, Me.MenuExit})
        Me.MenuGame.Text = "Game"
        '
        'MenuWebsite
        '
        Me.MenuWebsite.Index = 0
        Me.MenuWebsite.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuGetCS, Me.MenuCSCat, Me.MenuGetCX, Me.MenuCXCat, Me.MenuGetSA, Me.MenuSACat})
        Me.MenuWebsite.Text = "puzzles.example"
        '
        'MenuGetCS
        '
        Me.MenuGetCS.Index = 0
        Me.MenuGetCS.Text = "Get Latest Clueless Special"
        '
        'MenuCSCat
        '
        Me.MenuCSCat.Index = 1
        Me.MenuCSCat.Text = "Select Clueless From Archive..."
        '
        'MenuGetCX
        '
        Me.MenuGetCX.Index = 2
        Me.MenuGetCX.Text = "Get Latest Clueless Explosion"
        '
        'MenuCXCat
        '
        Me.MenuCXCat.Index = 3
        Me.MenuCXCat.Text = "Select Explosion From Archive..."
        '
        'MenuGetSA
        '
        Me.MenuGetSA.Index = 4
        Me.MenuGetSA.Text = "Get Latest Samurai"
        '
        'MenuSACat
        '
        Me.MenuSACat.Index = 5
        Me.MenuSACat.Text = "Select Samurai From Archive..."
        '
        'MenuOpen
        '
        Me.MenuOpen.Index = 1
        Me.MenuOpen.Text = "Open..."
        '
        'MenuSave
        '
        Me.MenuSave.Enabled = False
        Me.MenuSave.Index = 2
        Me.MenuSave.Text = "Save"
        '
        'MenuSaveAs
        '
        Me.MenuSaveAs.Enabled = False
        Me.MenuSaveAs.Index = 3
        Me.MenuSaveAs.Text = "Save As..."
        '
        'MenuShowAll
        '
        Me.MenuShowAll.Index = 4
        Me.MenuShowAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.MenuShowAll.Text = "Show All"
        '
        'MenuRestart
        '
        Me.MenuRestart.Enabled = False
        Me.MenuRestart.Index = 5
        Me.MenuRestart.Text = "Restart"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 6
        Me.MenuItem3.Text = "-"
        '
        'MenuExit
        '
        Me.MenuExit.Index = 7
        Me.MenuExit.Text = "Exit"
        '
        'MenuEdit
        '
        Me.MenuEdit.Index = 1
        Me.MenuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuUndo, Me.MenuCopy, Me.MenuCopyMarks, Me.MenuPaste})
        Me.MenuEdit.Text = "Edit"
        '
        'MenuUndo
        '
        Me.MenuUndo.Enabled = False
        Me.MenuUndo.Index = 0
        Me.MenuUndo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
        Me.MenuUndo.Text = "Undo"
        '
        'MenuCopy
        '
        Me.MenuCopy.Enabled = False
        Me.MenuCopy.Index = 1
        Me.MenuCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.MenuCopy.Text = "Copy Solution"
        '
        'MenuCopyMarks
        '
        Me.MenuCopyMarks.Enabled = False
        Me.MenuCopyMarks.Index = 2
        Me.MenuCopyMarks.Text = "Copy Possibilities"
        '
        'MenuPaste
        '
        Me.MenuPaste.Index = 3
        Me.MenuPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
        Me.MenuPaste.Text = "Paste"
        '
        'MenuHelp
        '
        Me.MenuHelp.Index = 2
        Me.MenuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuHelpTopics, Me.MenuAbout, Me.MenuRegister})
        Me.MenuHelp.Text = "Help"
        '
        'MenuHelpTopics
        '
        Me.MenuHelpTopics.Index = 0
        Me.MenuHelpTopics.Text = "Online User Guide"
        '
        'MenuAbout
        '
        Me.MenuAbout.Index = 1
        Me.MenuAbout.Text = "About..."
        '
        'MenuRegister
        '
        Me.MenuRegister.Index = 2
        Me.MenuRegister.Text = "Register..."
        '
        'MenuGarrinor
        '
        Me.MenuGarrinor.Index = 3
        Me.MenuGarrinor.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuSaveFree, Me.MenuPasteCS, Me.MenuPasteCX, Me.MenuSatellite})
        Me.MenuGarrinor.Text = "Owner"
        Me.MenuGarrinor.Visible = False
        '
        'MenuSaveFree
        '
        Me.MenuSaveFree.Index = 0
        Me.MenuSaveFree.Text = "Save Free..."
        '
        'MenuPasteCS
        '
        Me.MenuPasteCS.Index = 1
        Me.MenuPasteCS.Text = "Paste Clueless"
        '
        'MenuPasteCX
        '
        Me.MenuPasteCX.Index = 2
        Me.MenuPasteCX.Text = "Paste Explosion"
        '
        'MenuSatellite
        '
        Me.MenuSatellite.Index = 3
        Me.MenuSatellite.Text = "Make Satellite"
        '
        'PuzzleBox
        '
        Me.PuzzleBox.Location = New System.Drawing.Point(6, 6)
        Me.PuzzleBox.Name = "PuzzleBox"
        Me.PuzzleBox.Size = New System.Drawing.Size(79, 71)
        Me.PuzzleBox.TabIndex = 0
        Me.PuzzleBox.TabStop = False
        '
        'DigitBox
        '
        Me.DigitBox.Location = New System.Drawing.Point(96, 6)
        Me.DigitBox.Name = "DigitBox"
        Me.DigitBox.Size = New System.Drawing.Size(352, 32)
        Me.DigitBox.TabIndex = 1
        Me.DigitBox.TabStop = False
        '
        'GridBox
        '
        Me.GridBox.Location = New System.Drawing.Point(96, 53)
        Me.GridBox.Name = "GridBox"
        Me.GridBox.Size = New System.Drawing.Size(678, 619)
        Me.GridBox.TabIndex = 2
        Me.GridBox.TabStop = False
        '
        'OpenDlg
        '
        Me.OpenDlg.DefaultExt = "clu"
        Me.OpenDlg.Filter = "Clueless Puzzles|*.clu"
        Me.OpenDlg.Title = "Open Clueless Puzzle"
        '
        'SaveDlg
        '
        Me.SaveDlg.DefaultExt = "clu"
        Me.SaveDlg.Filter = "Clueless Puzzles|*.clu"
        Me.SaveDlg.Title = "Save Clueless Puzzle"
        '
        'TimerBox
        '
        Me.TimerBox.Location = New System.Drawing.Point(499, 6)
        Me.TimerBox.Name = "TimerBox"
        Me.TimerBox.Size = New System.Drawing.Size(119, 32)
        Me.TimerBox.TabIndex = 3
        Me.TimerBox.TabStop = False
        '
        'CandidateBox
        '
        Me.CandidateBox.Location = New System.Drawing.Point(256, 678)
        Me.CandidateBox.Name = "CandidateBox"
        Me.CandidateBox.Size = New System.Drawing.Size(346, 32)
        Me.CandidateBox.TabIndex = 4
        Me.CandidateBox.TabStop = False
        '
        'CentralBox
        '
        Me.CentralBox.Location = New System.Drawing.Point(32, 82)
        Me.CentralBox.Name = "CentralBox"
        Me.CentralBox.Size = New System.Drawing.Size(30, 28)
        Me.CentralBox.TabIndex = 5
        Me.CentralBox.TabStop = False
        '
        'Main
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(8, 19)
        Me.ClientSize = New System.Drawing.Size(798, 724)
        Me.Controls.Add(Me.CentralBox)
        Me.Controls.Add(Me.CandidateBox)
        Me.Controls.Add(Me.TimerBox)
        Me.Controls.Add(Me.GridBox)
        Me.Controls.Add(Me.DigitBox)
        Me.Controls.Add(Me.PuzzleBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Clueless Helper"
        CType(Me.PuzzleBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DigitBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TimerBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CandidateBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CentralBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
