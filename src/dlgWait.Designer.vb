<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgWait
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblExcel = New System.Windows.Forms.Label()
        Me.PBar = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'lblExcel
        '
        Me.lblExcel.AutoSize = True
        Me.lblExcel.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblExcel.Location = New System.Drawing.Point(107, 18)
        Me.lblExcel.Name = "lblExcel"
        Me.lblExcel.Size = New System.Drawing.Size(176, 16)
        Me.lblExcel.TabIndex = 0
        Me.lblExcel.Text = "Excelに出力しています・・・"
        '
        'PBar
        '
        Me.PBar.Location = New System.Drawing.Point(12, 46)
        Me.PBar.Name = "PBar"
        Me.PBar.Size = New System.Drawing.Size(367, 23)
        Me.PBar.TabIndex = 1
        Me.PBar.UseWaitCursor = True
        '
        'dlgWait
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(383, 81)
        Me.ControlBox = False
        Me.Controls.Add(Me.PBar)
        Me.Controls.Add(Me.lblExcel)
        Me.Name = "dlgWait"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "dlgWait"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblExcel As System.Windows.Forms.Label
    Friend WithEvents PBar As System.Windows.Forms.ProgressBar
End Class
