<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.OFDWorld = New System.Windows.Forms.OpenFileDialog
        Me.SFDWorld = New System.Windows.Forms.SaveFileDialog
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileNew = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileNewZZT = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileNewSuperZZT = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileSave = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileRestore = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem
        Me.ArrangeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuArrangeV = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuArrangeH = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuArrangeCascade = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpWebsite = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpZ2Forum = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'OFDWorld
        '
        Me.OFDWorld.DefaultExt = "zzt"
        Me.OFDWorld.Filter = "All Supported Files|*.zzt;*.szt;*.sav;*.zip|World files|*.zzt;*.szt|Saved Games" & _
            "|*.sav|ZIP Archives|*.zip|All Files|*.*"
        Me.OFDWorld.SupportMultiDottedExtensions = True
        Me.OFDWorld.Title = "Open World"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.ArrangeToolStripMenuItem, Me.mnuHelp})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(712, 24)
        Me.MenuStrip1.TabIndex = 7
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileNew, Me.mnuFileOpen, Me.mnuFileEdit, Me.mnuFileSave, Me.mnuFileRestore, Me.ToolStripMenuItem1, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(35, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuFileNew
        '
        Me.mnuFileNew.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileNewZZT, Me.mnuFileNewSuperZZT})
        Me.mnuFileNew.Enabled = False
        Me.mnuFileNew.Name = "mnuFileNew"
        Me.mnuFileNew.Size = New System.Drawing.Size(163, 22)
        Me.mnuFileNew.Text = "&New"
        '
        'mnuFileNewZZT
        '
        Me.mnuFileNewZZT.Name = "mnuFileNewZZT"
        Me.mnuFileNewZZT.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.mnuFileNewZZT.Size = New System.Drawing.Size(223, 22)
        Me.mnuFileNewZZT.Text = "&ZZT World"
        '
        'mnuFileNewSuperZZT
        '
        Me.mnuFileNewSuperZZT.Name = "mnuFileNewSuperZZT"
        Me.mnuFileNewSuperZZT.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
                    Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.mnuFileNewSuperZZT.Size = New System.Drawing.Size(223, 22)
        Me.mnuFileNewSuperZZT.Text = "Super ZZT World"
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Name = "mnuFileOpen"
        Me.mnuFileOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuFileOpen.Size = New System.Drawing.Size(163, 22)
        Me.mnuFileOpen.Text = "&Open..."
        '
        'mnuFileEdit
        '
        Me.mnuFileEdit.Enabled = False
        Me.mnuFileEdit.Name = "mnuFileEdit"
        Me.mnuFileEdit.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.mnuFileEdit.Size = New System.Drawing.Size(163, 22)
        Me.mnuFileEdit.Text = "&Edit..."
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Name = "mnuFileSave"
        Me.mnuFileSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuFileSave.Size = New System.Drawing.Size(163, 22)
        Me.mnuFileSave.Text = "&Save..."
        '
        'mnuFileRestore
        '
        Me.mnuFileRestore.Name = "mnuFileRestore"
        Me.mnuFileRestore.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.mnuFileRestore.Size = New System.Drawing.Size(163, 22)
        Me.mnuFileRestore.Text = "&Restore..."
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(160, 6)
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.mnuFileExit.Size = New System.Drawing.Size(163, 22)
        Me.mnuFileExit.Text = "E&xit"
        '
        'ArrangeToolStripMenuItem
        '
        Me.ArrangeToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ArrangeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuArrangeV, Me.mnuArrangeH, Me.mnuArrangeCascade})
        Me.ArrangeToolStripMenuItem.MergeIndex = 1
        Me.ArrangeToolStripMenuItem.Name = "ArrangeToolStripMenuItem"
        Me.ArrangeToolStripMenuItem.Size = New System.Drawing.Size(58, 20)
        Me.ArrangeToolStripMenuItem.Text = "&Arrange"
        '
        'mnuArrangeV
        '
        Me.mnuArrangeV.Name = "mnuArrangeV"
        Me.mnuArrangeV.Size = New System.Drawing.Size(149, 22)
        Me.mnuArrangeV.Text = "Tile &Vertically"
        '
        'mnuArrangeH
        '
        Me.mnuArrangeH.Name = "mnuArrangeH"
        Me.mnuArrangeH.Size = New System.Drawing.Size(149, 22)
        Me.mnuArrangeH.Text = "Tile &Horizontally"
        '
        'mnuArrangeCascade
        '
        Me.mnuArrangeCascade.Name = "mnuArrangeCascade"
        Me.mnuArrangeCascade.Size = New System.Drawing.Size(149, 22)
        Me.mnuArrangeCascade.Text = "&Cascade"
        '
        'mnuHelp
        '
        Me.mnuHelp.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpAbout, Me.mnuHelpWebsite, Me.mnuHelpZ2Forum})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(40, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(184, 22)
        Me.mnuHelpAbout.Text = "&About"
        '
        'mnuHelpWebsite
        '
        Me.mnuHelpWebsite.Name = "mnuHelpWebsite"
        Me.mnuHelpWebsite.Size = New System.Drawing.Size(184, 22)
        Me.mnuHelpWebsite.Text = "&Z2 Community Website"
        '
        'mnuHelpZ2Forum
        '
        Me.mnuHelpZ2Forum.Name = "mnuHelpZ2Forum"
        Me.mnuHelpZ2Forum.Size = New System.Drawing.Size(184, 22)
        Me.mnuHelpZ2Forum.Text = "Z2 Forum &Thread"
        '
        'MainForm
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(712, 513)
        Me.Controls.Add(Me.MenuStrip1)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MainForm"
        Me.Text = "Minodex"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OFDWorld As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SFDWorld As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileNewZZT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileNewSuperZZT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileRestore As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ArrangeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuArrangeV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuArrangeH As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuArrangeCascade As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpZ2Forum As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpWebsite As System.Windows.Forms.ToolStripMenuItem

End Class
