''' <summary>
''' Checks the Excel export by clicking btnExcel while Console.Out is redirected to a StringWriter,
''' so the workbook that Excel's Application writes to the console when made Visible becomes a
''' string; Console.Out is restored in Finally even if the click throws. Sheets builds the expected
''' text from the form: per table its name, the headers, a line of empty cells, then every grid row
''' but the new row, tab-separated. The first test also checks the wait dialog's progress; the
''' second covers five tables, needing extra sheets, and one table, where Sheet2 and Sheet3 appear
''' as bare names.
''' </summary>
Public Class ExcelTests

    ''' <summary>Excelへ出力を押し、Excel の代役が Visible で書き出したブックを返します。</summary>
    Private Function Export(ByVal f As frmMain) As String
        Dim console As IO.TextWriter = System.Console.Out
        Dim book As New IO.StringWriter
        System.Console.SetOut(book)
        Try
            f.btnExcel.PerformClick()
        Finally
            System.Console.SetOut(console)
        End Try
        Return book.ToString()
    End Function

    ''' <summary>テーブルごとのシート: 名前、1 行目に見出し、2 行目は空、その下にグリッドの全データ行。</summary>
    Private Function Sheets(ByVal f As frmMain) As String
        Dim text As New Text.StringBuilder
        For i As Integer = 0 To f.TN.Length - 1
            Dim cols As IEnumerable(Of DataGridViewColumn) = f.DGVs(i).Columns.Cast(Of DataGridViewColumn)()
            text.AppendLine(f.TN(i))
            text.AppendLine(String.Join(vbTab, cols.Select(Function(c) c.HeaderText)))
            text.AppendLine(String.Join(vbTab, cols.Select(Function(c) "")))
            For Each row As DataGridViewRow In f.DGVs(i).Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow)
                text.AppendLine(String.Join(vbTab, cols.Select(Function(c) row.Cells(c.Index).Value)))
            Next
        Next
        Return text.ToString()
    End Function

    <Fact>
    Public Sub ExportWritesEachTableToItsOwnSheet()
        Ui.Run(Sub()
                   Dim f As frmMain = Ui.MainForm("sample.mdb")

                   Dim book As String = Export(f)
                   Assert.Equal(Sheets(f), book)
                   Assert.StartsWith("商品" & vbLf & "ID" & vbTab & "商品名" & vbTab & "単価" & vbTab & "入荷日" & vbTab & "在庫" & vbLf & vbTab & vbTab & vbTab & vbTab & vbLf & "1" & vbTab & "りんご" & vbTab & "120", book)
                   Dim wait As dlgWait = Global.AccessLooker.My.MyProject.Forms.dlgWait
                   Assert.True(wait.PBar.Value > 0)
                   Assert.False(wait.Visible)
                   Assert.True(f.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub SheetsAreAddedForMoreThanThreeTablesAndLeftBlankForFewer()
        Ui.Run(Sub()
                   Dim f As frmMain = Ui.MainForm("many.mdb")
                   Assert.Equal(Sheets(f), Export(f))

                   Ui.Open(f, "one.mdb")
                   Assert.Equal(Sheets(f) & "Sheet2" & vbLf & "Sheet3" & vbLf, Export(f))
               End Sub)
    End Sub

End Class
