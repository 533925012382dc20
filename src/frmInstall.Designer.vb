<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInstall
    Inherits System.Windows.Forms.Form

    'Form은 Dispose를 재정의하여 구성 요소 목록을 정리합니다.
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

    'Windows Form 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer

    '참고: 다음 프로시저는 Windows Form 디자이너에 필요합니다.
    '수정하려면 Windows Form 디자이너를 사용하십시오.  
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInstall))
        Me.pnlBmain = New DevComponents.DotNetBar.PanelEx()
        Me.lblCnt = New System.Windows.Forms.Label()
        Me.lbProcess = New System.Windows.Forms.ListBox()
        Me.Bar1 = New DevComponents.DotNetBar.Controls.ProgressBarX()
        Me.chkShortCutFile = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.btnSuClient = New DevComponents.DotNetBar.ButtonX()
        Me.btnInstall = New DevComponents.DotNetBar.ButtonX()
        Me.txtInstallPath = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX()
        Me.lblDown = New DevComponents.DotNetBar.LabelX()
        Me.pnlBtop = New DevComponents.DotNetBar.PanelEx()
        Me.lblTitle = New DevComponents.DotNetBar.LabelX()
        Me.btnExit = New DevComponents.DotNetBar.ButtonX()
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX()
        Me.ButtonX1 = New DevComponents.DotNetBar.ButtonX()
        Me.pnlBmain.SuspendLayout()
        Me.pnlBtop.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBmain
        '
        Me.pnlBmain.CanvasColor = System.Drawing.SystemColors.Control
        Me.pnlBmain.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.pnlBmain.Controls.Add(Me.lblCnt)
        Me.pnlBmain.Controls.Add(Me.lbProcess)
        Me.pnlBmain.Controls.Add(Me.Bar1)
        Me.pnlBmain.Controls.Add(Me.chkShortCutFile)
        Me.pnlBmain.Controls.Add(Me.btnSuClient)
        Me.pnlBmain.Controls.Add(Me.btnInstall)
        Me.pnlBmain.Controls.Add(Me.txtInstallPath)
        Me.pnlBmain.Controls.Add(Me.LabelX2)
        Me.pnlBmain.Controls.Add(Me.lblDown)
        Me.pnlBmain.DisabledBackColor = System.Drawing.Color.Empty
        Me.pnlBmain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBmain.Location = New System.Drawing.Point(0, 43)
        Me.pnlBmain.Name = "pnlBmain"
        Me.pnlBmain.Size = New System.Drawing.Size(385, 280)
        Me.pnlBmain.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.pnlBmain.Style.BackColor1.Color = System.Drawing.Color.White
        Me.pnlBmain.Style.BackColor2.Color = System.Drawing.Color.White
        Me.pnlBmain.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.pnlBmain.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.pnlBmain.Style.GradientAngle = 90
        Me.pnlBmain.TabIndex = 8
        '
        'lblCnt
        '
        Me.lblCnt.Font = New System.Drawing.Font("맑은 고딕", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblCnt.Location = New System.Drawing.Point(167, 72)
        Me.lblCnt.Name = "lblCnt"
        Me.lblCnt.Size = New System.Drawing.Size(100, 24)
        Me.lblCnt.TabIndex = 39
        Me.lblCnt.Text = "lblCnt"
        Me.lblCnt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbProcess
        '
        Me.lbProcess.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbProcess.FormattingEnabled = True
        Me.lbProcess.ItemHeight = 12
        Me.lbProcess.Location = New System.Drawing.Point(13, 121)
        Me.lbProcess.Name = "lbProcess"
        Me.lbProcess.Size = New System.Drawing.Size(357, 148)
        Me.lbProcess.TabIndex = 38
        '
        'Bar1
        '
        Me.Bar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Bar1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.Bar1.Location = New System.Drawing.Point(13, 102)
        Me.Bar1.Name = "Bar1"
        Me.Bar1.Size = New System.Drawing.Size(357, 13)
        Me.Bar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.Bar1.TabIndex = 37
        Me.Bar1.TabStop = False
        Me.Bar1.Text = "ProgressBarX1"
        '
        'chkShortCutFile
        '
        Me.chkShortCutFile.AutoSize = True
        Me.chkShortCutFile.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.chkShortCutFile.Checked = True
        Me.chkShortCutFile.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShortCutFile.CheckValue = "Y"
        Me.chkShortCutFile.Location = New System.Drawing.Point(266, 14)
        Me.chkShortCutFile.Name = "chkShortCutFile"
        Me.chkShortCutFile.Size = New System.Drawing.Size(105, 18)
        Me.chkShortCutFile.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.chkShortCutFile.TabIndex = 36
        Me.chkShortCutFile.Text = "바로가기 생성"
        '
        'btnSuClient
        '
        Me.btnSuClient.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnSuClient.BackColor = System.Drawing.Color.DarkGray
        Me.btnSuClient.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.btnSuClient.Location = New System.Drawing.Point(275, 67)
        Me.btnSuClient.Name = "btnSuClient"
        Me.btnSuClient.Size = New System.Drawing.Size(96, 24)
        Me.btnSuClient.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.btnSuClient.TabIndex = 35
        Me.btnSuClient.Text = "SuClient생성"
        Me.btnSuClient.TextColor = System.Drawing.Color.White
        '
        'btnInstall
        '
        Me.btnInstall.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnInstall.BackColor = System.Drawing.Color.SteelBlue
        Me.btnInstall.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.btnInstall.Location = New System.Drawing.Point(275, 38)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(96, 24)
        Me.btnInstall.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.btnInstall.TabIndex = 34
        Me.btnInstall.Text = "설치 시작"
        Me.btnInstall.TextColor = System.Drawing.Color.White
        '
        'txtInstallPath
        '
        '
        '
        '
        Me.txtInstallPath.Border.Class = "TextBoxBorder"
        Me.txtInstallPath.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtInstallPath.ButtonCustom.Symbol = ChrW(&HF002)
        Me.txtInstallPath.ButtonCustom.Visible = True
        Me.txtInstallPath.ButtonCustom2.Symbol = ChrW(&HF00D)
        Me.txtInstallPath.ButtonCustom2.Visible = True
        Me.txtInstallPath.Location = New System.Drawing.Point(14, 38)
        Me.txtInstallPath.Name = "txtInstallPath"
        Me.txtInstallPath.PreventEnterBeep = True
        Me.txtInstallPath.Size = New System.Drawing.Size(255, 21)
        Me.txtInstallPath.TabIndex = 31
        Me.txtInstallPath.Text = "C:\uClick\bin"
        '
        'LabelX2
        '
        Me.LabelX2.AutoSize = True
        Me.LabelX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX2.Font = New System.Drawing.Font("맑은 고딕", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX2.ForeColor = System.Drawing.Color.DodgerBlue
        Me.LabelX2.Location = New System.Drawing.Point(9, 11)
        Me.LabelX2.Name = "LabelX2"
        Me.LabelX2.Size = New System.Drawing.Size(93, 21)
        Me.LabelX2.Symbol = ChrW(&HF002)
        Me.LabelX2.SymbolColor = System.Drawing.Color.DodgerBlue
        Me.LabelX2.SymbolSize = 13.0!
        Me.LabelX2.TabIndex = 30
        Me.LabelX2.Text = "설치 경로"
        '
        'lblDown
        '
        Me.lblDown.AutoSize = True
        Me.lblDown.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblDown.Font = New System.Drawing.Font("맑은 고딕", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.lblDown.ForeColor = System.Drawing.Color.DodgerBlue
        Me.lblDown.Location = New System.Drawing.Point(8, 75)
        Me.lblDown.Name = "lblDown"
        Me.lblDown.Size = New System.Drawing.Size(120, 21)
        Me.lblDown.Symbol = ChrW(&HF013)
        Me.lblDown.SymbolColor = System.Drawing.Color.DodgerBlue
        Me.lblDown.SymbolSize = 13.0!
        Me.lblDown.TabIndex = 29
        Me.lblDown.Text = "설치 진행상황"
        '
        'pnlBtop
        '
        Me.pnlBtop.CanvasColor = System.Drawing.SystemColors.Control
        Me.pnlBtop.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.pnlBtop.Controls.Add(Me.lblTitle)
        Me.pnlBtop.Controls.Add(Me.btnExit)
        Me.pnlBtop.DisabledBackColor = System.Drawing.Color.Empty
        Me.pnlBtop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBtop.Location = New System.Drawing.Point(0, 0)
        Me.pnlBtop.Name = "pnlBtop"
        Me.pnlBtop.Size = New System.Drawing.Size(385, 43)
        Me.pnlBtop.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.pnlBtop.Style.BackColor1.Color = System.Drawing.Color.White
        Me.pnlBtop.Style.BackColor2.Color = System.Drawing.Color.White
        Me.pnlBtop.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.pnlBtop.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.pnlBtop.Style.GradientAngle = 90
        Me.pnlBtop.TabIndex = 1
        '
        'lblTitle
        '
        Me.lblTitle.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("맑은 고딕", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(338, 43)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "Uclick 클라이언트 설치 프로그램"
        Me.lblTitle.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'btnExit
        '
        Me.btnExit.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnExit.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.btnExit.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnExit.Image = CType(resources.GetObject("btnExit.Image"), System.Drawing.Image)
        Me.btnExit.Location = New System.Drawing.Point(338, 0)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(47, 43)
        Me.btnExit.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.btnExit.TabIndex = 0
        '
        'LabelX1
        '
        Me.LabelX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelX1.Font = New System.Drawing.Font("맑은 고딕", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.LabelX1.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.LabelX1.Location = New System.Drawing.Point(0, 0)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(385, 43)
        Me.LabelX1.TabIndex = 1
        Me.LabelX1.Text = "Uclick 클라이언트 설치 프로그램"
        Me.LabelX1.TextAlignment = System.Drawing.StringAlignment.Center
        '
        'ButtonX1
        '
        Me.ButtonX1.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ButtonX1.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.ButtonX1.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButtonX1.Image = CType(resources.GetObject("ButtonX1.Image"), System.Drawing.Image)
        Me.ButtonX1.Location = New System.Drawing.Point(338, 0)
        Me.ButtonX1.Name = "ButtonX1"
        Me.ButtonX1.Size = New System.Drawing.Size(47, 43)
        Me.ButtonX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
        Me.ButtonX1.TabIndex = 0
        '
        'frmInstall
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(385, 323)
        Me.Controls.Add(Me.pnlBmain)
        Me.Controls.Add(Me.pnlBtop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmInstall"
        Me.Text = "Form1"
        Me.pnlBmain.ResumeLayout(False)
        Me.pnlBmain.PerformLayout()
        Me.pnlBtop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBmain As DevComponents.DotNetBar.PanelEx
    Friend WithEvents lbProcess As ListBox
    Friend WithEvents Bar1 As DevComponents.DotNetBar.Controls.ProgressBarX
    Friend WithEvents chkShortCutFile As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents btnSuClient As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnInstall As DevComponents.DotNetBar.ButtonX
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblDown As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblCnt As Label
    Friend WithEvents pnlBtop As DevComponents.DotNetBar.PanelEx
    Friend WithEvents lblTitle As DevComponents.DotNetBar.LabelX
    Friend WithEvents btnExit As DevComponents.DotNetBar.ButtonX
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents ButtonX1 As DevComponents.DotNetBar.ButtonX
    Public WithEvents txtInstallPath As DevComponents.DotNetBar.Controls.TextBoxX
End Class
