''' <summary>
''' Holds the settings of one lookup table as public fields. The constructor sets the first eight
''' field offsets to 1 and lengths to 0, and turns uploading on.
''' </summary>
Public Class LookupArchive
    Public Name As Byte
    Public Fields As Byte
    Public CanBeUploaded As Byte
    Public NoMatchAction As Byte
    Public FieldProperty As Byte
    Public KeyField As Byte
    Public MemberLength As UInt16
    Public FieldOffset(8) As Integer
    Public FieldLength(8) As Byte
    Public Sub New()
        For i As Integer = 0 To 7
            FieldOffset(i) = 1
            FieldLength(i) = 0
        Next
        KeyField = 0
        Name = 0
        Fields = 0
        FieldProperty = 0
        CanBeUploaded = 1
        NoMatchAction = 0
    End Sub
End Class
