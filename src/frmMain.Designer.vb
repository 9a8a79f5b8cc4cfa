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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnHelp = New System.Windows.Forms.Button
        Me.TabCMain = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.dgvMain = New System.Windows.Forms.DataGridView
        Me.btnSearch = New System.Windows.Forms.Button
        Me.dlgOpen = New System.Windows.Forms.OpenFileDialog
        Me.TTPMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnOpen = New System.Windows.Forms.Button
        Me.btnExcel = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.grpOperate = New System.Windows.Forms.GroupBox
        Me.dlgPP = New System.Windows.Forms.PrintPreviewDialog
        Me.PD = New System.Drawing.Printing.PrintDocument
        Me.bgWorker = New System.ComponentModel.BackgroundWorker
        Me.dlgPrint = New System.Windows.Forms.PrintDialog
        Me.TabCMain.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpOperate.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(412, 20)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(66, 33)
        Me.btnHelp.TabIndex = 16
        Me.btnHelp.Text = "ヘルプを" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "表示"
        Me.TTPMain.SetToolTip(Me.btnHelp, "AccessViewerの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ヘルプを表示します")
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'TabCMain
        '
        Me.TabCMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabCMain.Controls.Add(Me.TabPage1)
        Me.TabCMain.Location = New System.Drawing.Point(0, 71)
        Me.TabCMain.Name = "TabCMain"
        Me.TabCMain.SelectedIndex = 0
        Me.TabCMain.Size = New System.Drawing.Size(588, 418)
        Me.TabCMain.TabIndex = 14
        Me.TTPMain.SetToolTip(Me.TabCMain, "複数テーブルを開いた時、" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "タブで切り替える事が出来ます")
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.dgvMain)
        Me.TabPage1.Location = New System.Drawing.Point(4, 21)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(580, 393)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "無題"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'dgvMain
        '
        Me.dgvMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMain.Location = New System.Drawing.Point(3, 3)
        Me.dgvMain.Name = "dgvMain"
        Me.dgvMain.ReadOnly = True
        Me.dgvMain.RowTemplate.Height = 21
        Me.dgvMain.Size = New System.Drawing.Size(574, 387)
        Me.dgvMain.TabIndex = 0
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(26, 18)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(66, 33)
        Me.btnSearch.TabIndex = 9
        Me.btnSearch.Text = "データを" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "検索"
        Me.TTPMain.SetToolTip(Me.btnSearch, "条件を指定し、" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "データを抽出します")
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'dlgOpen
        '
        Me.dlgOpen.FileName = "OpenFileDialog1"
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(26, 20)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(66, 33)
        Me.btnOpen.TabIndex = 15
        Me.btnOpen.Text = "ファイルを" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "開く"
        Me.TTPMain.SetToolTip(Me.btnOpen, "Accessファイルを" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "指定・開きます")
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'btnExcel
        '
        Me.btnExcel.Enabled = False
        Me.btnExcel.Location = New System.Drawing.Point(322, 20)
        Me.btnExcel.Name = "btnExcel"
        Me.btnExcel.Size = New System.Drawing.Size(66, 33)
        Me.btnExcel.TabIndex = 11
        Me.btnExcel.Text = "Excelへ" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "出力"
        Me.TTPMain.SetToolTip(Me.btnExcel, "データを" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Excelへ出力します")
        Me.btnExcel.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(107, 18)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(66, 33)
        Me.btnPrint.TabIndex = 10
        Me.btnPrint.Text = "データを" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "印刷"
        Me.TTPMain.SetToolTip(Me.btnPrint, "データを" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "印刷します")
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'grpOperate
        '
        Me.grpOperate.Controls.Add(Me.btnSearch)
        Me.grpOperate.Controls.Add(Me.btnPrint)
        Me.grpOperate.Enabled = False
        Me.grpOperate.Location = New System.Drawing.Point(112, 2)
        Me.grpOperate.Name = "grpOperate"
        Me.grpOperate.Size = New System.Drawing.Size(187, 57)
        Me.grpOperate.TabIndex = 17
        Me.grpOperate.TabStop = False
        Me.grpOperate.Text = "操作"
        '
        'dlgPP
        '
        Me.dlgPP.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.dlgPP.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.dlgPP.ClientSize = New System.Drawing.Size(400, 300)
        Me.dlgPP.Enabled = True
        Me.dlgPP.Icon = CType(resources.GetObject("dlgPP.Icon"), System.Drawing.Icon)
        Me.dlgPP.Name = "dlgPP"
        Me.dlgPP.Visible = False
        '
        'bgWorker
        '
        Me.bgWorker.WorkerReportsProgress = True
        '
        'dlgPrint
        '
        Me.dlgPrint.UseEXDialog = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(588, 490)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnExcel)
        Me.Controls.Add(Me.TabCMain)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.grpOperate)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AccessLooker"
        Me.TabCMain.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpOperate.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents TTPMain As System.Windows.Forms.ToolTip
    Friend WithEvents TabCMain As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents dgvMain As System.Windows.Forms.DataGridView
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents dlgOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnExcel As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents grpOperate As System.Windows.Forms.GroupBox
    Friend WithEvents dlgPP As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents PD As System.Drawing.Printing.PrintDocument
    Friend WithEvents bgWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents dlgPrint As System.Windows.Forms.PrintDialog

End Class
