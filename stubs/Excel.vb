' Excel の代役（スタブ）: Windows 以外では Microsoft Excel（ホストプログラム）が無いため、
' frmMain が呼ぶメンバーだけを持つ代役です。Visible を True にすると、
' ブックの各シートの名前とセルを標準出力に書き出します（1 行 1 行、タブ区切り）。
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Excel

    Public Enum XlWindowState
        xlMaximized
    End Enum

    Public Class Application

        Private ReadOnly m_Workbooks As New Workbooks

        Public ReadOnly Property Workbooks() As Workbooks
            Get
                Return m_Workbooks
            End Get
        End Property

        ''' <summary>True にすると、ブックを標準出力に書き出します。</summary>
        Public WriteOnly Property Visible() As Boolean
            Set(ByVal value As Boolean)
                If value Then
                    For Each book As Workbook In m_Workbooks.Items
                        book.WriteTo(Console.Out)
                    Next
                    Console.Out.Flush()
                End If
            End Set
        End Property

    End Class

    <ProgId("Excel.Application")> _
    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks

        Friend ReadOnly Items As New List(Of Workbook)

        Public Function Add() As Workbook
            Dim book As New Workbook
            Items.Add(book)
            Return book
        End Function

    End Class

    Public Class Workbook

        Private ReadOnly m_Window As New Window
        Private ReadOnly m_Worksheets As New Worksheets

        Public Sub New()
            ' 新しいブックは Excel と同じく 3 枚のシートで始まります。
            m_Worksheets.Add(Count:=3)
        End Sub

        Public ReadOnly Property Windows(ByVal index As Integer) As Window
            Get
                ' The index is ignored and every call returns the workbook's one Window, whereas
                ' Excel's Windows collection returns the window at the given 1-based position.
                Return m_Window
            End Get
        End Property

        Public ReadOnly Property Worksheets() As Worksheets
            Get
                Return m_Worksheets
            End Get
        End Property

        Friend Sub WriteTo(ByVal writer As IO.TextWriter)
            For Each sheet As Worksheet In m_Worksheets.Items
                writer.WriteLine(sheet.Name)
                For Each row As List(Of Object) In sheet.Rows
                    writer.WriteLine(String.Join(vbTab, row))
                Next
            Next
        End Sub

    End Class

    Public Class Window
        Public Property WindowState() As XlWindowState
    End Class

    Public Class Worksheets

        Friend ReadOnly Items As New List(Of Worksheet)

        ''' <summary>シートを Count 枚、末尾に追加します。</summary>
        Public Sub Add(Optional ByVal Count As Integer = 1)
            ' Sheets are always appended after the last one, whereas Excel's Worksheets.Add with
            ' no Before or After argument inserts them before the active sheet.
            For i As Integer = 1 To Count
                Items.Add(New Worksheet With {.Name = "Sheet" & (Items.Count + 1)})
            Next
        End Sub

        ''' <summary>1 から数えた位置のシートを返します。</summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As Worksheet
            Get
                Return Items(index - 1)
            End Get
        End Property

    End Class

    Public Class Worksheet

        Public Property Name() As String
        Friend ReadOnly Rows As New List(Of List(Of Object))

        Public ReadOnly Property Cells(ByVal row As Integer, ByVal col As Integer) As Range
            Get
                Return New Range(Me, row, col)
            End Get
        End Property

    End Class

    Public Class Range

        Private ReadOnly m_Sheet As Worksheet
        Private ReadOnly m_Row, m_Col As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal row As Integer, ByVal col As Integer)
            m_Sheet = sheet
            m_Row = row
            m_Col = col
        End Sub

        ''' <summary>セルの値を設定します。足りない行・列は空のセルで埋めます。</summary>
        Public WriteOnly Property Value() As Object
            Set(ByVal value As Object)
                While m_Sheet.Rows.Count < m_Row
                    m_Sheet.Rows.Add(New List(Of Object))
                End While
                Dim cells As List(Of Object) = m_Sheet.Rows(m_Row - 1)
                While cells.Count < m_Col
                    cells.Add(Nothing)
                End While
                cells(m_Col - 1) = value
            End Set
        End Property

    End Class

End Namespace
