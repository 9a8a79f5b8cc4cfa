''' <summary>
''' Starts frmMain.bgWorker's background work as soon as the form loads.
''' </summary>
Public Class dlgWait

    Private Sub dlgWait_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '別スレッドでサブルーチン実行
        frmMain.bgWorker.RunWorkerAsync()
    End Sub

End Class
