Public Class MenuArchive
    Public Caption As String '標題
    Public Item(10) As String '項目
    Public Esc As Byte '離開
    Public Data As Byte '資料碼
    Public NextItem(10) As Byte '跳到下個Item
    ''' <summary>
    ''' Arrays hold 11 slots, but only indexes 0 to 9 are filled here.
    ''' </summary>
    Public Sub New() '初始化
        For i As Integer = 0 To 9
            Item(i) = "" '項目
            NextItem(i) = 0
        Next
        Caption = "" '標題
        Esc = 0 '離開
        Data = 1 '資料碼
    End Sub
End Class
