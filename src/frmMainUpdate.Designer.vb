<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMainUpdate
    Inherits System.Windows.Forms.Form

    'Form은 Dispose를 재정의하여 구성 요소 목록을 정리합니다.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows Form 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer

    '참고: 다음 프로시저는 Windows Form 디자이너에 필요합니다.
    '수정하려면 Windows Form 디자이너를 사용하십시오.  
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMainUpdate))
        Me.pnlSideTop = New System.Windows.Forms.Panel()
        Me.pnlSideLeft = New System.Windows.Forms.Panel()
        Me.pnlSideRight = New System.Windows.Forms.Panel()
        Me.pnlSideBottom = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.btnExit = New DevComponents.DotNetBar.ButtonX()
        Me.pic = New System.Windows.Forms.PictureBox()
        Me.btnALLUpdate = New DevComponents.DotNetBar.ButtonX()
        Me.btnConv = New DevComponents.DotNetBar.ButtonX()
        Me.btnVersionUpdate = New DevComponents.DotNetBar.ButtonX()
        Me.pnlOption = New System.Windows.Forms.Panel()
        Me.btnPelnodexInstall = New DevComponents.DotNetBar.ButtonX()
        Me.btnFileCheck = New DevComponents.DotNetBar.ButtonX()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.txtVersion = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.lblDown = New DevComponents.DotNetBar.LabelX()
        Me.Bar1 = New DevComponents.DotNetBar.Controls.ProgressBarX()
        Me.Bar2 = New DevComponents.DotNetBar.Controls.ProgressBarX()
        Me.lblUpdate = New DevComponents.DotNetBar.LabelX()
        Me.lblConv = New DevComponents.DotNetBar.LabelX()
        Me.Bar3 = New DevComponents.DotNetBar.Controls.ProgressBarX()
        Me.pnlTop.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOption.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlSideTop
        '
        Me.pnlSideTop.BackColor = System.Drawing.Color.RoyalBlue
        Me.pnlSideTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSideTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlSideTop.Name = "pnlSideTop"
        Me.pnlSideTop.Size = New System.Drawing.Size(294, 3)
        Me.pnlSideTop.TabIndex = 16
        '
        'pnlSideLeft
        '
        Me.pnlSideLeft.BackColor = System.Drawing.Color.RoyalBlue
        Me.pnlSideLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlSideLeft.Location = New System.Drawing.Point(0, 3)
        Me.pnlSideLeft.Name = "pnlSideLeft"
        Me.pnlSideLeft.Size = New System.Drawing.Size(3, 207)
        Me.pnlSideLeft.TabIndex = 18
        '
        'pnlSideRight
        '
        Me.pnlSideRight.BackColor = System.Drawing.Color.RoyalBlue
        Me.pnlSideRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlSideRight.Location = New System.Drawing.Point(291, 3)
        Me.pnlSideRight.Name = "pnlSideRight"
        Me.pnlSideRight.Size = New System.Drawing.Size(3, 207)
        Me.pnlSideRight.TabIndex = 19
        '
        'pnlSideBottom
        '
        Me.pnlSideBottom.BackColor = System.Drawing.Color.RoyalBlue
        Me.pnlSideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlSideBottom.Location = New System.Drawing.Point(0, 210)
        Me.pnlSideBottom.Name = "pnlSideBottom"
        Me.pnlSideBottom.Size = New System.Drawing.Size(294, 3)
        Me.pnlSideBottom.TabIndex = 17
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("맑은 고딕", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label1.Location = New System.Drawing.Point(53, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(147, 25)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "eClick 업데이트"
        '
        'pnlTop
        '
        Me.pnlTop.BackColor = System.Drawing.Color.White
        Me.pnlTop.Controls.Add(Me.btnExit)
        Me.pnlTop.Controls.Add(Me.Label1)
        Me.pnlTop.Controls.Add(Me.pic)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.ForeColor = System.Drawing.Color.Black
        Me.pnlTop.Location = New System.Drawing.Point(3, 3)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(288, 41)
        Me.pnlTop.TabIndex = 21
        '
        'btnExit
        '
        Me.btnExit.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnExit.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        Me.btnExit.Font = New System.Drawing.Font("굴림", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.btnExit.Location = New System.Drawing.Point(252, 3)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(33, 23)
        Me.btnExit.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.btnExit.TabIndex = 4
        Me.btnExit.Text = "x"
        Me.btnExit.TextColor = System.Drawing.Color.Black
        Me.btnExit.Visible = False
        '
        'pic
        '
        Me.pic.Image = CType(resources.GetObject("pic.Image"), System.Drawing.Image)
        Me.pic.Location = New System.Drawing.Point(3, 3)
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(41, 36)
        Me.pic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pic.TabIndex = 1
        Me.pic.TabStop = False
        '
        'btnALLUpdate
        '
        Me.btnALLUpdate.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnALLUpdate.BackColor = System.Drawing.Color.CornflowerBlue
        Me.btnALLUpdate.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        Me.btnALLUpdate.Location = New System.Drawing.Point(6, 64)
        Me.btnALLUpdate.Name = "btnALLUpdate"
        Me.btnALLUpdate.Size = New System.Drawing.Size(50, 20)
        Me.btnALLUpdate.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.btnALLUpdate.TabIndex = 3
        Me.btnALLUpdate.Text = "재설치"
        Me.btnALLUpdate.TextColor = System.Drawing.Color.White
        '
        'btnConv
        '
        Me.btnConv.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnConv.BackColor = System.Drawing.Color.SlateGray
        Me.btnConv.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        Me.btnConv.Location = New System.Drawing.Point(6, 112)
        Me.btnConv.Name = "btnConv"
        Me.btnConv.Size = New System.Drawing.Size(120, 20)
        Me.btnConv.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.btnConv.TabIndex = 32
        Me.btnConv.Text = "버전변환프로그램"
        Me.btnConv.TextColor = System.Drawing.Color.White
        '
        'btnVersionUpdate
        '
        Me.btnVersionUpdate.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnVersionUpdate.BackColor = System.Drawing.Color.SteelBlue
        Me.btnVersionUpdate.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        Me.btnVersionUpdate.Location = New System.Drawing.Point(3, 30)
        Me.btnVersionUpdate.Name = "btnVersionUpdate"
        Me.btnVersionUpdate.Size = New System.Drawing.Size(112, 20)
        Me.btnVersionUpdate.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.btnVersionUpdate.TabIndex = 33
        Me.btnVersionUpdate.Text = "업데이트"
        Me.btnVersionUpdate.TextColor = System.Drawing.Color.White
        '
        'pnlOption
        '
        Me.pnlOption.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOption.Controls.Add(Me.btnPelnodexInstall)
        Me.pnlOption.Controls.Add(Me.btnFileCheck)
        Me.pnlOption.Controls.Add(Me.Panel7)
        Me.pnlOption.Controls.Add(Me.btnConv)
        Me.pnlOption.Controls.Add(Me.btnALLUpdate)
        Me.pnlOption.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlOption.Location = New System.Drawing.Point(159, 44)
        Me.pnlOption.Name = "pnlOption"
        Me.pnlOption.Size = New System.Drawing.Size(132, 166)
        Me.pnlOption.TabIndex = 36
        Me.pnlOption.Visible = False
        '
        'btnPelnodexInstall
        '
        Me.btnPelnodexInstall.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnPelnodexInstall.BackColor = System.Drawing.Color.CornflowerBlue
        Me.btnPelnodexInstall.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        Me.btnPelnodexInstall.Location = New System.Drawing.Point(59, 64)
        Me.btnPelnodexInstall.Name = "btnPelnodexInstall"
        Me.btnPelnodexInstall.Size = New System.Drawing.Size(65, 20)
        Me.btnPelnodexInstall.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.btnPelnodexInstall.TabIndex = 37
        Me.btnPelnodexInstall.Text = "pelnodexInstall"
        Me.btnPelnodexInstall.TextColor = System.Drawing.Color.White
        '
        'btnFileCheck
        '
        Me.btnFileCheck.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnFileCheck.BackColor = System.Drawing.Color.SlateGray
        Me.btnFileCheck.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
        Me.btnFileCheck.Location = New System.Drawing.Point(6, 88)
        Me.btnFileCheck.Name = "btnFileCheck"
        Me.btnFileCheck.Size = New System.Drawing.Size(120, 20)
        Me.btnFileCheck.Style = CType(9, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.btnFileCheck.TabIndex = 36
        Me.btnFileCheck.Text = "파일체크"
        Me.btnFileCheck.TextColor = System.Drawing.Color.White
        '
        'Panel7
        '
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel7.Controls.Add(Me.txtVersion)
        Me.Panel7.Controls.Add(Me.btnVersionUpdate)
        Me.Panel7.Location = New System.Drawing.Point(6, 5)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(120, 55)
        Me.Panel7.TabIndex = 35
        '
        'txtVersion
        '
        Me.txtVersion.Border.Class = "TextBoxBorder"
        Me.txtVersion.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtVersion.Font = New System.Drawing.Font("굴림", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.txtVersion.Location = New System.Drawing.Point(3, 3)
        Me.txtVersion.MaxLength = 9
        Me.txtVersion.Name = "txtVersion"
        Me.txtVersion.PreventEnterBeep = True
        Me.txtVersion.Size = New System.Drawing.Size(112, 22)
        Me.txtVersion.TabIndex = 34
        Me.txtVersion.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.lblDown)
        Me.Panel5.Controls.Add(Me.Bar1)
        Me.Panel5.Controls.Add(Me.Bar2)
        Me.Panel5.Controls.Add(Me.lblUpdate)
        Me.Panel5.Controls.Add(Me.lblConv)
        Me.Panel5.Controls.Add(Me.Bar3)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(3, 44)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(156, 166)
        Me.Panel5.TabIndex = 37
        '
        'lblDown
        '
        Me.lblDown.AutoSize = True
        '
        '
        '
        Me.lblDown.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblDown.Font = New System.Drawing.Font("맑은 고딕", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.lblDown.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblDown.Location = New System.Drawing.Point(3, 6)
        Me.lblDown.Name = "lblDown"
        Me.lblDown.Size = New System.Drawing.Size(147, 21)
        Me.lblDown.Symbol = ChrW(&HF019)
        Me.lblDown.SymbolColor = System.Drawing.Color.DodgerBlue
        Me.lblDown.SymbolSize = 13.0!
        Me.lblDown.TabIndex = 26
        Me.lblDown.Text = "프로그램 다운로드"
        '
        'Bar1
        '
        Me.Bar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.Bar1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.Bar1.Location = New System.Drawing.Point(24, 36)
        Me.Bar1.Name = "Bar1"
        Me.Bar1.Size = New System.Drawing.Size(124, 13)
        Me.Bar1.Style = CType(1, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.Bar1.TabIndex = 27
        Me.Bar1.TabStop = False
        Me.Bar1.Text = "ProgressBarX1"
        '
        'Bar2
        '
        Me.Bar2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.Bar2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.Bar2.Location = New System.Drawing.Point(24, 89)
        Me.Bar2.Name = "Bar2"
        Me.Bar2.Size = New System.Drawing.Size(124, 13)
        Me.Bar2.Style = CType(1, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.Bar2.TabIndex = 28
        Me.Bar2.TabStop = False
        Me.Bar2.Text = "ProgressBarX1"
        '
        'lblUpdate
        '
        Me.lblUpdate.AutoSize = True
        '
        '
        '
        Me.lblUpdate.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblUpdate.Font = New System.Drawing.Font("맑은 고딕", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.lblUpdate.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblUpdate.Location = New System.Drawing.Point(3, 59)
        Me.lblUpdate.Name = "lblUpdate"
        Me.lblUpdate.Size = New System.Drawing.Size(120, 21)
        Me.lblUpdate.Symbol = ChrW(&HF019)
        Me.lblUpdate.SymbolColor = System.Drawing.Color.DodgerBlue
        Me.lblUpdate.SymbolSize = 13.0!
        Me.lblUpdate.TabIndex = 29
        Me.lblUpdate.Text = "파일 업데이트"
        '
        'lblConv
        '
        Me.lblConv.AutoSize = True
        '
        '
        '
        Me.lblConv.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblConv.Font = New System.Drawing.Font("맑은 고딕", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.lblConv.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblConv.Location = New System.Drawing.Point(3, 112)
        Me.lblConv.Name = "lblConv"
        Me.lblConv.Size = New System.Drawing.Size(120, 21)
        Me.lblConv.Symbol = ChrW(&HF019)
        Me.lblConv.SymbolColor = System.Drawing.Color.DodgerBlue
        Me.lblConv.SymbolSize = 13.0!
        Me.lblConv.TabIndex = 30
        Me.lblConv.Text = "변환 프로그램"
        '
        'Bar3
        '
        Me.Bar3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.Bar3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.Bar3.Location = New System.Drawing.Point(24, 142)
        Me.Bar3.Name = "Bar3"
        Me.Bar3.Size = New System.Drawing.Size(124, 13)
        Me.Bar3.Style = CType(1, DevComponents.DotNetBar.eDotNetBarStyle)
        Me.Bar3.TabIndex = 31
        Me.Bar3.TabStop = False
        Me.Bar3.Text = "ProgressBarX1"
        '
        'frmMainUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(294, 213)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.pnlOption)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.pnlSideRight)
        Me.Controls.Add(Me.pnlSideLeft)
        Me.Controls.Add(Me.pnlSideBottom)
        Me.Controls.Add(Me.pnlSideTop)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmMainUpdate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "eClick프로그램 업데이트"
        Me.TopMost = True
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTop.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOption.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlSideTop As Panel
    Friend WithEvents pnlSideLeft As Panel
    Friend WithEvents pnlSideRight As Panel
    Friend WithEvents pnlSideBottom As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents pnlTop As Panel
    Friend WithEvents pic As PictureBox
    Friend WithEvents btnExit As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnALLUpdate As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnConv As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnVersionUpdate As DevComponents.DotNetBar.ButtonX
    Friend WithEvents pnlOption As Panel
    Friend WithEvents Panel5 As Panel
    Friend WithEvents lblDown As DevComponents.DotNetBar.LabelX
    Friend WithEvents Bar1 As DevComponents.DotNetBar.Controls.ProgressBarX
    Friend WithEvents Bar2 As DevComponents.DotNetBar.Controls.ProgressBarX
    Friend WithEvents lblUpdate As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblConv As DevComponents.DotNetBar.LabelX
    Friend WithEvents Bar3 As DevComponents.DotNetBar.Controls.ProgressBarX
    Friend WithEvents Panel7 As Panel
    Friend WithEvents txtVersion As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents btnFileCheck As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnPelnodexInstall As DevComponents.DotNetBar.ButtonX
End Class
