<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnStart = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.picStatus = New System.Windows.Forms.PictureBox
        Me.cmbCom = New System.Windows.Forms.ComboBox
        Me.lblRcv = New System.Windows.Forms.Label
        Me.picChara = New System.Windows.Forms.PictureBox
        CType(Me.picStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picChara, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(112, 12)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(53, 18)
        Me.btnStart.TabIndex = 0
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 10
        '
        'picStatus
        '
        Me.picStatus.Location = New System.Drawing.Point(12, 36)
        Me.picStatus.Name = "picStatus"
        Me.picStatus.Size = New System.Drawing.Size(247, 214)
        Me.picStatus.TabIndex = 1
        Me.picStatus.TabStop = False
        '
        'cmbCom
        '
        Me.cmbCom.FormattingEnabled = True
        Me.cmbCom.Location = New System.Drawing.Point(12, 12)
        Me.cmbCom.Name = "cmbCom"
        Me.cmbCom.Size = New System.Drawing.Size(94, 20)
        Me.cmbCom.TabIndex = 2
        '
        'lblRcv
        '
        Me.lblRcv.AutoSize = True
        Me.lblRcv.Location = New System.Drawing.Point(171, 15)
        Me.lblRcv.Name = "lblRcv"
        Me.lblRcv.Size = New System.Drawing.Size(0, 12)
        Me.lblRcv.TabIndex = 3
        '
        'picChara
        '
        Me.picChara.Image = My.Resources.Resources.imgChara
        Me.picChara.Location = New System.Drawing.Point(242, 12)
        Me.picChara.Name = "picChara"
        Me.picChara.Size = New System.Drawing.Size(16, 15)
        Me.picChara.TabIndex = 4
        Me.picChara.TabStop = False
        Me.picChara.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(270, 260)
        Me.Controls.Add(Me.picChara)
        Me.Controls.Add(Me.lblRcv)
        Me.Controls.Add(Me.cmbCom)
        Me.Controls.Add(Me.picStatus)
        Me.Controls.Add(Me.btnStart)
        Me.Name = "frmMain"
        Me.Text = "OBONO"
        CType(Me.picStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picChara, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents picStatus As System.Windows.Forms.PictureBox
    Friend WithEvents cmbCom As System.Windows.Forms.ComboBox
    Friend WithEvents lblRcv As System.Windows.Forms.Label
    Friend WithEvents picChara As System.Windows.Forms.PictureBox

End Class
