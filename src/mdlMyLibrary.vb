''' <summary>
''' Computes where aligned text starts in a column and appends exceptions to ErrorLog.txt beside the
''' program. CalcPositionX measures the string with the given Graphics and font: in a column 100
''' wide, text 40 wide starts at 30 for "center", 60 for "right" and 0 for any other value. Each log
''' entry is a timestamp line, ex.ToString, then a blank line.
''' </summary>
Module mdlMyLibrary

    ''' <summary>
    ''' 幅 width の列の中で、文字列 str を中央揃え（"center"）または右揃え（"right"）で
    ''' 描くときの、列の左端からの X 方向のずれを返します。
    ''' </summary>
    Public Function CalcPositionX(ByVal width As Integer, ByVal str As String, ByVal gra As Graphics, _
                                  ByVal font As Font, ByVal align As String) As Integer
        Dim strWidth As Single = gra.MeasureString(str, font).Width

        Select Case align
            Case "center"
                Return CInt((width - strWidth) / 2)
            Case "right"
                Return CInt(width - strWidth)
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' 例外の日時・型・メッセージ・スタックトレースを、プログラムと同じフォルダの
    ''' ErrorLog.txt に追記します。
    ''' </summary>
    Public Sub WriteErrorLog(ByVal ex As Exception)
        Dim FN As String = IO.Path.Combine(Application.StartupPath, "ErrorLog.txt")

        IO.File.AppendAllText(FN, Now.ToString("yyyy/MM/dd HH:mm:ss") & vbNewLine & _
                              ex.ToString & vbNewLine & vbNewLine)
    End Sub

End Module
