Imports System.Reflection

''' <summary>
''' Each test prints through frmMain.PD with Ui.Print and checks the page images and the private
''' DrawPoint array, which pairs with the pages and gives the first column (X) and first row (Y)
''' drawn on each.
''' </summary>
Public Class PrintTests

    ''' <summary>売上明細（14 列、150 行）を開き、列の幅を width にして選びます。</summary>
    Private Function OpenWide(ByVal width As Integer) As frmMain
        Dim f As frmMain = Ui.MainForm("sample.mdb")
        f.TabCMain.SelectedIndex = 2
        ' Auto-sizing is switched off first; otherwise the grid would recompute the widths set
        ' below.
        f.DGVs(2).AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        For Each c As DataGridViewColumn In f.DGVs(2).Columns
            c.Width = width
        Next
        Return f
    End Function

    ''' <summary>ページ画像の、範囲の中で何か描かれている X 座標。</summary>
    Private Function InkedX(ByVal page As Image, ByVal x0 As Integer, ByVal x1 As Integer, ByVal y0 As Integer, ByVal y1 As Integer) As List(Of Integer)
        ' A pixel counts as ink when it is mostly opaque and its red channel is below 128, so a
        ' white or transparent background never counts; each such X is listed once, in increasing
        ' order.
        Dim bmp As Bitmap = page
        Return Enumerable.Range(x0, x1 - x0).Where(Function(x) Enumerable.Range(y0, y1 - y0).Any( _
            Function(y) bmp.GetPixel(x, y).A > 128 AndAlso bmp.GetPixel(x, y).R < 128)).ToList()
    End Function

    ''' <summary>
    ''' 帯の始まり starts（最後に sizes の数）が、収まる限り詰めた分け方であること: 各帯の合計は
    ''' limit 以下で、次の帯の最初の 1 つを足すと limit を超えます。
    ''' </summary>
    Private Sub AssertFilled(ByVal starts As List(Of Integer), ByVal sizes() As Integer, ByVal limit As Integer)
        ' starts ends with sizes.Length, so each pair of neighbours bounds one band, and the last
        ' band has no next one to check. For sizes {3,4,5,2} and limit 8, starts {0,2,4} passes:
        ' 3+4=7 fits, 7+5 exceeds 8, then 5+2=7 fits.
        For k As Integer = 0 To starts.Count - 2
            Dim band As Integer = sizes.Skip(starts(k)).Take(starts(k + 1) - starts(k)).Sum()
            Assert.InRange(band, 1, limit)
            If k < starts.Count - 2 Then Assert.True(band + sizes(starts(k + 1)) > limit, "帯 " & k)
        Next
    End Sub

    <Fact>
    Public Sub PrintJobPutsEveryColumnAndRowOnSomePage()
        Ui.Run(Sub()
                   Dim f As frmMain = OpenWide(90)
                   Dim grid As DataGridView = f.DGVs(2)
                   Dim margins As Printing.Margins = f.PD.DefaultPageSettings.Margins
                   Dim width As Integer = f.PD.DefaultPageSettings.PaperSize.Width - (margins.Left + margins.Right)
                   ' Height left for data rows: the paper minus both margins, the column header
                   ' and another 20, the same sum that bottom uses below.
                   Dim height As Integer = f.PD.DefaultPageSettings.PaperSize.Height - (margins.Top + margins.Bottom + grid.ColumnHeadersHeight + 20)

                   ' 列 0～6 と行 0～39 が、幅と高さにちょうど収まるように。
                   grid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
                   ' Columns 0 to 6 then sum exactly to width: were width 650, column 0 gets 110,
                   ' so a full first band ends just before column 7.
                   grid.Columns(0).Width = width - 6 * 90
                   ' Likewise rows 0 to 39 sum exactly to height, which needs row auto-sizing off
                   ' so the heights stay as set.
                   grid.Rows(0).Height = height - Enumerable.Range(1, 39).Sum(Function(i) grid.Rows(i).Height)

                   Dim pages() As Printing.PreviewPageInfo = Ui.Print(f)
                   Dim points() As Point = GetType(frmMain).GetField("DrawPoint", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                   Assert.Equal(points.Length, pages.Length)
                   Assert.True(pages.Length > 3)

                   ' DrawHeader / DrawValue と同じ境目で、どの列も行もちょうど 1 つの帯に。
                   Dim widths() As Integer = grid.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Width).ToArray()
                   Dim heights() As Integer = grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Height).ToArray()
                   ' Distinct Y values are the row band starts, with the row count appended as the
                   ' end marker AssertFilled expects; column bands are built the same way from X.
                   Dim rows As List(Of Integer) = points.Select(Function(p) p.Y).Distinct().Concat({heights.Length}).ToList()
                   AssertFilled(points.Select(Function(p) p.X).Distinct().Concat({widths.Length}).ToList(), widths, width)
                   AssertFilled(rows, heights, height)

                   ' 収まらない行は、1 ページ目の下に描きません。
                   Dim page As Image = pages(0).Image
                   ' rows(1) is the first row of the second band, so bottom lies just below the
                   ' last row that fits on page one.
                   Dim bottom As Integer = margins.Top + grid.ColumnHeadersHeight + 20 + heights.Take(rows(1)).Sum()
                   Assert.Empty(InkedX(page, 0, page.Width, bottom, page.Height))

                   ' プレビューの印刷ボタンは同じ PD でもう一度印刷します。
                   Assert.Equal(pages.Length, Ui.Print(f).Length)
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
                   ' Padding left of the first inked X and right of the last may differ by at most
                   ' 3 pixels.
                   Assert.InRange((inked.First() - left) - (right - 1 - inked.Last()), -3, 3)

                   Using g As Graphics = Graphics.FromImage(page)
                       Dim textWidth As Single = g.MeasureString("商品名", grid.Font).Width
                       ' Were the text 40 wide, the expected offsets in 100 would be 30 centred
                       ' and 60 right-aligned, rounded by CInt like CalcPositionX.
                       Assert.Equal(CInt((100 - textWidth) / 2), mdlMyLibrary.CalcPositionX(100, "商品名", g, grid.Font, "center"))
                       Assert.Equal(CInt(100 - textWidth), mdlMyLibrary.CalcPositionX(100, "商品名", g, grid.Font, "right"))
                   End Using
               End Sub)
    End Sub

End Class
