<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.PnlMain = New System.Windows.Forms.Panel()
        Me.PnlSerialPort = New System.Windows.Forms.Panel()
        Me.CmbSerialPort = New System.Windows.Forms.ComboBox()
        Me.BtnSerialPort = New System.Windows.Forms.Button()
        Me.PnlIcon = New System.Windows.Forms.Panel()
        Me.LblTitle = New System.Windows.Forms.Label()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.GrbMain = New System.Windows.Forms.GroupBox()
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.BtnProgramVerify = New System.Windows.Forms.Button()
        Me.BtnVerify = New System.Windows.Forms.Button()
        Me.BtnProgram = New System.Windows.Forms.Button()
        Me.TlpBar = New System.Windows.Forms.TableLayoutPanel()
        Me.PnlBarFull = New System.Windows.Forms.Panel()
        Me.LblPercent = New System.Windows.Forms.Label()
        Me.PnlBarEmpty = New System.Windows.Forms.Panel()
        Me.LblPercentCopy = New System.Windows.Forms.Label()
        Me.LblNoSwitchOff = New System.Windows.Forms.Label()
        Me.LblMemoryAddress = New System.Windows.Forms.Label()
        Me.PnlRev = New System.Windows.Forms.Panel()
        Me.LblDescrRev = New System.Windows.Forms.Label()
        Me.LblRev = New System.Windows.Forms.Label()
        Me.TimerApplication = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFile = New System.Windows.Forms.OpenFileDialog()
        Me.PnlMain.SuspendLayout()
        Me.PnlSerialPort.SuspendLayout()
        Me.GrbMain.SuspendLayout()
        Me.TlpBar.SuspendLayout()
        Me.PnlBarFull.SuspendLayout()
        Me.PnlBarEmpty.SuspendLayout()
        Me.PnlRev.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlMain
        '
        Me.PnlMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PnlMain.Controls.Add(Me.PnlSerialPort)
        Me.PnlMain.Controls.Add(Me.BtnSerialPort)
        Me.PnlMain.Controls.Add(Me.PnlIcon)
        Me.PnlMain.Controls.Add(Me.LblTitle)
        Me.PnlMain.Controls.Add(Me.BtnClose)
        Me.PnlMain.Controls.Add(Me.GrbMain)
        Me.PnlMain.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.PnlMain, "PnlMain")
        Me.PnlMain.Name = "PnlMain"
        '
        'PnlSerialPort
        '
        resources.ApplyResources(Me.PnlSerialPort, "PnlSerialPort")
        Me.PnlSerialPort.Controls.Add(Me.CmbSerialPort)
        Me.PnlSerialPort.Name = "PnlSerialPort"
        '
        'CmbSerialPort
        '
        Me.CmbSerialPort.BackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        Me.CmbSerialPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.CmbSerialPort, "CmbSerialPort")
        Me.CmbSerialPort.ForeColor = System.Drawing.Color.White
        Me.CmbSerialPort.FormattingEnabled = True
        Me.CmbSerialPort.Items.AddRange(New Object() {resources.GetString("CmbSerialPort.Items"), resources.GetString("CmbSerialPort.Items1"), resources.GetString("CmbSerialPort.Items2"), resources.GetString("CmbSerialPort.Items3"), resources.GetString("CmbSerialPort.Items4"), resources.GetString("CmbSerialPort.Items5"), resources.GetString("CmbSerialPort.Items6"), resources.GetString("CmbSerialPort.Items7"), resources.GetString("CmbSerialPort.Items8"), resources.GetString("CmbSerialPort.Items9"), resources.GetString("CmbSerialPort.Items10"), resources.GetString("CmbSerialPort.Items11"), resources.GetString("CmbSerialPort.Items12"), resources.GetString("CmbSerialPort.Items13"), resources.GetString("CmbSerialPort.Items14")})
        Me.CmbSerialPort.Name = "CmbSerialPort"
        '
        'BtnSerialPort
        '
        Me.BtnSerialPort.BackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        resources.ApplyResources(Me.BtnSerialPort, "BtnSerialPort")
        Me.BtnSerialPort.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        Me.BtnSerialPort.FlatAppearance.BorderSize = 0
        Me.BtnSerialPort.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(54, Byte), Integer), CType(CType(54, Byte), Integer))
        Me.BtnSerialPort.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.BtnSerialPort.Name = "BtnSerialPort"
        Me.ToolTip1.SetToolTip(Me.BtnSerialPort, resources.GetString("BtnSerialPort.ToolTip"))
        Me.BtnSerialPort.UseVisualStyleBackColor = False
        '
        'PnlIcon
        '
        resources.ApplyResources(Me.PnlIcon, "PnlIcon")
        Me.PnlIcon.Name = "PnlIcon"
        '
        'LblTitle
        '
        resources.ApplyResources(Me.LblTitle, "LblTitle")
        Me.LblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(175, Byte), Integer), CType(CType(175, Byte), Integer), CType(CType(175, Byte), Integer))
        Me.LblTitle.Name = "LblTitle"
        '
        'BtnClose
        '
        Me.BtnClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnClose.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnClose.FlatAppearance.BorderSize = 0
        Me.BtnClose.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BtnClose.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        resources.ApplyResources(Me.BtnClose, "BtnClose")
        Me.BtnClose.Name = "BtnClose"
        Me.ToolTip1.SetToolTip(Me.BtnClose, resources.GetString("BtnClose.ToolTip"))
        Me.BtnClose.UseVisualStyleBackColor = False
        '
        'GrbMain
        '
        resources.ApplyResources(Me.GrbMain, "GrbMain")
        Me.GrbMain.Controls.Add(Me.LblStatus)
        Me.GrbMain.Controls.Add(Me.BtnProgramVerify)
        Me.GrbMain.Controls.Add(Me.BtnVerify)
        Me.GrbMain.Controls.Add(Me.BtnProgram)
        Me.GrbMain.Controls.Add(Me.TlpBar)
        Me.GrbMain.Controls.Add(Me.LblNoSwitchOff)
        Me.GrbMain.Controls.Add(Me.LblMemoryAddress)
        Me.GrbMain.Controls.Add(Me.PnlRev)
        Me.GrbMain.Name = "GrbMain"
        Me.GrbMain.TabStop = False
        '
        'LblStatus
        '
        resources.ApplyResources(Me.LblStatus, "LblStatus")
        Me.LblStatus.Name = "LblStatus"
        '
        'BtnProgramVerify
        '
        Me.BtnProgramVerify.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.BtnProgramVerify.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(54, Byte), Integer), CType(CType(54, Byte), Integer))
        Me.BtnProgramVerify.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(94, Byte), Integer), CType(CType(94, Byte), Integer))
        resources.ApplyResources(Me.BtnProgramVerify, "BtnProgramVerify")
        Me.BtnProgramVerify.Name = "BtnProgramVerify"
        Me.BtnProgramVerify.UseVisualStyleBackColor = True
        '
        'BtnVerify
        '
        Me.BtnVerify.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.BtnVerify.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(54, Byte), Integer), CType(CType(54, Byte), Integer))
        Me.BtnVerify.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(94, Byte), Integer), CType(CType(94, Byte), Integer))
        resources.ApplyResources(Me.BtnVerify, "BtnVerify")
        Me.BtnVerify.Name = "BtnVerify"
        Me.BtnVerify.UseVisualStyleBackColor = True
        '
        'BtnProgram
        '
        Me.BtnProgram.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.BtnProgram.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(54, Byte), Integer), CType(CType(54, Byte), Integer))
        Me.BtnProgram.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(94, Byte), Integer), CType(CType(94, Byte), Integer), CType(CType(94, Byte), Integer))
        resources.ApplyResources(Me.BtnProgram, "BtnProgram")
        Me.BtnProgram.Name = "BtnProgram"
        Me.BtnProgram.UseVisualStyleBackColor = True
        '
        'TlpBar
        '
        resources.ApplyResources(Me.TlpBar, "TlpBar")
        Me.TlpBar.BackColor = System.Drawing.Color.White
        Me.TlpBar.Controls.Add(Me.PnlBarFull, 0, 0)
        Me.TlpBar.Controls.Add(Me.PnlBarEmpty, 1, 0)
        Me.TlpBar.Name = "TlpBar"
        '
        'PnlBarFull
        '
        Me.PnlBarFull.BackColor = System.Drawing.Color.White
        Me.PnlBarFull.Controls.Add(Me.LblPercent)
        resources.ApplyResources(Me.PnlBarFull, "PnlBarFull")
        Me.PnlBarFull.Name = "PnlBarFull"
        '
        'LblPercent
        '
        resources.ApplyResources(Me.LblPercent, "LblPercent")
        Me.LblPercent.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblPercent.Name = "LblPercent"
        '
        'PnlBarEmpty
        '
        Me.PnlBarEmpty.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PnlBarEmpty.Controls.Add(Me.LblPercentCopy)
        resources.ApplyResources(Me.PnlBarEmpty, "PnlBarEmpty")
        Me.PnlBarEmpty.Name = "PnlBarEmpty"
        '
        'LblPercentCopy
        '
        resources.ApplyResources(Me.LblPercentCopy, "LblPercentCopy")
        Me.LblPercentCopy.ForeColor = System.Drawing.Color.White
        Me.LblPercentCopy.Name = "LblPercentCopy"
        '
        'LblNoSwitchOff
        '
        resources.ApplyResources(Me.LblNoSwitchOff, "LblNoSwitchOff")
        Me.LblNoSwitchOff.AutoEllipsis = True
        Me.LblNoSwitchOff.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.LblNoSwitchOff.Name = "LblNoSwitchOff"
        '
        'LblMemoryAddress
        '
        resources.ApplyResources(Me.LblMemoryAddress, "LblMemoryAddress")
        Me.LblMemoryAddress.Name = "LblMemoryAddress"
        '
        'PnlRev
        '
        Me.PnlRev.Controls.Add(Me.LblDescrRev)
        Me.PnlRev.Controls.Add(Me.LblRev)
        Me.PnlRev.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.PnlRev, "PnlRev")
        Me.PnlRev.Name = "PnlRev"
        '
        'LblDescrRev
        '
        Me.LblDescrRev.BackColor = System.Drawing.Color.Transparent
        Me.LblDescrRev.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.LblDescrRev, "LblDescrRev")
        Me.LblDescrRev.Name = "LblDescrRev"
        Me.ToolTip1.SetToolTip(Me.LblDescrRev, resources.GetString("LblDescrRev.ToolTip"))
        '
        'LblRev
        '
        Me.LblRev.AutoEllipsis = True
        Me.LblRev.BackColor = System.Drawing.Color.Transparent
        Me.LblRev.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.LblRev, "LblRev")
        Me.LblRev.ForeColor = System.Drawing.Color.Yellow
        Me.LblRev.Name = "LblRev"
        Me.ToolTip1.SetToolTip(Me.LblRev, resources.GetString("LblRev.ToolTip"))
        '
        'TimerApplication
        '
        Me.TimerApplication.Interval = 1000
        '
        'OpenFile
        '
        Me.OpenFile.DefaultExt = "S37"
        resources.ApplyResources(Me.OpenFile, "OpenFile")
        '
        'FormMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.Controls.Add(Me.PnlMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FormMain"
        Me.PnlMain.ResumeLayout(False)
        Me.PnlMain.PerformLayout()
        Me.PnlSerialPort.ResumeLayout(False)
        Me.GrbMain.ResumeLayout(False)
        Me.GrbMain.PerformLayout()
        Me.TlpBar.ResumeLayout(False)
        Me.PnlBarFull.ResumeLayout(False)
        Me.PnlBarFull.PerformLayout()
        Me.PnlBarEmpty.ResumeLayout(False)
        Me.PnlBarEmpty.PerformLayout()
        Me.PnlRev.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PnlMain As System.Windows.Forms.Panel
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    Friend WithEvents TlpBar As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PnlBarEmpty As System.Windows.Forms.Panel
    Friend WithEvents TimerApplication As System.Windows.Forms.Timer
    Friend WithEvents LblRev As System.Windows.Forms.Label
    Friend WithEvents PnlBarFull As System.Windows.Forms.Panel
    Friend WithEvents LblPercent As System.Windows.Forms.Label
    Friend WithEvents LblPercentCopy As System.Windows.Forms.Label
    Friend WithEvents BtnProgram As System.Windows.Forms.Button
    Friend WithEvents GrbMain As System.Windows.Forms.GroupBox
    Friend WithEvents LblDescrRev As System.Windows.Forms.Label
    Friend WithEvents LblTitle As System.Windows.Forms.Label
    Friend WithEvents LblNoSwitchOff As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents BtnVerify As System.Windows.Forms.Button
    Friend WithEvents BtnProgramVerify As System.Windows.Forms.Button
    Friend WithEvents OpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents LblMemoryAddress As System.Windows.Forms.Label
    Friend WithEvents PnlRev As System.Windows.Forms.Panel
    Friend WithEvents PnlIcon As System.Windows.Forms.Panel
    Friend WithEvents BtnSerialPort As System.Windows.Forms.Button
    Friend WithEvents CmbSerialPort As System.Windows.Forms.ComboBox
    Friend WithEvents PnlSerialPort As System.Windows.Forms.Panel


End Class
