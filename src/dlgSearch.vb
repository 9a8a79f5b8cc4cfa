''' <summary>
''' Builds a SQL select query from user-entered column filters for the table shown on frmMain's
''' selected tab. Each time the dialog becomes visible, it rebuilds one header label and one text
''' box per column of that tab's grid. On OK, CreateSearchCommand turns the non-empty boxes into
''' AND-joined conditions and stores the query in frmMain.SearchCommand. txtData and lblData are
''' indexed by column position, so box i, label i and grid column i must describe the same column.
''' The dialog is hidden rather than closed, so one instance is reused across searches.
''' </summary>
Public Class dlgSearch

#Region " 変数定義 "
    'TextBoxコントロール
    Dim txtData() As TextBox
    'Labelコントロール
    Dim lblData() As Label
#End Region

#Region " イベント（Buttonクリック）処理 "
    ''' <summary>
    ''' CreateSearchCommand returns an empty string when the user declines the confirmation or fills
    ''' no box; VB treats that as equal to Nothing, so the dialog stays open.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles OK_Button.Click

        Dim CMD As String
        '検索コマンド作成
        CMD = CreateSearchCommand()
        'キャンセル以外
        If CMD <> Nothing Then
            frmMain.SearchCommand = CMD
            With Me
                .DialogResult = Windows.Forms.DialogResult.OK
                .Hide()
            End With
        End If

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) Handles Cancel_Button.Click

        With Me
            .DialogResult = Windows.Forms.DialogResult.Cancel
            .Hide()
        End With

    End Sub
#End Region

#Region " Textboxと項目名をパネルに追加 "
    ''' <summary>
    ''' LastIndex is the highest index, so LastIndex + 1 label/box pairs are created; existing pairs
    ''' are discarded first.
    ''' </summary>
    Private Sub Add_TextBox_and_Label(ByVal LastIndex As Integer)
        Dim Incrmnt As Integer
        Dim i As Integer

        '古いコントロールはClearで外すだけではハンドルが残るため、先に破棄
        Do While Me.pnlData.Controls.Count > 0
            ' Disposing a child also removes it from pnlData.Controls, so index 0 is always the
            ' next remaining control and the loop ends at zero.
            Me.pnlData.Controls(0).Dispose()
        Loop
        Me.pnlData.Controls.Clear()
        '配列を追加数で初期化
        ReDim Me.txtData(LastIndex)
        ReDim Me.lblData(LastIndex)

        For i = 0 To LastIndex
            '項目名Labelオブジェクト
            Me.lblData(i) = New Label()
            '新規に作成したコントロールを追加
            Me.pnlData.Controls.Add(Me.lblData(i))
            Incrmnt = 0
            ' Only the last label is one pixel wider, e.g. three columns give widths 99, 99, 100
            ' at x = 3, 102, 201.
            If i = LastIndex Then
                Incrmnt = 1
            End If
            With Me.lblData(i)
                .AutoSize = False
                .Size = New Size(99 + Incrmnt, 19)
                .BackColor = Color.FromArgb(224, 224, 224)
                ' Labels sit at y = 10 with height 19, so the text box at y = 29 starts directly
                ' below its label in the same 99-pixel column slot.
                .Location = New Point(99 * i + 3, 10)
                .TextAlign = ContentAlignment.MiddleCenter
                .BorderStyle = BorderStyle.Fixed3D
            End With

            'テキストボックス
            Me.txtData(i) = New TextBox()
            '新規に作成したコントロールを追加
            Me.pnlData.Controls.Add(Me.txtData(i))
            Me.txtData(i).Location = New Point(99 * i + 3, 29)
        Next

    End Sub
#End Region

#Region " 検索コマンド作成 "
    ''' <summary>
    ''' Example: a String column Name with O'Neil and an Integer column Age with 30 give select *
    ''' from [T] where [Name] like '%O''Neil%' and [Age]=30; where T is frmMain.TN of the tab.
    ''' </summary>
    Private Function CreateSearchCommand() As String

        Dim CMD As String
        Dim Flag As Boolean
        Dim TabIndex As Integer
        Dim i As Integer
        Dim txt As String
        Dim isText As Boolean

        TabIndex = frmMain.TabCMain.SelectedIndex
        'コマンド作成
        CMD = "select * from [" & frmMain.TN(TabIndex) & "] where "
        '確認
        If MsgBox("この条件で検索しますか？", MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "確認") = MsgBoxResult.Ok Then
            '１項目以上指定されているか
            Flag = False
            For i = 0 To Me.txtData.Length - 1
                txt = Me.txtData(i).Text
                If txt <> "" Then
                    '文字の列は、数値や日付に見える値でもlikeで検索
                    isText = frmMain.DGVs(TabIndex).Columns(i).ValueType Is GetType(String)
                    ' Dates in non-string columns get # delimiters, and numbers stay bare;
                    ' everything else, including any value in a string column, becomes a quoted
                    ' like pattern.
                    If IsDate(txt) AndAlso Not isText Then
                        txt = "#" & txt & "#"
                    Else
                        If Not IsNumeric(txt) OrElse isText Then
                            txt = "'%" & txt.Replace("'", "''") & "%'"
                        End If
                    End If
                    '２つ目以降のAND
                    If Flag Then
                        CMD = CMD & " and "
                    End If
                    '項目名
                    CMD = CMD & "[" & lblData(i).Text & "]"
                    ' Only the like branch produces a leading quote, so the first character picks
                    ' the operator; txt is never empty here.
                    If txt.Substring(0, 1) = "'" Then
                        CMD = CMD & " like "
                    Else
                        CMD = CMD & "="
                    End If
                    '検索値
                    CMD = CMD & txt
                    Flag = True
                End If
            Next
            '１項目以上指定済か
            If Not CMD.EndsWith("where ") Then
                CMD = CMD & ";"
            Else
                MsgBox("検索条件を指定して下さい!", MsgBoxStyle.Exclamation, "警告")
                CMD = ""
            End If
        Else
            CMD = ""
        End If

        Return CMD

    End Function
#End Region

#Region " イベント（フォーム表示）処理 "
    ''' <summary>
    ''' Shown is raised only on the form's first display, while VisibleChanged runs on every show.
    ''' </summary>
    Private Sub dlgSearch_Shown(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles Me.Shown
        'フォームが最前面に表示されたら、１番目のTextBoxオブジェクトをフォーカス対象にする
        Me.txtData(0).Focus()

    End Sub

    Private Sub dlgSearch_VisibleChanged(ByVal sender As Object, _
                                         ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Dim TabIndex As Integer
        Dim ColCount As Integer
        Dim i As Integer
        Dim Txt As String

        ' VisibleChanged also fires on Hide, so the controls are rebuilt only when the dialog
        ' appears.
        If Me.Visible Then
            '現在、ViewされているTabページ
            TabIndex = frmMain.TabCMain.SelectedIndex
            '列数
            ColCount = frmMain.DGVs(TabIndex).ColumnCount
            'Textbox,Label追加
            Add_TextBox_and_Label(ColCount - 1)
            For i = 0 To ColCount - 1
                'ヘッダー抽出
                Txt = frmMain.DGVs(TabIndex).Columns(i).HeaderText
                'Labelに設定
                lblData(i).Text = Txt
            Next
        End If

    End Sub
#End Region

End Class
