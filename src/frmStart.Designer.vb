<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStart
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStart))
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtFileName = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtFTP_Path = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtIntervalSec = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.chkFTPSave = New System.Windows.Forms.CheckBox
        Me.txtFtpPassword = New System.Windows.Forms.TextBox
        Me.txtFtpUser = New System.Windows.Forms.TextBox
        Me.txtFtpServer = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnSave = New System.Windows.Forms.Button
        Me.Timer_show_events = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.txtShow = New System.Windows.Forms.TextBox
        Me.btnTextColorBack = New System.Windows.Forms.Button
        Me.btnTextColor = New System.Windows.Forms.Button
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.tbFontLabel = New System.Windows.Forms.TextBox
        Me.btnSelectFontLabel = New System.Windows.Forms.Button
        Me.chkDatumShow = New System.Windows.Forms.CheckBox
        Me.txtShowText = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.chkTextDole = New System.Windows.Forms.CheckBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tpSource = New System.Windows.Forms.TabPage
        Me.chkPreview = New System.Windows.Forms.CheckBox
        Me.gbPicts = New System.Windows.Forms.GroupBox
        Me.btnCameraVideoSetting = New System.Windows.Forms.Button
        Me.picOutputVideo = New System.Windows.Forms.PictureBox
        Me.picOutputImage = New System.Windows.Forms.PictureBox
        Me.btnCameraSetting = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.cbSource = New System.Windows.Forms.ComboBox
        Me.tpSend = New System.Windows.Forms.TabPage
        Me.tpAddToImage = New System.Windows.Forms.TabPage
        Me.txtDisplay = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.FontDialog1 = New System.Windows.Forms.FontDialog
        Me.ColorDialog_Text = New System.Windows.Forms.ColorDialog
        Me.btnAbout = New System.Windows.Forms.Button
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuSysTray = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tpSource.SuspendLayout()
        Me.gbPicts.SuspendLayout()
        CType(Me.picOutputVideo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picOutputImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpSend.SuspendLayout()
        Me.tpAddToImage.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtFileName)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.txtFTP_Path)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.txtIntervalSec)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.chkFTPSave)
        Me.GroupBox2.Controls.Add(Me.txtFtpPassword)
        Me.GroupBox2.Controls.Add(Me.txtFtpUser)
        Me.GroupBox2.Controls.Add(Me.txtFtpServer)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'txtFileName
        '
        resources.ApplyResources(Me.txtFileName, "txtFileName")
        Me.txtFileName.Name = "txtFileName"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'txtFTP_Path
        '
        resources.ApplyResources(Me.txtFTP_Path, "txtFTP_Path")
        Me.txtFTP_Path.Name = "txtFTP_Path"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'txtIntervalSec
        '
        resources.ApplyResources(Me.txtIntervalSec, "txtIntervalSec")
        Me.txtIntervalSec.Name = "txtIntervalSec"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'chkFTPSave
        '
        resources.ApplyResources(Me.chkFTPSave, "chkFTPSave")
        Me.chkFTPSave.Name = "chkFTPSave"
        Me.chkFTPSave.UseVisualStyleBackColor = True
        '
        'txtFtpPassword
        '
        resources.ApplyResources(Me.txtFtpPassword, "txtFtpPassword")
        Me.txtFtpPassword.Name = "txtFtpPassword"
        '
        'txtFtpUser
        '
        resources.ApplyResources(Me.txtFtpUser, "txtFtpUser")
        Me.txtFtpUser.Name = "txtFtpUser"
        '
        'txtFtpServer
        '
        resources.ApplyResources(Me.txtFtpServer, "txtFtpServer")
        Me.txtFtpServer.Name = "txtFtpServer"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Timer1
        '
        Me.Timer1.Interval = 10000
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'Timer_show_events
        '
        Me.Timer_show_events.Enabled = True
        Me.Timer_show_events.Interval = 1000
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txtShow)
        Me.GroupBox3.Controls.Add(Me.btnTextColorBack)
        Me.GroupBox3.Controls.Add(Me.btnTextColor)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.tbFontLabel)
        Me.GroupBox3.Controls.Add(Me.btnSelectFontLabel)
        Me.GroupBox3.Controls.Add(Me.chkDatumShow)
        Me.GroupBox3.Controls.Add(Me.txtShowText)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.chkTextDole)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'txtShow
        '
        resources.ApplyResources(Me.txtShow, "txtShow")
        Me.txtShow.BackColor = System.Drawing.Color.Black
        Me.txtShow.ForeColor = System.Drawing.Color.Yellow
        Me.txtShow.Name = "txtShow"
        Me.txtShow.ReadOnly = True
        '
        'btnTextColorBack
        '
        resources.ApplyResources(Me.btnTextColorBack, "btnTextColorBack")
        Me.btnTextColorBack.Name = "btnTextColorBack"
        Me.btnTextColorBack.UseVisualStyleBackColor = True
        '
        'btnTextColor
        '
        resources.ApplyResources(Me.btnTextColor, "btnTextColor")
        Me.btnTextColor.Name = "btnTextColor"
        Me.btnTextColor.UseVisualStyleBackColor = True
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'tbFontLabel
        '
        resources.ApplyResources(Me.tbFontLabel, "tbFontLabel")
        Me.tbFontLabel.Name = "tbFontLabel"
        Me.tbFontLabel.ReadOnly = True
        '
        'btnSelectFontLabel
        '
        resources.ApplyResources(Me.btnSelectFontLabel, "btnSelectFontLabel")
        Me.btnSelectFontLabel.Name = "btnSelectFontLabel"
        Me.btnSelectFontLabel.UseVisualStyleBackColor = True
        '
        'chkDatumShow
        '
        resources.ApplyResources(Me.chkDatumShow, "chkDatumShow")
        Me.chkDatumShow.Name = "chkDatumShow"
        Me.chkDatumShow.UseVisualStyleBackColor = True
        '
        'txtShowText
        '
        resources.ApplyResources(Me.txtShowText, "txtShowText")
        Me.txtShowText.Name = "txtShowText"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'chkTextDole
        '
        resources.ApplyResources(Me.chkTextDole, "chkTextDole")
        Me.chkTextDole.Name = "chkTextDole"
        Me.chkTextDole.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tpSource)
        Me.TabControl1.Controls.Add(Me.tpSend)
        Me.TabControl1.Controls.Add(Me.tpAddToImage)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'tpSource
        '
        Me.tpSource.Controls.Add(Me.chkPreview)
        Me.tpSource.Controls.Add(Me.gbPicts)
        resources.ApplyResources(Me.tpSource, "tpSource")
        Me.tpSource.Name = "tpSource"
        Me.tpSource.UseVisualStyleBackColor = True
        '
        'chkPreview
        '
        resources.ApplyResources(Me.chkPreview, "chkPreview")
        Me.chkPreview.Name = "chkPreview"
        Me.chkPreview.UseVisualStyleBackColor = True
        '
        'gbPicts
        '
        Me.gbPicts.Controls.Add(Me.btnCameraVideoSetting)
        Me.gbPicts.Controls.Add(Me.picOutputVideo)
        Me.gbPicts.Controls.Add(Me.picOutputImage)
        Me.gbPicts.Controls.Add(Me.btnCameraSetting)
        Me.gbPicts.Controls.Add(Me.Label1)
        Me.gbPicts.Controls.Add(Me.cbSource)
        resources.ApplyResources(Me.gbPicts, "gbPicts")
        Me.gbPicts.Name = "gbPicts"
        Me.gbPicts.TabStop = False
        '
        'btnCameraVideoSetting
        '
        resources.ApplyResources(Me.btnCameraVideoSetting, "btnCameraVideoSetting")
        Me.btnCameraVideoSetting.Name = "btnCameraVideoSetting"
        Me.btnCameraVideoSetting.UseVisualStyleBackColor = True
        '
        'picOutputVideo
        '
        Me.picOutputVideo.AccessibleRole = System.Windows.Forms.AccessibleRole.Animation
        Me.picOutputVideo.BackColor = System.Drawing.Color.LightGray
        resources.ApplyResources(Me.picOutputVideo, "picOutputVideo")
        Me.picOutputVideo.Name = "picOutputVideo"
        Me.picOutputVideo.TabStop = False
        '
        'picOutputImage
        '
        Me.picOutputImage.BackColor = System.Drawing.Color.Silver
        resources.ApplyResources(Me.picOutputImage, "picOutputImage")
        Me.picOutputImage.Name = "picOutputImage"
        Me.picOutputImage.TabStop = False
        '
        'btnCameraSetting
        '
        resources.ApplyResources(Me.btnCameraSetting, "btnCameraSetting")
        Me.btnCameraSetting.Name = "btnCameraSetting"
        Me.btnCameraSetting.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'cbSource
        '
        Me.cbSource.FormattingEnabled = True
        resources.ApplyResources(Me.cbSource, "cbSource")
        Me.cbSource.Name = "cbSource"
        '
        'tpSend
        '
        Me.tpSend.Controls.Add(Me.GroupBox2)
        resources.ApplyResources(Me.tpSend, "tpSend")
        Me.tpSend.Name = "tpSend"
        Me.tpSend.UseVisualStyleBackColor = True
        '
        'tpAddToImage
        '
        Me.tpAddToImage.Controls.Add(Me.GroupBox3)
        resources.ApplyResources(Me.tpAddToImage, "tpAddToImage")
        Me.tpAddToImage.Name = "tpAddToImage"
        Me.tpAddToImage.UseVisualStyleBackColor = True
        '
        'txtDisplay
        '
        Me.txtDisplay.BackColor = System.Drawing.Color.DarkGreen
        resources.ApplyResources(Me.txtDisplay, "txtDisplay")
        Me.txtDisplay.ForeColor = System.Drawing.Color.Yellow
        Me.txtDisplay.Name = "txtDisplay"
        Me.txtDisplay.ReadOnly = True
        Me.txtDisplay.UseWaitCursor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.Panel1.Controls.Add(Me.txtDisplay)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'btnAbout
        '
        resources.ApplyResources(Me.btnAbout, "btnAbout")
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.UseVisualStyleBackColor = True
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuSysTray
        resources.ApplyResources(Me.NotifyIcon1, "NotifyIcon1")
        '
        'ContextMenuSysTray
        '
        Me.ContextMenuSysTray.Name = "ContextMenuSysTray"
        resources.ApplyResources(Me.ContextMenuSysTray, "ContextMenuSysTray")
        '
        'frmStart
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.Controls.Add(Me.btnAbout)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnSave)
        Me.MaximizeBox = False
        Me.Name = "frmStart"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.tpSource.ResumeLayout(False)
        Me.tpSource.PerformLayout()
        Me.gbPicts.ResumeLayout(False)
        Me.gbPicts.PerformLayout()
        CType(Me.picOutputVideo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picOutputImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpSend.ResumeLayout(False)
        Me.tpAddToImage.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkFTPSave As System.Windows.Forms.CheckBox
    Friend WithEvents txtFtpPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtFtpUser As System.Windows.Forms.TextBox
    Friend WithEvents txtFtpServer As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtIntervalSec As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtFTP_Path As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Timer_show_events As System.Windows.Forms.Timer
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtShowText As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkTextDole As System.Windows.Forms.CheckBox
    Friend WithEvents chkDatumShow As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tpSource As System.Windows.Forms.TabPage
    Friend WithEvents tpSend As System.Windows.Forms.TabPage
    Friend WithEvents txtDisplay As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tpAddToImage As System.Windows.Forms.TabPage
    Friend WithEvents tbFontLabel As System.Windows.Forms.TextBox
    Friend WithEvents btnSelectFontLabel As System.Windows.Forms.Button
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnTextColorBack As System.Windows.Forms.Button
    Friend WithEvents btnTextColor As System.Windows.Forms.Button
    Friend WithEvents ColorDialog_Text As System.Windows.Forms.ColorDialog
    Friend WithEvents txtShow As System.Windows.Forms.TextBox
    Friend WithEvents gbPicts As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbSource As System.Windows.Forms.ComboBox
    Friend WithEvents btnAbout As System.Windows.Forms.Button
    Friend WithEvents btnCameraSetting As System.Windows.Forms.Button
    Friend WithEvents chkPreview As System.Windows.Forms.CheckBox
    Friend WithEvents picOutputVideo As System.Windows.Forms.PictureBox
    Friend WithEvents picOutputImage As System.Windows.Forms.PictureBox
    Friend WithEvents btnCameraVideoSetting As System.Windows.Forms.Button
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuSysTray As System.Windows.Forms.ContextMenuStrip
End Class
