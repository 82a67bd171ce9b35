<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.VersionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GUIVersionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AplVersionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReturnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LblIp = New System.Windows.Forms.Label()
        Me.MaskedTxtIp = New System.Windows.Forms.MaskedTextBox()
        Me.BtnUpdate = New System.Windows.Forms.Button()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.PrgBarUpdate = New System.Windows.Forms.ProgressBar()
        Me.LblProgress = New System.Windows.Forms.Label()
        Me.TimWait = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VersionToolStripMenuItem, Me.ReturnToolStripMenuItem})
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'VersionToolStripMenuItem
        '
        Me.VersionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GUIVersionToolStripMenuItem, Me.AplVersionToolStripMenuItem})
        Me.VersionToolStripMenuItem.Name = "VersionToolStripMenuItem"
        Me.VersionToolStripMenuItem.Text = "Version"
        '
        'GUIVersionToolStripMenuItem
        '
        Me.GUIVersionToolStripMenuItem.Name = "GUIVersionToolStripMenuItem"
        Me.GUIVersionToolStripMenuItem.Text = "GUI Version"
        '
        'AplVersionToolStripMenuItem
        '
        Me.AplVersionToolStripMenuItem.Name = "AplVersionToolStripMenuItem"
        Me.AplVersionToolStripMenuItem.Text = "Apl Version"
        '
        'ReturnToolStripMenuItem
        '
        Me.ReturnToolStripMenuItem.Name = "ReturnToolStripMenuItem"
        Me.ReturnToolStripMenuItem.Text = "Return"
        '
        'LblIp
        '
        Me.LblIp.Location = New System.Drawing.Point(12, 40)
        Me.LblIp.Name = "LblIp"
        Me.LblIp.Size = New System.Drawing.Size(80, 20)
        Me.LblIp.Text = "IP Address"
        '
        'MaskedTxtIp
        '
        Me.MaskedTxtIp.Location = New System.Drawing.Point(100, 37)
        Me.MaskedTxtIp.Mask = "000.000.000.000"
        Me.MaskedTxtIp.Name = "MaskedTxtIp"
        Me.MaskedTxtIp.Size = New System.Drawing.Size(120, 20)
        '
        'BtnUpdate
        '
        Me.BtnUpdate.Location = New System.Drawing.Point(12, 75)
        Me.BtnUpdate.Name = "BtnUpdate"
        Me.BtnUpdate.Size = New System.Drawing.Size(100, 25)
        Me.BtnUpdate.Text = "Update"
        '
        'BtnExit
        '
        Me.BtnExit.Location = New System.Drawing.Point(172, 75)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(100, 25)
        Me.BtnExit.Text = "Exit"
        '
        'PrgBarUpdate
        '
        Me.PrgBarUpdate.Location = New System.Drawing.Point(12, 75)
        Me.PrgBarUpdate.Name = "PrgBarUpdate"
        Me.PrgBarUpdate.Size = New System.Drawing.Size(260, 25)
        '
        'LblProgress
        '
        Me.LblProgress.Location = New System.Drawing.Point(12, 110)
        Me.LblProgress.Name = "LblProgress"
        Me.LblProgress.Size = New System.Drawing.Size(260, 20)
        '
        'TimWait
        '
        '
        'FrmMain
        '
        Me.ClientSize = New System.Drawing.Size(284, 141)
        Me.Controls.Add(Me.LblProgress)
        Me.Controls.Add(Me.PrgBarUpdate)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.BtnUpdate)
        Me.Controls.Add(Me.MaskedTxtIp)
        Me.Controls.Add(Me.LblIp)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "FrmMain"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents VersionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GUIVersionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AplVersionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReturnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblIp As System.Windows.Forms.Label
    Friend WithEvents MaskedTxtIp As System.Windows.Forms.MaskedTextBox
    Friend WithEvents BtnUpdate As System.Windows.Forms.Button
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents PrgBarUpdate As System.Windows.Forms.ProgressBar
    Friend WithEvents LblProgress As System.Windows.Forms.Label
    Friend WithEvents TimWait As System.Windows.Forms.Timer
End Class
