Imports System.Reflection

Public Class PrintTests

    ''' <summary>売上明細（14 列、150 行）を開き、列の幅を width にして選びます。</summary>
    Private Function OpenWide(ByVal width As Integer) As frmMain
        Dim f As frmMain = Ui.MainForm("sample.mdb")
        f.TabCMain.SelectedIndex = 2
        f.DGVs(2).AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        For Each c As DataGridViewColumn In f.DGVs(2).Columns
            c.Width = width
        Next
        Return f
    End Function

    ''' <summary>ページ画像の、範囲の中で何か描かれている X 座標。</summary>
    Private Function InkedX(ByVal page As Image, ByVal x0 As Integer, ByVal x1 As Integer, ByVal y0 As Integer, ByVal y1 As Integer) As List(Of Integer)
        Dim bmp As Bitmap = page
        Return Enumerable.Range(x0, x1 - x0).Where(Function(x) Enumerable.Range(y0, y1 - y0).Any( _
            Function(y) bmp.GetPixel(x, y).A > 128 AndAlso bmp.GetPixel(x, y).R < 128)).ToList()
    End Function

    <Fact>
    Public Sub PrintJobPutsEveryColumnAndRowOnSomePage()
        Ui.Run(Sub()
                   Dim f As frmMain = OpenWide(90)
                   Dim grid As DataGridView = f.DGVs(2)

                   Dim pages As Integer = Ui.Print(f).Length
                   Dim points() As Point = GetType(frmMain).GetField("DrawPoint", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                   Assert.Equal(points.Length, pages)
                   Assert.True(pages > 3)

                   ' DrawHeader / DrawValue の描き方: 列は帯の始まりから幅に収まるまで、行は前の行までが高さに収まる間。
                   With f.PD.DefaultPageSettings
                       Dim width As Integer = .PaperSize.Width - (.Margins.Left + .Margins.Right)
                       Dim height As Integer = .PaperSize.Height - (.Margins.Top + .Margins.Bottom + grid.ColumnHeadersHeight + 20)
                       For j As Integer = 0 To grid.ColumnCount - 1
                           Dim col As Integer = j
                           Assert.Contains(points, Function(p) p.X <= col AndAlso _
                               Enumerable.Range(p.X, col - p.X + 1).Sum(Function(i) grid.Columns(i).Width) <= width)
                       Next
                       For r As Integer = 0 To grid.RowCount - 2
                           Dim row As Integer = r
                           Assert.Contains(points, Function(p) p.Y <= row AndAlso _
                               Enumerable.Range(p.Y, row - p.Y).Sum(Function(i) grid.Rows(i).Height) <= height)
                       Next
                   End With

                   ' プレビューの印刷ボタンは同じ PD でもう一度印刷します。
                   Assert.Equal(pages, Ui.Print(f).Length)
               End Sub)
    End Sub

    <Fact>
    Public Sub ColumnWiderThanThePageStopsPrinting()
        Ui.Run(Sub()
                   Dim f As frmMain = OpenWide(2000)
                   Ui.Answer(Ui.Press(DialogResult.OK))

                   Dim pages() As Printing.PreviewPageInfo = Ui.Print(f)
                   Assert.Equal({"サイズが大きすぎるセルがあります！" & vbCrLf & "印刷を中止します"}, Ui.Messages)
                   Assert.Single(pages)
                   Assert.Empty(InkedX(pages(0).Image, 0, 827, 90, 300))
               End Sub)
    End Sub

    <Fact>
    Public Sub HeaderIsDrawnCentredInItsColumn()
        Ui.Run(Sub()
                   Dim f As frmMain = Ui.MainForm("sample.mdb")
                   Dim grid As DataGridView = f.DGVs(0)
                   Dim page As Image = Ui.Print(f)(0).Image

                   ' 2 列目（商品名）の見出しの、列の左右の余白がほぼ等しいこと。
                   Dim margins As Printing.Margins = f.PD.DefaultPageSettings.Margins
                   Dim left As Integer = margins.Left + grid.Columns(0).Width
                   Dim right As Integer = left + grid.Columns(1).Width
                   Dim inked As List(Of Integer) = InkedX(page, left, right, margins.Top, margins.Top + grid.ColumnHeadersHeight)
                   Assert.InRange((inked.First() - left) - (right - 1 - inked.Last()), -3, 3)

                   Using g As Graphics = Graphics.FromImage(page)
                       Dim textWidth As Single = g.MeasureString("商品名", grid.Font).Width
                       Assert.Equal(CInt((100 - textWidth) / 2), mdlMyLibrary.CalcPositionX(100, "商品名", g, grid.Font, "center"))
                       Assert.Equal(CInt(100 - textWidth), mdlMyLibrary.CalcPositionX(100, "商品名", g, grid.Font, "right"))
                   End Using
               End Sub)
    End Sub

End Class
