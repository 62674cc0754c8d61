<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Mainfrm
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請勿使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Mainfrm))
        Me.lblSource = New System.Windows.Forms.Label()
        Me.lblTarget = New System.Windows.Forms.Label()
        Me.gpSetting = New System.Windows.Forms.GroupBox()
        Me.btnRefreshDest = New System.Windows.Forms.Button()
        Me.btnRefreshSrc = New System.Windows.Forms.Button()
        Me.imgStart = New System.Windows.Forms.PictureBox()
        Me.comboDest = New System.Windows.Forms.ComboBox()
        Me.comboSrc = New System.Windows.Forms.ComboBox()
        Me.imgMini = New System.Windows.Forms.PictureBox()
        Me.imgClose = New System.Windows.Forms.PictureBox()
        Me.gpProgress = New System.Windows.Forms.GroupBox()
        Me.pbProcess = New System.Windows.Forms.ProgressBar()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.comboLang = New System.Windows.Forms.ComboBox()
        Me.imgHelp = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gpSetting.SuspendLayout()
        CType(Me.imgStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgMini, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gpProgress.SuspendLayout()
        CType(Me.imgHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblSource
        '
        Me.lblSource.AutoSize = True
        Me.lblSource.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblSource.Location = New System.Drawing.Point(18, 42)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(53, 12)
        Me.lblSource.TabIndex = 0
        Me.lblSource.Text = "來源端："
        '
        'lblTarget
        '
        Me.lblTarget.AutoSize = True
        Me.lblTarget.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblTarget.Location = New System.Drawing.Point(18, 81)
        Me.lblTarget.Name = "lblTarget"
        Me.lblTarget.Size = New System.Drawing.Size(53, 12)
        Me.lblTarget.TabIndex = 1
        Me.lblTarget.Text = "目的端："
        '
        'gpSetting
        '
        Me.gpSetting.BackColor = System.Drawing.Color.Transparent
        Me.gpSetting.Controls.Add(Me.btnRefreshDest)
        Me.gpSetting.Controls.Add(Me.btnRefreshSrc)
        Me.gpSetting.Controls.Add(Me.imgStart)
        Me.gpSetting.Controls.Add(Me.comboDest)
        Me.gpSetting.Controls.Add(Me.comboSrc)
        Me.gpSetting.Controls.Add(Me.lblSource)
        Me.gpSetting.Controls.Add(Me.lblTarget)
        Me.gpSetting.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.gpSetting.ForeColor = System.Drawing.Color.White
        Me.gpSetting.Location = New System.Drawing.Point(324, 169)
        Me.gpSetting.Name = "gpSetting"
        Me.gpSetting.Size = New System.Drawing.Size(439, 159)
        Me.gpSetting.TabIndex = 3
        Me.gpSetting.TabStop = False
        Me.gpSetting.Text = "系統設定"
        '
        'btnRefreshDest
        '
        Me.btnRefreshDest.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRefreshDest.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.btnRefreshDest.ForeColor = System.Drawing.Color.Black
        Me.btnRefreshDest.Location = New System.Drawing.Point(354, 77)
        Me.btnRefreshDest.Name = "btnRefreshDest"
        Me.btnRefreshDest.Size = New System.Drawing.Size(64, 24)
        Me.btnRefreshDest.TabIndex = 9
        Me.btnRefreshDest.Text = "Refresh"
        Me.btnRefreshDest.UseVisualStyleBackColor = True
        '
        'btnRefreshSrc
        '
        Me.btnRefreshSrc.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRefreshSrc.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.btnRefreshSrc.ForeColor = System.Drawing.Color.Black
        Me.btnRefreshSrc.Location = New System.Drawing.Point(354, 39)
        Me.btnRefreshSrc.Name = "btnRefreshSrc"
        Me.btnRefreshSrc.Size = New System.Drawing.Size(64, 24)
        Me.btnRefreshSrc.TabIndex = 8
        Me.btnRefreshSrc.Text = "Refresh"
        Me.btnRefreshSrc.UseVisualStyleBackColor = True
        '
        'imgStart
        '
        Me.imgStart.Cursor = System.Windows.Forms.Cursors.Hand
        Me.imgStart.Location = New System.Drawing.Point(332, 116)
        Me.imgStart.Name = "imgStart"
        Me.imgStart.Size = New System.Drawing.Size(86, 27)
        Me.imgStart.TabIndex = 7
        Me.imgStart.TabStop = False
        '
        'comboDest
        '
        Me.comboDest.FormattingEnabled = True
        Me.comboDest.Location = New System.Drawing.Point(112, 77)
        Me.comboDest.Name = "comboDest"
        Me.comboDest.Size = New System.Drawing.Size(218, 20)
        Me.comboDest.TabIndex = 4
        '
        'comboSrc
        '
        Me.comboSrc.FormattingEnabled = True
        Me.comboSrc.Location = New System.Drawing.Point(112, 39)
        Me.comboSrc.Name = "comboSrc"
        Me.comboSrc.Size = New System.Drawing.Size(218, 20)
        Me.comboSrc.TabIndex = 3
        '
        'imgMini
        '
        Me.imgMini.BackColor = System.Drawing.Color.Transparent
        Me.imgMini.BackgroundImage = CType(resources.GetObject("imgMini.BackgroundImage"), System.Drawing.Image)
        Me.imgMini.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.imgMini.Cursor = System.Windows.Forms.Cursors.Hand
        Me.imgMini.Location = New System.Drawing.Point(691, 7)
        Me.imgMini.Name = "imgMini"
        Me.imgMini.Size = New System.Drawing.Size(38, 36)
        Me.imgMini.TabIndex = 4
        Me.imgMini.TabStop = False
        '
        'imgClose
        '
        Me.imgClose.BackColor = System.Drawing.Color.Transparent
        Me.imgClose.BackgroundImage = CType(resources.GetObject("imgClose.BackgroundImage"), System.Drawing.Image)
        Me.imgClose.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.imgClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.imgClose.Location = New System.Drawing.Point(733, 7)
        Me.imgClose.Name = "imgClose"
        Me.imgClose.Size = New System.Drawing.Size(38, 36)
        Me.imgClose.TabIndex = 5
        Me.imgClose.TabStop = False
        '
        'gpProgress
        '
        Me.gpProgress.BackColor = System.Drawing.Color.Transparent
        Me.gpProgress.Controls.Add(Me.pbProcess)
        Me.gpProgress.Controls.Add(Me.lblStatus)
        Me.gpProgress.ForeColor = System.Drawing.Color.White
        Me.gpProgress.Location = New System.Drawing.Point(324, 334)
        Me.gpProgress.Name = "gpProgress"
        Me.gpProgress.Size = New System.Drawing.Size(439, 71)
        Me.gpProgress.TabIndex = 6
        Me.gpProgress.TabStop = False
        Me.gpProgress.Text = "處理進度"
        '
        'pbProcess
        '
        Me.pbProcess.Location = New System.Drawing.Point(8, 44)
        Me.pbProcess.Name = "pbProcess"
        Me.pbProcess.Size = New System.Drawing.Size(425, 21)
        Me.pbProcess.TabIndex = 0
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.ForeColor = System.Drawing.Color.White
        Me.lblStatus.Location = New System.Drawing.Point(6, 23)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(27, 12)
        Me.lblStatus.TabIndex = 10
        Me.lblStatus.Text = "Wait"
        '
        'comboLang
        '
        Me.comboLang.FormattingEnabled = True
        Me.comboLang.Location = New System.Drawing.Point(324, 508)
        Me.comboLang.Name = "comboLang"
        Me.comboLang.Size = New System.Drawing.Size(159, 20)
        Me.comboLang.TabIndex = 7
        '
        'imgHelp
        '
        Me.imgHelp.BackColor = System.Drawing.Color.Transparent
        Me.imgHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.imgHelp.Location = New System.Drawing.Point(677, 505)
        Me.imgHelp.Name = "imgHelp"
        Me.imgHelp.Size = New System.Drawing.Size(86, 27)
        Me.imgHelp.TabIndex = 8
        Me.imgHelp.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(740, 572)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 12)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "v1.01"
        '
        'Mainfrm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.imgHelp)
        Me.Controls.Add(Me.comboLang)
        Me.Controls.Add(Me.gpProgress)
        Me.Controls.Add(Me.imgClose)
        Me.Controls.Add(Me.imgMini)
        Me.Controls.Add(Me.gpSetting)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Mainfrm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "OStoGO"
        Me.gpSetting.ResumeLayout(False)
        Me.gpSetting.PerformLayout()
        CType(Me.imgStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgMini, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gpProgress.ResumeLayout(False)
        Me.gpProgress.PerformLayout()
        CType(Me.imgHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents lblTarget As System.Windows.Forms.Label
    Friend WithEvents gpSetting As System.Windows.Forms.GroupBox
    Friend WithEvents comboDest As System.Windows.Forms.ComboBox
    Friend WithEvents comboSrc As System.Windows.Forms.ComboBox
    Friend WithEvents imgStart As System.Windows.Forms.PictureBox
    Friend WithEvents imgMini As System.Windows.Forms.PictureBox
    Friend WithEvents imgClose As System.Windows.Forms.PictureBox
    Friend WithEvents gpProgress As System.Windows.Forms.GroupBox
    Friend WithEvents pbProcess As System.Windows.Forms.ProgressBar
    Friend WithEvents comboLang As System.Windows.Forms.ComboBox
    Friend WithEvents imgHelp As System.Windows.Forms.PictureBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnRefreshDest As System.Windows.Forms.Button
    Friend WithEvents btnRefreshSrc As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
