Public Class FormArchive
    Public Prompt(8) As String '提示
    Public DataType(8) As Byte '資料型態
    Public Esc As Byte '無此項
    Public NextItem As Byte '無此項
    Public InputSource(8) As Byte '無此項
    Public MinLength(8) As Byte '最小長度
    Public MaxLength(8) As Byte '最大長度
    Public DateStamp As Byte '無此項
    Public TimeStamp As Byte '無此項
    Public Record As Byte '一個紀錄
    Public LookupField(8) As Byte '無此項
    Public Lookup As Byte '無此項
    Public InitValue(8) As Byte '無此項
    Public InitialValue(8) As String '無此項
    Public xProperity(3, 8) As Byte '無此項
    Public yProperity(3, 8) As Byte '無此項
    Public zProperity(3, 8) As Byte '無此項
    Public AddPrefix(8) As Byte '無此項
    Public Prefix(8) As String '無此項
    Public PrefixLength(8) As Byte '無此項
    Public AddSuffix(8) As Byte '無此項
    Public Suffix(8) As String '無此項
    Public SuffixLength(8) As Byte '無此項
    Public FixDataLength(8) As Byte '無此項
    Public ReadPartialBarcode(8) As Byte '無此項
    Public BarcodeStartPosition(8) As Byte '無此項
    Public BarcodeMaxLength(8) As Byte '無此項
    Public AutoENTER(8) As Byte '無此項
    Public Align(8) As Byte
    Public LeadCode(8) As String
    ''' <summary>
    ''' Arrays declared with (8) hold nine slots, but the loop fills only indexes 0 to 7, so index 8
    ''' keeps Nothing or 0.
    ''' </summary>
    Public Sub New()
        For i As Integer = 0 To 7
            Prompt(i) = "" '提示
            InitValue(i) = 0
            InitialValue(i) = "" '無此項
            ' Grid rows run 0 to 3; this clears only rows 0 to 2 of each field.
            For j As Integer = 0 To 2
                xProperity(j, i) = 0 '無此項
                yProperity(j, i) = 0 '無此項
                zProperity(j, i) = 0 '無此項
            Next
            AddPrefix(i) = 0 '無此項
            Prefix(i) = "" '無此項
            AddSuffix(i) = 0 '無此項
            Suffix(i) = "" '無此項
            DataType(i) = 0 '資料型態
            InputSource(i) = 0 '無此項
            MinLength(i) = 0 '最小長度
            ' Every field starts with length bounds 0 and 50, start position 1 and AutoENTER 1.
            MaxLength(i) = 50 '最大長度
            LookupField(i) = 0 '無此項
            SuffixLength(i) = 0 '無此項
            FixDataLength(i) = 0 '無此項
            PrefixLength(i) = 0 '無此項
            ReadPartialBarcode(i) = 0 '無此項
            BarcodeStartPosition(i) = 1 '無此項
            BarcodeMaxLength(i) = 0 '無此項
            AutoENTER(i) = 1 '無此項
            Align(i) = 0
            LeadCode(i) = ""
        Next
        Esc = 0 '無此項
        ' Header defaults: NextItem 129, every other single value 0.
        NextItem = 129 '無此項
        DateStamp = 0 '無此項
        TimeStamp = 0 '無此項
        Record = 0 '一個紀錄
        Lookup = 0 '無此項
    End Sub
End Class
