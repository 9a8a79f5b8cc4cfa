Public Class FormTests

    <Fact>
    Public Sub MainFormStartsWithOperationsDisabled()
        Ui.Run(Sub()
                   Dim f As frmMain = Ui.MainForm()

                   Assert.Equal("AccessLooker", f.Text)
                   Assert.False(f.grpOperate.Enabled)
                   Assert.False(f.btnExcel.Enabled)
               End Sub)
    End Sub

End Class
