''' <summary>
''' Exercises opening and searching through frmMain with the files in the data folder, each test on
''' a new form. Opening checks tab names, row counts, cell values typed by column, DBNull for empty
''' cells, read-only grids and formats kept on tabs not yet shown; a file with no user tables shows
''' a message and keeps the untitled tab. Each search queues answers for dlgSearch and its
''' confirming MsgBox, then clicks btnSearch; a second click clears it. The tests check the rows
''' left, btnOpen and the caption while searching, and that empty or malformed criteria keep every
''' row.
''' </summary>
Public Class OpenSearchTests

    Private Const Searching As String = "検索を" & vbCrLf & "解除する"
    Private Const NotSearching As String = "データを" & vbCrLf & "検索する"

    <Fact>
    Public Sub OpenShowsEachUserTableWithTypedValues()
        Ui.Run(Sub()
                   Dim f As frmMain = Ui.MainForm("sample.mdb")

                   Assert.Equal({"商品", "顧客", "売上明細"}, f.TabCMain.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
                   Assert.Equal({6, 4, 150}, f.DGVs.Select(Function(g) Ui.Column(g, 0).Length))
                   Dim goods As DataGridView = f.DGVs(0)
                   Assert.Equal(New Object() {1, "りんご", 120.0, #4/1/2024 9:30:00 AM#, True}, _
                                goods.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))
                   Assert.Equal(DBNull.Value, goods.Rows(5).Cells(3).Value)
                   Assert.True(goods.ReadOnly)
                   Assert.Equal(DataGridViewContentAlignment.MiddleRight, goods.Columns(2).DefaultCellStyle.Alignment)

                   ' 初めて表示するタブでも、OpenTable が付けた書式が残っていること。
                   f.TabCMain.SelectedIndex = 2
                   Application.DoEvents()
                   Assert.Equal("yyyy/MM/dd HH:mm:ss", f.DGVs(2).Columns(1).DefaultCellStyle.Format)
                   Assert.Equal(150, Ui.Column(f.DGVs(2), 0).Length)
                   Assert.True(f.grpOperate.Enabled)
                   Assert.True(f.btnExcel.Enabled)

                   ' 行の無いテーブル（表5）のグリッドには新規行しかありません。
                   Ui.Open(f, "many.mdb")
                   Assert.Equal({"表1", "表2", "表3", "表4", "表5"}, f.TabCMain.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
                   Assert.Empty(Ui.Column(f.DGVs(4), 0))
               End Sub)
    End Sub

    <Fact>
    Public Sub OpenWithoutUserTablesShowsMessageAndKeepsWindow()
        Ui.Run(Sub()
                   Ui.Answer(Ui.Press(DialogResult.OK))
                   Dim f As frmMain = Ui.MainForm("empty.mdb")

                   Assert.Equal({"テーブルが存在しません！"}, Ui.Messages)
                   Assert.Equal({"無題"}, f.TabCMain.TabPages.Cast(Of TabPage).Select(Function(p) p.Text))
                   Assert.False(f.grpOperate.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub SearchFiltersTheGridAndClearingRestoresIt()
        Ui.Run(Sub()
                   Dim f As frmMain = Ui.MainForm("sample.mdb")
                   f.TabCMain.SelectedIndex = 2
                   Dim grid As DataGridView = f.DGVs(2)

                   ' 文字（like、' を含む）と数値（=）の 2 項目を and で。
                   Ui.Answer(Ui.Search("備考", "Customer's", "金額", "800"), Ui.Press(DialogResult.OK))
                   f.btnSearch.PerformClick()
                   Assert.Equal(New Object() {10074}, Ui.Column(grid, 0))
                   Assert.False(f.btnOpen.Enabled)

                   f.TabCMain.SelectedIndex = 0
                   Assert.Equal(NotSearching, f.btnSearch.Text)
                   f.TabCMain.SelectedIndex = 2
                   Assert.Equal(Searching, f.btnSearch.Text)

                   Ui.Answer(Ui.Press(DialogResult.OK))
                   f.btnSearch.PerformClick()
                   Assert.Equal(150, Ui.Column(grid, 0).Length)
                   Assert.True(f.btnOpen.Enabled)
                   Assert.Equal(NotSearching, f.btnSearch.Text)

                   ' 日付（#...#）は時刻まで等しい行だけ。
                   Ui.Answer(Ui.Search("日付", "2024/04/13"), Ui.Press(DialogResult.OK))
                   f.btnSearch.PerformClick()
                   Assert.Equal(New Object() {10025}, Ui.Column(grid, 0))

                   ' 文字の列は、数字だけの値でも like（電話 5678 は 03-1234-5678 の行）。
                   f.TabCMain.SelectedIndex = 1
                   Ui.Answer(Ui.Search("電話", "5678"), Ui.Press(DialogResult.OK))
                   f.btnSearch.PerformClick()
                   Assert.Equal(New Object() {1}, Ui.Column(f.DGVs(1), 0))
               End Sub)
    End Sub

    <Fact>
    Public Sub SearchWithoutCriteriaWarnsAndKeepsTheDialog()
        Ui.Run(Sub()
                   Dim f As frmMain = Ui.MainForm("sample.mdb")
                   Dim stayed As Boolean
                   Ui.Answer(Sub(d)
                                 CType(d, dlgSearch).OK_Button.PerformClick()
                                 stayed = d.Visible
                                 CType(d, dlgSearch).Cancel_Button.PerformClick()
                             End Sub, Ui.Press(DialogResult.OK), Ui.Press(DialogResult.OK))
                   f.btnSearch.PerformClick()

                   Assert.Equal({"この条件で検索しますか？", "検索条件を指定して下さい!"}, Ui.Messages)
                   Assert.True(stayed)
                   Assert.Equal(6, Ui.Column(f.DGVs(0), 0).Length)
               End Sub)
    End Sub

    <Fact>
    Public Sub FailedSearchShowsTheProviderMessageAndKeepsAllRows()
        Ui.Run(Sub()
                   Dim f As frmMain = Ui.MainForm("sample.mdb")
                   ' 桁区切りの付いた数値: 単価=1,000 は構文エラー。
                   Ui.Answer(Ui.Search("単価", "1,000"), Ui.Press(DialogResult.OK), Ui.Press(DialogResult.OK))
                   f.btnSearch.PerformClick()

                   Assert.Equal(2, Ui.Messages.Count)
                   Assert.Contains("Syntax error", Ui.Messages(1))
                   Assert.Equal(6, Ui.Column(f.DGVs(0), 0).Length)
                   Assert.True(f.btnOpen.Enabled)
               End Sub)
    End Sub

End Class
