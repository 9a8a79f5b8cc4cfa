''' <summary>
''' Checks that a fresh frmMain, before any file is opened, is titled AccessLooker with grpOperate
''' and btnExcel disabled, and that AccessLooker.chm beside the assembly starts with ITSF, the
''' compiled help file signature.
''' </summary>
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

    <Fact>
    Public Sub CompiledHelpFileSitsBesideTheProgram()
        Dim folder As String = IO.Path.GetDirectoryName(New Uri(GetType(frmMain).Assembly.CodeBase).LocalPath)
        Dim help As Byte() = IO.File.ReadAllBytes(IO.Path.Combine(folder, "AccessLooker.chm"))

        Assert.Equal("ITSF", Text.Encoding.ASCII.GetString(help, 0, 4))
    End Sub

End Class
