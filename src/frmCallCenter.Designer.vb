<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCallCenter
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
        Me.txtreceipt = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.bar = New DevComponents.DotNetBar.Controls.ProgressBarX()
        Me.btnCreate = New DevComponents.DotNetBar.ButtonX()
        Me.btnExit = New DevComponents.DotNetBar.ButtonX()
        Me.lblinfo = New DevComponents.DotNetBar.LabelX()
        Me.cmbJob = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.SuspendLayout()
        '
        'txtreceipt
        '
        Me.txtreceipt.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.txtreceipt.Border.Class = "TextBoxBorder"
        Me.txtreceipt.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtreceipt.DisabledBackColor = System.Drawing.Color.White
        Me.txtreceipt.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txtreceipt.ForeColor = System.Drawing.Color.Black
        Me.txtreceipt.Location = New System.Drawing.Point(0, 135)
        Me.txtreceipt.Multiline = True
        Me.txtreceipt.Name = "txtreceipt"
        Me.txtreceipt.PreventEnterBeep = True
        Me.txtreceipt.Size = New System.Drawing.Size(405, 105)
        Me.txtreceipt.TabIndex = 0
        '
        'bar
        '
        Me.bar.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.bar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.bar.Location = New System.Drawing.Point(0, 240)
        Me.bar.Name = "bar"
        Me.bar.Size = New System.Drawing.Size(405, 22)
        Me.bar.TabIndex = 1
        Me.bar.Text = "ProgressBarX1"
        '
        'btnCreate
        '
        Me.btnCreate.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnCreate.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.btnCreate.Location = New System.Drawing.Point(307, 49)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(72, 25)
        Me.btnCreate.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.btnCreate.TabIndex = 3
        Me.btnCreate.Text = "생성"
        '
        'btnExit
        '
        Me.btnExit.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnExit.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.btnExit.Location = New System.Drawing.Point(330, 4)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(72, 20)
        Me.btnExit.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.btnExit.TabIndex = 4
        Me.btnExit.Text = "종료"
        '
        'lblinfo
        '
        Me.lblinfo.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblinfo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblinfo.Location = New System.Drawing.Point(0, 98)
        Me.lblinfo.Name = "lblinfo"
        Me.lblinfo.Size = New System.Drawing.Size(405, 37)
        Me.lblinfo.TabIndex = 5
        '
        'cmbJob
        '
        Me.cmbJob.DisplayMember = "Text"
        Me.cmbJob.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbJob.Font = New System.Drawing.Font("돋움", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.cmbJob.FormattingEnabled = True
        Me.cmbJob.ItemHeight = 18
        Me.cmbJob.Location = New System.Drawing.Point(22, 53)
        Me.cmbJob.Name = "cmbJob"
        Me.cmbJob.Size = New System.Drawing.Size(262, 24)
        Me.cmbJob.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.cmbJob.TabIndex = 124
        '
        'frmCallCenter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(405, 262)
        Me.Controls.Add(Me.cmbJob)
        Me.Controls.Add(Me.lblinfo)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnCreate)
        Me.Controls.Add(Me.txtreceipt)
        Me.Controls.Add(Me.bar)
        Me.Name = "frmCallCenter"
        Me.Text = "콜센터 연동"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtreceipt As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents bar As DevComponents.DotNetBar.Controls.ProgressBarX
    Friend WithEvents btnCreate As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnExit As DevComponents.DotNetBar.ButtonX
    Friend WithEvents lblinfo As DevComponents.DotNetBar.LabelX
    Friend WithEvents cmbJob As DevComponents.DotNetBar.Controls.ComboBoxEx
End Class
