' テストの補助: プログラムと同じく UI スレッドの既定インスタンス（My.Forms）でフォームを動かし、
' モーダルダイアログ（MsgBox も含む）に順に答えます。
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Ui

    ''' <summary>開いた MsgBox の文（開いた順）。</summary>
    Public ReadOnly Messages As New List(Of String)

    Private ReadOnly Answers As New Queue(Of Action(Of Form))
    Private ReadOnly Handled As New List(Of Form)

    ''' <summary>
    ''' 新しい STA スレッドで body を実行し、その中で起きた例外（Assert の失敗も）を投げ直します。
    ''' 既定インスタンスはスレッドごとなので、テストごとに新しい frmMain で始まります。
    ''' </summary>
    Public Sub Run(ByVal body As Action)
        Dim err As Exception = Nothing
        Dim t As New Threading.Thread(Sub()
                                         Dim timer As New Timer With {.Interval = 50}
                                         AddHandler timer.Tick, AddressOf AnswerDialog
                                         timer.Start()
                                         Try
                                             body()
                                         Catch ex As Exception
                                             err = ex
                                         Finally
                                             timer.Dispose()
                                             For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                 f.Dispose()
                                             Next
                                         End Try
                                     End Sub)
        Messages.Clear()
        Answers.Clear()
        Handled.Clear()
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        t.Join()
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>次に開くモーダルダイアログに、開いた順に answers で答えます。</summary>
    Public Sub Answer(ByVal ParamArray answers() As Action(Of Form))
        For Each a As Action(Of Form) In answers
            Ui.Answers.Enqueue(a)
        Next
    End Sub

    ''' <summary>ダイアログの、DialogResult が result のボタンを押す答え。</summary>
    Public Function Press(ByVal result As DialogResult) As Action(Of Form)
        Return Sub(f) f.Controls.OfType(Of Button).First(Function(b) b.DialogResult = result).PerformClick()
    End Function

    Private Sub AnswerDialog(ByVal sender As Object, ByVal e As EventArgs)
        Handled.RemoveAll(Function(f) Not f.Visible)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal AndAlso f.Visible AndAlso Not Handled.Contains(f) AndAlso Answers.Count > 0 Then
                Handled.Add(f)
                Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                If text IsNot Nothing Then Messages.Add(text.GetValue(f))
                ' 答えは Tick の外で実行します（答えが開く次のダイアログにもこのタイマーが届くように）。
                f.BeginInvoke(Answers.Dequeue(), f)
            End If
        Next
    End Sub

    ''' <summary>フォームの Private メソッドを呼びます（ダイアログの後ろの処理を直接呼ぶとき）。</summary>
    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    Public Function DataFile(ByVal name As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

End Module
