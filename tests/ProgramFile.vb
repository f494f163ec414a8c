' Writes a program text file in the layout that LoadVal reads: a number is two hex digits and a comma,
' a text runs up to the next comma. Menu 0 has the caption given and item "COLLECT"; form 1 field 2 has
' prompt "QTY"; the 128-byte block counts 0, 3, 6 ...; lookup 1 has MemberLength 300 and FieldOffset(0)
' 300; form 0 field 0 has lead code "LC1". Without full, the file ends after the 128-byte block.
Public Module ProgramFile
    Private Function H(ByVal value As Integer) As String
        Return value.ToString("X2") & ","
    End Function

    Private Function Repeat(ByVal n As Integer, ByVal item As Func(Of Integer, String)) As String
        Return String.Concat(Enumerable.Range(0, n).Select(item))
    End Function

    Public Function Make(ByVal caption As String, Optional ByVal full As Boolean = True) As String
        Dim s As String = Repeat(10, Function(m) H(0) & If(m = 0, caption, "") & "," & H(1) &
            Repeat(10, Function(i) If(m = 0 And i = 0, "COLLECT", "") & "," & H(0)))
        s &= H(&H81) & H(&H2C) & H(0) & vbLf
        s &= Repeat(10, Function(f) H(0) & H(0) & H(0) & H(&H81) & H(0) & H(0) &
            Repeat(8, Function(i) H(0) & H(0) & H(0) & H(50) & H(0) & If(f = 1 And i = 2, "QTY", "") & "," &
                H(0) & "," & H(0) & "," & H(0) & "," & H(0) & H(1) & H(0) & H(1)))
        s &= Repeat(128, Function(i) H(i * 3 And 255)) & vbLf
        If Not full Then Return s
        s &= Repeat(80, Function(k) H(k Mod 8 + 1) & H(1)) & vbLf & vbLf & vbLf & vbLf
        s &= Repeat(3, Function(k) H(k) & If(k = 1, H(1) & H(&H2C), H(0) & H(0)) & H(0) & H(0) & H(1) & H(0) & H(0) &
            Repeat(8, Function(i) If(k = 1 And i = 0, H(&H2C) & H(1), H(1) & H(0)) & H(0)))
        s &= Repeat(80, Function(k) If(k = 0, "LC1", "") & ",")
        Return s & Repeat(240, Function(k) H(0)) & vbLf
    End Function
End Module
