' Opens an Access .mdb file through the Jet OLE DB provider and shows each non-system table in a
' read-only grid on its own tab. The tab pages, the grids in DGVs, the table names in TN and the
' search flags in flgSearched are kept in the same index order. One shared connection CN and
' adapter DA fill the DataSet DS, and a search rewrites DA's command text for the selected tab's
' table and refills that table. Printing splits the selected grid into pages: SetStartPoint fills
' DrawPoint for every page, and DrawHeader and DrawValue draw from DrawPoint(DrawCount). Excel
' export runs on bgWorker, where OpenExcel makes one worksheet per table and SetValue writes the
' cells while reporting progress to dlgWait.
Option Explicit On

Imports System.Data.OleDb
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.ComponentModel

Public Class frmMain

#Region " 変数定義 "

    ''' <summary>
    ''' Starts with one slot so Load can store the designer grid dgvMain in it. AddTabGrid reads
    ''' that grid's size before it replaces the array with one new grid per table.
    ''' </summary>
    Friend DGVs(0) As DataGridView
    ''' <summary>
    ''' ExecSearch reads this after dlgSearch returns OK and uses it as the whole SQL command text.
    ''' An empty string means no search is run.
    ''' </summary>
    Friend SearchCommand As String = ""
    ''' <summary>
    ''' Table names in tab order. Each name is also the name of that table inside DS, so TN(n),
    ''' DGVs(n) and tab n always refer to the same table.
    ''' </summary>
    Friend TN() As String

    Private CN As OleDbConnection
    Private DA As OleDbDataAdapter
    Private DS As DataSet

    ''' <summary>
    ''' Set once SetCN opens CN, so SetCN and FormClosing close the connection only when it has been
    ''' opened.
    ''' </summary>
    Private flgOpenCN As Boolean = False

    ''' <summary>
    ''' One entry per table, True while that tab shows search results instead of the whole table.
    ''' </summary>
    Private flgSearched() As Boolean
    ''' <summary>
    ''' Starts True so that SelectedIndexChanged, raised while tabs are first built, does not index
    ''' flgSearched before it is allocated.
    ''' </summary>
    Private flgLoading As Boolean = True

    Private EX As Excel.Application
    Private WB As Excel.Workbook
    Private WS() As Excel.Worksheet

    ''' <summary>
    ''' Number of cell writes between two progress reports. InitdlgWait sets it and SetValue counts
    ''' against it.
    ''' </summary>
    Private a_Percentage As Integer = 0

    ''' <summary>
    ''' Per printed page, X holds the first column index and Y the first row index. DrawCount is the
    ''' index of the page being printed now.
    ''' </summary>
    Private DrawPoint(0) As Point
    Private DrawCount As Integer = 0

#End Region

#Region " メインフォームイベント "

    Private Sub Test()
        Dim FN As String = "D:\Visual Studio 2008\Projects\AccessLooker\Materials\Access_VBA基礎\Access_VBA基礎\練習ドリル_基礎解答\総合練習ドリル1_解答.mdb"
        DA.SelectCommand.Connection = CN

        Dim S() As String = GetTableName(FN)
        OpenInit(S, FN)
        AddTabGrid()
        OpenTable()

        ReDim flgSearched(TabCMain.TabCount - 1)

        grpOperate.Enabled = True
        btnExcel.Enabled = CheckExcelInstalled()
    End Sub
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            dlgOpen.Filter = "*.mdb(AccessFile)|*.mdb"
            dlgOpen.FileName = ""

            CN = New OleDbConnection
            ' The command text here is only a placeholder. Every query replaces CommandText before
            ' it calls Fill.
            DA = New Data.OleDb.OleDbDataAdapter("select * from tablename", CN)
            DS = New DataSet

            DGVs(0) = dgvMain

            flgLoading = False

        Catch ex As Exception

            WriteErrorLog(ex)

        End Try
    End Sub
    Private Sub frmMain_FormClosing(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Try

            If flgOpenCN Then
                CN.Close()
            End If
            CN.Dispose()
            DA.Dispose()
            DS.Dispose()

            WS = Nothing
            WB = Nothing
            EX = Nothing

        Catch ex As Exception

            WriteErrorLog(ex)

        End Try

    End Sub
    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click

        Try
            If dlgOpen.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Dim FN As String = dlgOpen.FileName
                OpenFile(FN)
            End If

        Catch ex As Exception
            WriteErrorLog(ex)

        End Try

    End Sub
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click

        Try
            Call ExecSearch()

        Catch ex As Exception

            WriteErrorLog(ex)

        End Try


    End Sub
    Private Sub TabCMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabCMain.SelectedIndexChanged
        Try
            Dim i As Integer = TabCMain.SelectedIndex

            ' While a file is loading the button text is left alone, because flgSearched may not
            ' yet match the number of tabs.
            If flgLoading Then

            ElseIf flgSearched(i) Then

                btnSearch.Text = "検索を" & vbNewLine & "解除する"

            Else
                btnSearch.Text = "データを" & vbNewLine & "検索する"

            End If


        Catch ex As Exception
            WriteErrorLog(ex)

        End Try
    End Sub
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click

        Try
            ' Resetting DrawCount makes the preview start from the first page even if an earlier
            ' job stopped partway.
            DrawCount = 0
            dlgPP.Document = PD
            dlgPP.ShowDialog()

        Catch ex As Exception
            WriteErrorLog(ex)

        End Try

    End Sub
    Private Sub PD_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PD.PrintPage

        Try
            ' SetStartPoint returns False when one column or one row is larger than the printable
            ' area by itself, so no page layout exists.
            Dim flgStart As Boolean = SetStartPoint(e)
            If Not flgStart Then
                Dim errMsg As String = "サイズが大きすぎるセルがあります！" & vbNewLine & _
                                        "印刷を中止します"
                MsgBox(errMsg, MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            DrawHeader(e)
            DrawValue(e)

            ' DrawPoint is recomputed for every page but comes out the same, so DrawCount walks it
            ' one page at a time. The last point ends the job, and the next job starts again from
            ' the first page.
            If DrawCount < DrawPoint.Length - 1 Then
                DrawCount += 1
                e.HasMorePages = True
            Else
                DrawCount = 0
            End If

        Catch ex As Exception

            WriteErrorLog(ex)

        End Try

    End Sub
    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click

        Try

            ' InitdlgWait runs first, so the bar and a_Percentage are reset before any progress
            ' can arrive.
            InitdlgWait()
            dlgWait.ShowDialog()

        Catch ex As Exception
            WriteErrorLog(ex)

        End Try

    End Sub
    Private Sub OpenExcel()
        Try

            Dim tableNum As Integer = TN.Length

            ' TN must already hold the tables of an open file. WS gets one slot per table.
            EX = New Excel.ApplicationClass
            WB = EX.Workbooks.Add
            ReDim WS(tableNum - 1)

            WB.Windows(1).WindowState = Excel.XlWindowState.xlMaximized

            ' Sheets are added only beyond three tables, tableNum − 3 of them, so five tables add
            ' two. WS(i) then takes the worksheet at 1-based position i + 1.
            If tableNum > 3 Then
                WB.Worksheets.Add(Count:=tableNum - 3)
            End If

            For i As Integer = 0 To tableNum - 1
                WS(i) = WB.Worksheets(i + 1)
            Next

        Catch ex As Exception

            WriteErrorLog(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Exceptions are written to the log here, so they do not reach
    ''' RunWorkerCompleted as e.Error.
    ''' </summary>
    Private Sub bgWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgWorker.DoWork
        Try

            OpenExcel()

            SetValue()

        Catch ex As Exception

            WriteErrorLog(ex)

        End Try

    End Sub
    Private Sub bgWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgWorker.ProgressChanged
        Try
            Dim bar As ProgressBar = dlgWait.PBar

            ' Each report moves the bar one step, whatever percentage is passed, and the bar stops
            ' at its Maximum. With a_Percentage near 1% of the cells, the export gives about 100
            ' reports.
            If bar.Value < bar.Maximum Then
                dlgWait.PBar.Value += 1

            End If

        Catch ex As Exception

            WriteErrorLog(ex)

        End Try

    End Sub
    Private Sub bgWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgWorker.RunWorkerCompleted

        Try
            dlgWait.Close()
            ' Excel is shown only once every sheet is filled. Closing dlgWait ends its modal
            ' ShowDialog (Mono leaves this window disabled when the dialog is only hidden).
            EX.Visible = True

        Catch ex As Exception

            WriteErrorLog(ex)

        End Try

    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click

        Try
            ' The help file AccessLooker.chm is looked up in the startup folder, with a trailing
            ' backslash added when the path lacks one.
            Dim FN As String = Application.StartupPath
            Dim p As New System.Diagnostics.Process

            If Not FN.EndsWith("\") Then
                FN = FN & "\"
            End If

            FN = FN & "AccessLooker.chm"

            p.StartInfo.FileName = FN

            p.Start()
            ' WaitForExit blocks the UI thread until the help viewer closes.
            p.WaitForExit()

        Catch ex As Exception

            WriteErrorLog(ex)

        End Try

    End Sub

#End Region

#Region " 開く処理 "

    Private Sub OpenFile(ByVal FN As String)
        ' The flag makes SelectedIndexChanged ignore tab changes while tabs are rebuilt, because
        ' flgSearched has not yet been resized to the new table count.
        ' The flag is reset in Finally, so a file that fails to open does not leave it set.
        flgLoading = True
        Try
            ' Split always returns at least one element. A first element that is empty means the
            ' file has no user tables.
            Dim S() As String = GetTableName(FN)

            If S(0) <> "" Then

                OpenInit(S, FN)
                AddTabGrid()
                OpenTable()

                ReDim flgSearched(TN.Length - 1)
                ' The Excel check runs only while the button is still disabled. Once it is
                ' enabled, later files skip the check.
                If Not btnExcel.Enabled Then
                    btnExcel.Enabled = CheckExcelInstalled()
                End If
                grpOperate.Enabled = True

            Else
                MsgBox("テーブルが存在しません！", MsgBoxStyle.Exclamation)

            End If
        Finally
            flgLoading = False
        End Try

    End Sub

    ''' <summary>
    ''' Toggles the selected tab between searched and unsearched. Only that tab's table in DS is
    ''' refilled.
    ''' </summary>
    Private Sub ExecSearch()
        Dim n As Integer = TabCMain.SelectedIndex

        If Not flgSearched(n) Then
            If dlgSearch.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If SearchCommand <> "" Then
                    ' The table is cleared first, because Fill adds to the rows already there.
                    ' Without the clear, the result rows would mix with the old rows.
                    DS.Tables(TN(n)).Clear()
                    DA.SelectCommand.CommandText = SearchCommand

                    Try
                        DA.Fill(DS, TN(n))

                        btnSearch.Text = "検索を" & vbNewLine & "解除する"

                        ' Opening another file stays blocked while any tab holds search results.
                        btnOpen.Enabled = False

                        flgSearched(n) = True

                    Catch ex As OleDbException
                        DS.Tables(TN(n)).Clear()
                        DA.SelectCommand.CommandText = "select * from [" & TN(n) & "];"
                        DA.Fill(DS, TN(n))
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                    End Try


                End If
            End If
        Else
            Dim msg As String = "検索を解除しますか？"
            If MsgBox(msg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "確認") = MsgBoxResult.Ok Then

                DS.Tables(TN(n)).Clear()
                DA.SelectCommand.CommandText = "select * from [" & TN(n) & "];"
                DA.Fill(DS, TN(n))

                btnSearch.Text = "データを" & vbNewLine & "検索する"

                flgSearched(n) = False

                ' Open is enabled again only when no other tab is still filtered.
                btnOpen.Enabled = Array.IndexOf(flgSearched, True) < 0
            End If
        End If
    End Sub
    Private Sub OpenInit(ByVal S() As String, ByVal FN As String)
        ' The connection string is built by appending the chosen path to the Jet 4.0 provider
        ' prefix.
        Dim newCS As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FN

        SetCN(newCS)
        DA.SelectCommand.Connection = CN

        ReDim TN(-1)
        ' TN now refers to the array S returned by GetTableName, so TN.Length equals the number of
        ' user tables.
        TN = S

    End Sub
    Private Sub SetCN(ByVal S As String)
        If S <> "" Then


            ' An earlier file's connection is closed before the string is changed, since the
            ' string of an open connection cannot be changed.
            If flgOpenCN Then CN.Close()

            CN.ConnectionString = S

            CN.Open()

            flgOpenCN = True

        End If

    End Sub
    ''' <summary>
    ''' Opens a separate, short-lived connection only to read the schema, so CN stays untouched
    ''' until OpenInit. The names come back in the order of the schema rows.
    ''' </summary>
    Private Function GetTableName(ByVal FN As String) As String()
        Dim c As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FN
        Dim ConAccess As New OleDbConnection(c)
        Dim dataT As DataTable
        Dim str As String = ""
        Dim item As String

        '現在のDBにあるテーブル一覧を取得
        ConAccess.Open()

        dataT = ConAccess.GetSchema("tables")


        'テーブル名を１つの文字列に
        For i As Integer = 0 To dataT.Rows.Count - 1

            item = dataT.Rows(i).Item("table_name").ToString

            ' Names that start with MSys are skipped, because those are Access's own system
            ' tables.
            If Not item Like "MSys*" Then
                If str <> "" Then str = str & ","
                str = str & item
            End If
        Next

        GetTableName = Split(str, ",")

        ConAccess.Close()
        ConAccess.Dispose()
    End Function
    Private Sub AddTabGrid()
        ' The size is read from the current first grid before DGVs is reallocated, and every new
        ' grid reuses it.
        Dim s As Size = DGVs(0).Size

        ReDim Me.DGVs(TN.Length - 1)

        ' Pages are disposed from the last one back to the first, so the indexes still to be
        ' visited do not shift as each page leaves the collection.
        For i As Integer = TabCMain.TabPages.Count - 1 To 0 Step -1
            TabCMain.TabPages(i).Dispose()
        Next

        For i As Integer = 0 To TN.Length - 1
            TabCMain.TabPages.Add(TN(i))
            DGVs(i) = New DataGridView()
            TabCMain.TabPages(i).Controls.Add(DGVs(i))

            With DGVs(i)
                .Size = s
                .Location = New System.Drawing.Point(3, 3)
                .Anchor = (AnchorStyles.Top Or _
                           AnchorStyles.Left Or _
                           AnchorStyles.Right Or _
                           AnchorStyles.Bottom)

                ' The grids are read-only with fixed row and column sizes. The printing and export
                ' code reads row heights and column widths straight from them.
                .ReadOnly = True
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .AllowUserToResizeRows = False
                .AllowUserToResizeColumns = False
            End With
        Next


    End Sub
    Private Sub OpenTable()
        Dim firstValue As String
        ' All tables from the previous file are removed before each name in TN is filled again.
        DS.Tables.Clear()
        For i As Integer = 0 To TN.Length - 1
            DA.SelectCommand.CommandText = "select * from [" & TN(i) & "]"
            DA.Fill(DS, TN(i))

            With DGVs(i)
                ' Mono binds a grid again when its handle is created, so the handle is made before
                ' binding, and the column auto-size is set only once the columns are bound.
                Dim hWnd As IntPtr = .Handle
                .DataSource = DS
                .DataMember = TN(i)
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

                For j As Integer = 0 To .ColumnCount - 1
                    ' The column format is guessed from the first row's value. Date columns get a
                    ' full date-time format and numeric columns align right. A table without rows
                    ' has only the new-row placeholder, whose value is Nothing and gives "".
                    firstValue = Convert.ToString(.Rows(0).Cells(j).Value)

                    If IsDate(firstValue) Then

                        .Columns(j).DefaultCellStyle.Format = "yyyy/MM/dd HH:mm:ss"

                    ElseIf IsNumeric(firstValue) Then

                        .Columns(j).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                    End If

                Next
            End With

        Next

    End Sub

#End Region

#Region " 印刷 "

    ''' <summary>
    ''' Draws the header text of the columns from DrawPoint(DrawCount).X onward that fit the
    ''' printable width, on one line at the top margin.
    ''' </summary>
    Private Sub DrawHeader(ByVal e As Printing.PrintPageEventArgs)


        Dim gra As Graphics = e.Graphics
        Dim currentTab As Integer = TabCMain.SelectedIndex
        Dim posY As Integer = 0
        ' The header band is the grid's column header height plus 20, the same value DrawValue and
        ' SetStartPoint use.
        Dim headerHeight As Integer = DGVs(currentTab).ColumnHeadersHeight + 20
        Dim usableArea As New Size

        With e.PageSettings
            usableArea.Width = .PaperSize.Width - (.Margins.Left + .Margins.Right)
            usableArea.Height = .PaperSize.Height - (.Margins.Top + .Margins.Bottom + headerHeight)
        End With

        Dim headerTop As Integer = e.PageSettings.Margins.Top
        Dim Offset As Integer = e.PageSettings.Margins.Left

        posY = headerTop
        Dim posX As Integer = 0
        For j As Integer = DrawPoint(DrawCount).X To DGVs(currentTab).ColumnCount - 1
            Dim width As Integer = DGVs(currentTab).Columns(j).Width

            ' Stops at the first column that would cross the right edge. That is the same column
            ' where SetStartPoint starts the next column band.
            If posX + width > usableArea.Width Then Exit For

            With DGVs(currentTab).Columns(j).HeaderCell
                Dim str As String = DGVs(currentTab).Columns(j).HeaderText
                Dim AdjustX As Integer = 0

                ' Centre and right alignment are shifted by CalcPositionX. Any other alignment is
                ' drawn at the column's left edge.
                If .InheritedStyle.Alignment = DataGridViewContentAlignment.MiddleCenter Then
                    AdjustX = mdlMyLibrary.CalcPositionX(width, str, gra, DGVs(currentTab).Font, "center")

                ElseIf .InheritedStyle.Alignment = DataGridViewContentAlignment.MiddleRight Then
                    AdjustX = mdlMyLibrary.CalcPositionX(width, str, gra, DGVs(currentTab).Font, "right")

                End If

                gra.DrawString(str, DGVs(currentTab).Font, Brushes.Black, posX + Offset + AdjustX, posY)
            End With

            posX += width

        Next
    End Sub
    ''' <summary>
    ''' Draws cell text for the current page, starting at row DrawPoint(DrawCount).Y and column
    ''' DrawPoint(DrawCount).X, just below the header band.
    ''' </summary>
    Private Sub DrawValue(ByVal e As Printing.PrintPageEventArgs)

        Dim gra As Graphics = e.Graphics
        Dim currentTab As Integer = TabCMain.SelectedIndex
        Dim posY As Integer = 0
        Dim headerHeight As Integer = DGVs(currentTab).ColumnHeadersHeight + 20
        Dim usableArea As New Size

        With e.PageSettings
            usableArea.Width = .PaperSize.Width - (.Margins.Left + .Margins.Right)
            ' The bottom limit here is the paper height minus the top margin only, because posY
            ' already includes the top margin and the header.
            usableArea.Height = .PaperSize.Height - (.Margins.Top)
        End With

        Dim headerTop As Integer = e.PageSettings.Margins.Top
        Dim Offset As Integer = e.PageSettings.Margins.Left

        posY = headerHeight + headerTop
        Dim posX As Integer = 0

        ' The loop ends at RowCount − 2 so the grid's new-row placeholder is not printed.
        For m As Integer = DrawPoint(DrawCount).Y To DGVs(currentTab).RowCount - 2
            Dim height As Integer

            ' A row that would pass the bottom is not drawn. SetStartPoint starts the next page
            ' with that row.
            height = DGVs(currentTab).Rows(m).Height
            If posY + height > usableArea.Height Then Exit For

            posX = 0
            For j As Integer = DrawPoint(DrawCount).X To DGVs(currentTab).ColumnCount - 1
                Dim width As Integer = DGVs(currentTab).Columns(j).Width

                If posX + width > usableArea.Width Then Exit For

                With DGVs(currentTab).Rows(m).Cells(j)
                    Dim str As String = .Value.ToString
                    Dim AdjustX As Integer = 0
                    If IsDate(str) AndAlso str.Length > 10 Then
                        ' Keeps only the first 10 characters of date text. This assumes the text
                        ' starts with a yyyy/MM/dd date. Shorter text that IsDate accepts, such as
                        ' 1.5, is printed as it is.
                        str = str.Substring(0, 10)
                    End If

                    If .InheritedStyle.Alignment = DataGridViewContentAlignment.MiddleCenter Then
                        AdjustX = mdlMyLibrary.CalcPositionX(width, str, gra, DGVs(currentTab).Font, "center")

                    ElseIf .InheritedStyle.Alignment = DataGridViewContentAlignment.MiddleRight Then
                        AdjustX = mdlMyLibrary.CalcPositionX(width, str, gra, DGVs(currentTab).Font, "right")

                    End If

                    gra.DrawString(str, DGVs(currentTab).Font, Brushes.Black, posX + Offset + AdjustX, posY)

                    posX += width
                End With

            Next
            posY += height
        Next

    End Sub
    ''' <summary>
    ''' Builds DrawPoint from the column widths and row heights of the selected grid. For example,
    ''' with widths 300, 300, 300 and a printable width of 700, the total reaches 900 at column 2,
    ''' so drawEnd becomes {0, 2} and j is 2. If the rows also break once at row r, i is 2.
    ''' DrawPoint then becomes (0,0), (2,0), (0,r), (2,r), with the row band in the outer loop, so
    ''' all column bands of one row band print first.
    ''' </summary>
    Private Function SetStartPoint(ByVal e As Printing.PrintPageEventArgs) As Boolean

        Dim currentTab As Integer = TabCMain.SelectedIndex
        Dim i, j As Integer

        Dim usableArea As New Size
        Dim total As Integer
        ' Element 0 of each array stays 0 and is the start of the first band. A new element is
        ' added with ReDim Preserve only when there are more breaks than slots.
        Dim drawEnd(9), drawEndRow(9) As Integer

        j = 1
        i = 1
        total = 0

        Dim headerHeight As Integer = DGVs(currentTab).ColumnHeadersHeight + 20

        With e.PageSettings
            usableArea.Width = .PaperSize.Width - (.Margins.Left + .Margins.Right)
            usableArea.Height = .PaperSize.Height - (.Margins.Top + .Margins.Bottom + headerHeight)
        End With

        'X,Yでそれぞれ印刷始点の幅をここで計算してスタートポイント設定
        With DGVs(currentTab)
            For m As Integer = 0 To .ColumnCount - 1
                Dim width As Integer = .Columns(m).Width

                ' A column as wide as the printable width or wider returns False, and PrintPage
                ' then stops the job.
                If width < usableArea.Width Then
                    total += width
                Else
                    Return False
                End If
                If total > usableArea.Width Then
                    If j > drawEnd.Length - 1 Then
                        ReDim Preserve drawEnd(j)
                    End If

                    drawEnd(j) = m
                    ' Column m opens the next band, so its width starts that band's total.
                    total = width
                    j += 1

                End If
            Next

            total = 0
            For m As Integer = 0 To .RowCount - 2
                Dim height As Integer = .Rows(m).Height

                If height < usableArea.Height Then
                    total += height

                Else
                    Return False

                End If

                If total > usableArea.Height Then

                    If i > drawEndRow.Length - 1 Then
                        ReDim Preserve drawEndRow(i)
                    End If

                    drawEndRow(i) = m
                    ' Row m opens the next page, so its height starts that page's total.
                    total = height
                    i += 1

                End If

            Next

            ' The page count is j column bands times i row bands, and total becomes the last index
            ' of DrawPoint.
            total = j * i - 1

            ' The array is reallocated only when the page count changes, so DrawCount keeps
            ' pointing into an array of the same length on every page.
            If DrawPoint.Length - 1 <> total Then
                ReDim DrawPoint(total)

            End If

            total = 0
            For rowBand As Integer = 0 To i - 1

                For colBand As Integer = 0 To j - 1

                    DrawPoint(total).X = drawEnd(colBand)

                    ' Page 0 always starts at row 0. Any other page takes the start row of its row
                    ' band.
                    If total = 0 Then
                        DrawPoint(0).Y = 0
                    Else
                        DrawPoint(total).Y = drawEndRow(rowBand)
                    End If
                    total += 1
                Next
            Next
        End With

        Return True
    End Function

#End Region

#Region " Excel出力 "

#Region " プログレスバー管理 "

    ''' <summary>
    ''' Counts every cell of every grid, including the new-row placeholder, and sets a_Percentage to
    ''' about one hundredth of that count.
    ''' </summary>
    Private Sub InitdlgWait()

        Dim tableNum As Integer = TN.Length - 1
        Dim t As Integer = 0

        For i As Integer = 0 To tableNum
            t += DGVs(i).ColumnCount * DGVs(i).RowCount
        Next

        ' The result is narrowed to Integer by rounding. For 250 cells, 2.5 + 0.9 = 3.4 gives 3.
        ' For 0 cells, 0.9 gives 1, so a_Percentage is at least 1.
        a_Percentage = ((t / 100) + 0.9)

        dlgWait.PBar.Value = 0

    End Sub

#End Region

    ''' <summary>
    ''' For each table, builds a jagged array values: row 0 holds the headers, row 1 is blank, and
    ''' rows 2 onward hold the data. This is rowNum + 1 rows in all, because the placeholder row is
    ''' left out.
    ''' </summary>
    Private Sub SetValue()
        Dim tableNum As Integer = TN.Length - 1

        For tableCnt As Integer = 0 To tableNum
            Dim rowNum As Integer = DGVs(tableCnt).RowCount
            Dim colNum As Integer = DGVs(tableCnt).ColumnCount
            Dim s(1)() As String
            Dim p As Integer = 0
            ReDim s(0)(colNum - 1)
            ReDim s(1)(colNum - 1)

            Dim values(rowNum)() As Object
            Dim hStr As String

            For colCnt As Integer = 0 To colNum - 1
                hStr = DGVs(tableCnt).Columns(colCnt).HeaderText
                s(0)(colCnt) = hStr
                s(1)(colCnt) = ""
            Next

            values(0) = s(0)
            values(1) = s(1)

#Region " データグリッドビューからデータを取得する "
            For row As Integer = 0 To rowNum - 2
                Dim newStr(colNum - 1) As String
                For colCnt As Integer = 0 To colNum - 1
                    ' Every value is written as text, and ToString turns a DBNull cell into an
                    ' empty string.
                    newStr(colCnt) = DGVs(tableCnt).Rows(row).Cells(colCnt).Value.ToString
                Next
                values(row + 2) = newStr
            Next
#End Region

#Region " 書き込み "
            ' Each cell is written with its own Range call. Every a_Percentage writes raise one
            ' progress report, and the counter p restarts for each table.
            For row As Integer = 1 To values.Length
                For col As Integer = 1 To values(0).Length
                    Dim tuika As Excel.Range = WS(tableCnt).Cells(row, col)

                    tuika.Value = values(row - 1)(col - 1)

                    p += 1
                    If p >= a_Percentage Then
                        Me.bgWorker.ReportProgress(1)
                        p = 0

                    End If

                Next
            Next
#End Region

            ' Each sheet is renamed after its table once all of its cells are written.
            WS(tableCnt).Name = TN(tableCnt)

        Next
    End Sub
    Private Function CheckExcelInstalled() As Boolean

        CheckExcelInstalled = False

        ' Excel counts as installed when the ProgID excel.application is registered. Excel is not
        ' started here.
        If Type.GetTypeFromProgID("excel.application") IsNot Nothing Then
            CheckExcelInstalled = True
        End If

    End Function

#End Region

End Class
