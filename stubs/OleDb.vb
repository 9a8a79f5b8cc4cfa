' Jet OLE DB プロバイダー（Microsoft.Jet.OLEDB.4.0）の代役（スタブ）: Mono の System.Data.OleDb は
' 実装されていないため、frmMain が呼ぶメンバーだけを持ち、Access ファイルの読み出しは
' Debian の mdbtools（mdb-ver, mdb-tables, mdb-schema, mdb-export）に任せます。
' Fill はこのプログラムが送る SQL（select * from T [where ...]）だけを解釈します。
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.FileIO

Namespace Global.System.Data.OleDb

    Public Class OleDbException
        Inherits Common.DbException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

    Public Class OleDbConnection
        Implements IDisposable

        Public Property ConnectionString() As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ''' <summary>接続文字列の Data Source（Access ファイルのパス）。</summary>
        Friend ReadOnly Property DataSource() As String
            Get
                Return Regex.Match(ConnectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim
            End Get
        End Property

        Public Sub Open()
            If Not IO.File.Exists(DataSource) Then
                Throw New OleDbException("ファイル '" & DataSource & "' が見つかりません。")
            End If
            ' mdb-ver が版を読めないファイルは Access ファイルではありません。
            RunTool("mdb-ver", DataSource)
        End Sub

        ''' <summary>
        ''' Close and Dispose do nothing here, unlike the real OleDbConnection, which closes its
        ''' open connection; each mdbtools call in RunTool starts and ends its own process, so
        ''' nothing stays open between calls.
        ''' </summary>
        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>"tables": システムテーブル（MSys*）も含めた、ファイルの全テーブル。</summary>
        Public Function GetSchema(ByVal collectionName As String) As DataTable
            ' Any collection name gives the table list here, with only TABLE_NAME and TABLE_TYPE,
            ' whereas the real GetSchema returns a different collection for each name and its
            ' Tables collection also has catalog, schema, description and date columns.
            Dim dt As New DataTable(collectionName)

            dt.Columns.Add("TABLE_NAME")
            dt.Columns.Add("TABLE_TYPE")
            For Each name As String In RunTool("mdb-tables", "-1", "-S", DataSource).Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                dt.Rows.Add(name, If(name Like "MSys*", "SYSTEM TABLE", "TABLE"))
            Next
            Return dt
        End Function

        ''' <summary>mdbtools のコマンドを実行して標準出力を返します。失敗すると OleDbException です。</summary>
        Friend Shared Function RunTool(ByVal tool As String, ByVal ParamArray args() As String) As String
            Dim quoted() As String = Array.ConvertAll(args, Function(a) """" & a.Replace("\", "\\").Replace("""", "\""") & """")
            Dim psi As New Diagnostics.ProcessStartInfo(tool, String.Join(" ", quoted))

            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            psi.RedirectStandardError = True
            psi.StandardOutputEncoding = Text.Encoding.UTF8
            psi.StandardErrorEncoding = Text.Encoding.UTF8
            Using p As Diagnostics.Process = Diagnostics.Process.Start(psi)
                Dim errorText As Threading.Tasks.Task(Of String) = p.StandardError.ReadToEndAsync()
                Dim output As String = p.StandardOutput.ReadToEnd()

                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New OleDbException(errorText.Result.Trim)
                Return output
            End Using
        End Function

    End Class

    Public Class OleDbCommand
        Public Property Connection() As OleDbConnection
        Public Property CommandText() As String
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Private Const DateFormat As String = "%Y/%m/%d %H:%M:%S"

        Public Property SelectCommand() As OleDbCommand

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand With {.CommandText = selectCommandText, .Connection = selectConnection}
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>
        ''' select * from T / select * from [T]（末尾の ; は任意）と、dlgSearch が作る where 付きの文を
        ''' 実行し、行を dataSet.Tables(srcTable) に追加します（無ければ列ごと作ります）。
        ''' where 句は DataTable.Select の式としてそのまま使います。
        ''' </summary>
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim m As Match = Regex.Match(SelectCommand.CommandText.Trim, _
                                         "^select\s+\*\s+from\s+(?:\[([^\]]+)\]|([^\s\[\];]+))(?:\s+where\s+(.+?))?\s*;?$", _
                                         RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then
                Throw New OleDbException("SQL ステートメントの構文エラーです: " & SelectCommand.CommandText)
            End If

            Dim source As DataTable = ReadTable(SelectCommand.Connection.DataSource, m.Groups(1).Value & m.Groups(2).Value)
            Dim rows() As DataRow
            Try
                ' The where text is evaluated by DataTable.Select, not by the Jet engine, so its
                ' syntax and error messages are those of DataColumn expressions; with no where
                ' clause the filter is empty and Select returns every row.
                rows = source.Select(m.Groups(3).Value)
            Catch ex As InvalidExpressionException
                Throw New OleDbException(ex.Message)
            End Try

            Dim target As DataTable = dataSet.Tables(srcTable)
            If target Is Nothing Then
                target = source.Clone()
                target.TableName = srcTable
                dataSet.Tables.Add(target)
            End If

            target.BeginLoadData()
            For Each row As DataRow In rows
                target.LoadDataRow(row.ItemArray, True)
            Next
            If rows.Length > 0 Then
                ' Mono の DataGridView は、バインド済みの表を Clear して読み込み直すと、CurrencyManager が
                ' 行より先に新規行の位置へ移り、1 行少なく（または 0 行）表示します。列名を一度変えて
                ' 戻すと、行が揃った後でバインドされた全てのビューが作り直されます。
                Dim name As String = target.Columns(0).ColumnName
                target.Columns(0).ColumnName = Guid.NewGuid().ToString()
                target.Columns(0).ColumnName = name
            End If
            target.EndLoadData()

            Return rows.Length
        End Function

        ''' <summary>mdb-schema の型と mdb-export の行から、Jet と同じ型の列を持つ表を作ります。</summary>
        Private Shared Function ReadTable(ByVal file As String, ByVal tableName As String) As DataTable
            Dim dt As New DataTable(tableName)
            Dim types As New Dictionary(Of String, System.Type)
            Dim schema As String = OleDbConnection.RunTool("mdb-schema", "-T", tableName, file)

            For Each col As Match In Regex.Matches(schema, "^\s*\[(.+)\]\s+(Long Integer|\w+)", RegexOptions.Multiline)
                types(col.Groups(1).Value) = JetType(col.Groups(2).Value)
            Next

            Dim csv As String = OleDbConnection.RunTool("mdb-export", "-D", DateFormat, "-T", DateFormat, file, tableName)
            Using parser As New TextFieldParser(New IO.StringReader(csv))
                parser.SetDelimiters(",")
                parser.HasFieldsEnclosedInQuotes = True
                parser.TrimWhiteSpace = False

                For Each name As String In parser.ReadFields()
                    dt.Columns.Add(name, types(name))
                Next
                While Not parser.EndOfData
                    Dim fields() As String = parser.ReadFields()
                    Dim values(fields.Length - 1) As Object
                    For i As Integer = 0 To fields.Length - 1
                        values(i) = ToValue(fields(i), dt.Columns(i).DataType)
                    Next
                    dt.Rows.Add(values)
                End While
            End Using

            Return dt
        End Function

        Private Shared Function JetType(ByVal name As String) As System.Type
            Select Case name
                Case "Long Integer" : Return GetType(Integer)
                Case "Integer" : Return GetType(Short)
                Case "Byte" : Return GetType(Byte)
                Case "Single" : Return GetType(Single)
                Case "Double" : Return GetType(Double)
                Case "Currency", "Numeric" : Return GetType(Decimal)
                Case "DateTime" : Return GetType(Date)
                Case "Boolean" : Return GetType(Boolean)
                Case Else : Return GetType(String)
            End Select
        End Function

        ''' <summary>mdb-export の 1 項目を列の型の値にします。空の項目は DBNull です。</summary>
        Private Shared Function ToValue(ByVal field As String, ByVal type As System.Type) As Object
            If field = "" Then Return DBNull.Value
            If type Is GetType(Date) Then Return Date.ParseExact(field, "yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)
            If type Is GetType(Boolean) Then Return field <> "0"
            Return Convert.ChangeType(field, type, CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
