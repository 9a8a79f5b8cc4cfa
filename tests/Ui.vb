' テストの補助: プログラムと同じく UI スレッドの既定インスタンス（My.Forms）でフォームを動かし、
' モーダルダイアログ（MsgBox も含む）に順に答えます。
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Ui

    ''' <summary>開いた MsgBox の文（開いた順）。</summary>
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>
    ''' Answers are taken in order, one per modal form seen newly visible; a form that opens while
    ''' the queue is empty is left to close itself.
    ''' </summary>
    Private ReadOnly Answers As New Queue(Of Action(Of Form))
    ''' <summary>
    ''' Forms already seen while visible, so the 50 ms timer neither records nor answers the same
    ''' dialog twice.
    ''' </summary>
    Private ReadOnly Handled As New List(Of Form)

    ''' <summary>テストを順に実行する、ただ一つの UI スレッド（STA）への仕事。</summary>
    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    Private UiError As Exception
    ''' <summary>
    ''' Started on first use of the module; this one thread runs every test in turn.
    ''' </summary>
    Private ReadOnly UiThread As Threading.Thread = StartUiThread()

    Private Function StartUiThread() As Threading.Thread
        Dim t As New Threading.Thread(Sub()
                                         Try
                                             ' Application.Run と同じく、BackgroundWorker の通知が UI スレッドに届くように。
                                             ' （Mono の WindowsFormsSynchronizationContext は最初に作ったスレッドに届けます。）
                                             Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                             ' This Windows Forms timer ticks only while the
                                             ' thread pumps messages, as ShowDialog or DoEvents
                                             ' inside a job does, so dialogs are answered while
                                             ' the job is blocked in them.
                                             Dim timer As New Timer With {.Interval = 50}
                                             AddHandler timer.Tick, AddressOf AnswerDialog
                                             timer.Start()
                                             For Each job As Action In Work.GetConsumingEnumerable()
                                                 job()
                                             Next
                                         Catch ex As Exception
                                             ' X サーバーに繋がらないときなど。
                                             UiError = ex
                                         End Try
                                     End Sub)
        t.SetApartmentState(Threading.ApartmentState.STA)
        ' A background thread does not keep the test process alive while it waits for work.
        t.IsBackground = True
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' UI スレッドで body を実行し、その中で起きた例外（Assert の失敗も）を投げ直します。
    ''' 終わると既定インスタンスを捨てるので、テストごとに新しい frmMain で始まります。
    ''' </summary>
    Public Sub Run(ByVal body As Action)
        Dim err As Exception = Nothing
        Dim done As New Threading.ManualResetEventSlim
        ' Clearing from the caller's thread is possible because the previous job has finished and
        ' the UI thread sits in GetConsumingEnumerable, where no timer ticks run.
        Messages.Clear()
        Answers.Clear()
        Handled.Clear()
        Work.Add(Sub()
                     Try
                         body()
                     Catch ex As Exception
                         err = ex
                     Finally
                         With Global.AccessLooker.My.MyProject.Forms
                             .frmMain = Nothing
                             .dlgSearch = Nothing
                             .dlgWait = Nothing
                         End With
                         ' Set in Finally so the waiting caller is released even when body throws.
                         done.Set()
                     End Try
                 End Sub)
        Dim limit As Date = Now.AddMinutes(1)
        ' Polling in 100 ms steps lets a dead UI thread or an unanswered modal form fail the test
        ' within a minute instead of hanging it.
        While Not done.Wait(100)
            If Not UiThread.IsAlive Then Throw New InvalidOperationException("UI スレッドが止まりました", UiError)
            If Now > limit Then Throw New TimeoutException("フォームが閉じません（モーダルのまま）")
        End While
        ' ExceptionDispatchInfo keeps the UI thread's stack trace, so a failed Assert points at
        ' the test line.
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>次に開くモーダルダイアログに、開いた順に answers で答えます。</summary>
    Public Sub Answer(ByVal ParamArray answers() As Action(Of Form))
        For Each a As Action(Of Form) In answers
            Ui.Answers.Enqueue(a)
        Next
    End Sub

    ''' <summary>ダイアログを result で閉じる答え（MsgBox の OK、キャンセルなど）。</summary>
    Public Function Press(ByVal result As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = result
    End Function

    ''' <summary>dlgSearch の項目（名前, 値, 名前, 値, ...）に値を入れて OK を押す答え。</summary>
    Public Function Search(ByVal ParamArray criteria() As String) As Action(Of Form)
        Return Sub(f)
                   Dim items As Control.ControlCollection = CType(f, dlgSearch).pnlData.Controls
                   For i As Integer = 0 To criteria.Length - 1 Step 2
                       Dim name As String = criteria(i)
                       ' Each value goes into the control that follows its label in
                       ' pnlData.Controls; a name with no label makes First throw, and an odd
                       ' number of criteria fails at i + 1.
                       Dim label As Label = items.OfType(Of Label).First(Function(l) l.Text = name)
                       items(items.IndexOf(label) + 1).Text = criteria(i + 1)
                   Next
                   CType(f, dlgSearch).OK_Button.PerformClick()
               End Sub
    End Function

    Private Sub AnswerDialog(ByVal sender As Object, ByVal e As EventArgs)
        ' Copied because answering can open or close forms while the list is walked.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal AndAlso f.Visible AndAlso Not Handled.Contains(f) Then
                Handled.Add(f)
                ' 隠れたら忘れます（dlgSearch のように、次のタイマーまでにまた開くフォームにも答えるように）。
                AddHandler f.VisibleChanged, AddressOf Forget
                ' A form whose type has a private msgbox_text field is taken as a message box and
                ' its text recorded; for other forms the lookup gives Nothing.
                Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If text IsNot Nothing Then Messages.Add(text.GetValue(f))
                ' 答えは Tick の外で実行します（答えが開く次のダイアログにもこのタイマーが届くように）。
                ' 答えの無いダイアログ（dlgWait など）は、自分で閉じるのを待ちます。
                If Answers.Count > 0 Then f.BeginInvoke(Answers.Dequeue(), f)
            End If
        Next
    End Sub

    Private Sub Forget(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As Form = sender
        If Not f.Visible Then
            Handled.Remove(f)
            ' Removing the handler stops duplicates piling up; a later tick adds it back if the
            ' form is shown again.
            RemoveHandler f.VisibleChanged, AddressOf Forget
        End If
    End Sub

    ''' <summary>
    ''' 既定インスタンスの frmMain を、My.Application と同じように作って表示し、
    ''' file があれば開きます。
    ''' </summary>
    Public Function MainForm(Optional ByVal file As String = Nothing) As frmMain
        ' Run set this default instance to Nothing after the previous test, so reading it here
        ' creates a fresh form.
        Dim f As frmMain = Global.AccessLooker.My.MyProject.Forms.frmMain
        f.Show()
        Application.DoEvents()
        If file IsNot Nothing Then Open(f, file)
        Return f
    End Function

    ''' <summary>ファイルを開くダイアログの後ろの処理（OpenFile）で tests/data のファイルを開きます。</summary>
    Public Sub Open(ByVal f As frmMain, ByVal name As String)
        Dim openFile As MethodInfo = GetType(frmMain).GetMethod("OpenFile", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' OpenFile is private and invoked by reflection, skipping the open-file dialog.
        openFile.Invoke(f, {IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)})
        Application.DoEvents()
    End Sub

    ''' <summary>プレビューの印刷ボタンと同じく PD で印刷し、ページの画像を返します。</summary>
    Public Function Print(ByVal f As frmMain) As Printing.PreviewPageInfo()
        ' PreviewPrintController renders pages to images instead of a printer; GetPreviewPageInfo
        ' returns them once Print finishes.
        Dim controller As New Printing.PreviewPrintController
        f.PD.PrintController = controller
        f.PD.Print()
        Return controller.GetPreviewPageInfo()
    End Function

    ''' <summary>グリッドに表示されたデータ行（新規行を除く）の col 列の値。</summary>
    Public Function Column(ByVal grid As DataGridView, ByVal col As Integer) As Object()
        Return grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells(col).Value).ToArray()
    End Function

End Module
