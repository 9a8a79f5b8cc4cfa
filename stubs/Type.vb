' COM クラス登録の代役（スタブ）: Mono には COM のクラス登録が無く、System.Type.GetTypeFromProgID は
' NotImplementedException を投げます。Mono の CreateObject と同じく、ProgId 属性が一致する
' （大文字・小文字を区別しない）このプログラムのクラスを返し、無ければ Nothing を返します。
Imports System.Runtime.InteropServices

Friend Class Type

    Public Shared Function GetTypeFromProgID(ByVal progID As String) As System.Type
        For Each t As System.Type In GetType(Type).Assembly.GetTypes()
            Dim attr As ProgIdAttribute = Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute))
            If attr IsNot Nothing AndAlso String.Equals(attr.Value, progID, StringComparison.OrdinalIgnoreCase) Then
                Return t
            End If
        Next
        Return Nothing
    End Function

End Class
