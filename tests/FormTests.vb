Public Class FormTests

    <Fact>
    Public Sub MainFormStartsWithOperationsDisabled()
        Ui.Run(Sub()
                   Dim f As frmMain = Global.AccessLooker.My.MyProject.Forms.frmMain
                   f.Show()
                   Application.DoEvents()

                   Assert.Equal("AccessLooker", f.Text)
                   Assert.False(f.grpOperate.Enabled)
                   Assert.False(f.btnExcel.Enabled)
               End Sub)
    End Sub

End Class
