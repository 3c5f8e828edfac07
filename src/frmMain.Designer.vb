<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
		Me.lblMessage = New System.Windows.Forms.Label()
		Me.tmrPerCnt = New System.Windows.Forms.Timer(Me.components)
		Me.tmrDisk = New System.Windows.Forms.Timer(Me.components)
		Me.SuspendLayout()
		'
		'lblMessage
		'
		Me.lblMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblMessage.ForeColor = System.Drawing.Color.Gray
		Me.lblMessage.Location = New System.Drawing.Point(0, 0)
		Me.lblMessage.Margin = New System.Windows.Forms.Padding(9, 0, 9, 0)
		Me.lblMessage.Name = "lblMessage"
		Me.lblMessage.Size = New System.Drawing.Size(1024, 768)
		Me.lblMessage.TabIndex = 0
		Me.lblMessage.Text = "BelneZo"
		Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'tmrPerCnt
		'
		'
		'tmrDisk
		'
		'
		'frmMain
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(18.0!, 35.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(48, Byte), Integer))
		Me.ClientSize = New System.Drawing.Size(1024, 746)
		Me.Controls.Add(Me.lblMessage)
		Me.Font = New System.Drawing.Font("ＭＳ ゴシック", 26.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Margin = New System.Windows.Forms.Padding(9)
		Me.Name = "frmMain"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents lblMessage As System.Windows.Forms.Label
	Friend WithEvents tmrPerCnt As System.Windows.Forms.Timer
	Friend WithEvents tmrDisk As System.Windows.Forms.Timer

End Class
