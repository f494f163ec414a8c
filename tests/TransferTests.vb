Imports System.IO
Imports Xunit

Public Class TransferTests
    Inherits TerminalTest

    ''' <summary>
    ''' Each test instance creates its own random temporary folder, so file names can repeat across
    ''' tests.
    ''' </summary>
    Private ReadOnly mDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Private Function WriteFile(ByVal name As String, ByVal data As Byte()) As String
        Dim file As String = Path.Combine(mDir, name)
        IO.File.WriteAllBytes(file, data)
        Return file
    End Function

    Private Function SendProgram(ByVal name As String, ByVal program As String) As Byte()
        Assert.True(Control.DownloadProgram("", WriteFile(name, Text.Encoding.UTF8.GetBytes(program))))
        AssertCommands("M"c)
        Return Terminal.Received("M"c)
    End Function

    <Fact>
    Public Sub DownloadProgramSendsEachValueAtItsPlace()
        Dim image As Byte() = SendProgram("job.apg", ProgramFile.Make("MAIN"))
        Assert.Equal(12366, image.Length)
        ' Menu 0 starts with one number byte. Its caption follows in an 18-byte zero-padded field
        ' at 1 to 18, byte 19 holds the 01, and item "COLLECT" starts at 20.
        Assert.Equal("MAIN", Text.Encoding.ASCII.GetString(image, 1, 18).TrimEnd(ChrW(0)))
        Assert.Equal("COLLECT", Text.Encoding.ASCII.GetString(image, 20, 18).TrimEnd(ChrW(0)))
        ' Each menu takes 1 + 18 + 1 + 10 * 19 = 210 bytes, so ten menus end at 2100 and the next
        ' three numbers land at 2100 to 2102.
        Assert.Equal(New Byte() {&H81, &H2C, 0}, image.Skip(2100).Take(3))
        ' The offset reads as the 2103 bytes before the forms, then all of form 0. Form 0 is 806
        ' bytes: 6 header bytes and eight 100-byte fields. Then come form 1's 6 header bytes,
        ' fields 0 and 1, and the five numbers before field 2's prompt.
        Assert.Equal("QTY", Text.Encoding.ASCII.GetString(image, 2103 + 806 + 6 + 200 + 5, 18).TrimEnd(ChrW(0)))
        ' The 128-byte block comes from an "apg" file.
        Assert.Equal(Enumerable.Range(0, 128).Select(Function(i) CByte(i * 3 And 255)), image.Skip(10163).Take(128))
        ' The pairs written after the block start at 10163 + 128 = 10291. Each pair is k Mod 8 + 1
        ' and 1, giving 1, 1, 2, 1 for k = 0 and 1.
        Assert.Equal(New Byte() {1, 1, 2, 1}, image.Skip(10291).Take(4))
        ' The 80 two-byte pairs end at 10291 + 160 = 10451, where the first lead code starts,
        ' zero-padded.
        Assert.Equal(New Byte() {Asc("L"), Asc("C"), Asc("1"), 0, 0, 0, 0}, image.Skip(10451).Take(7))
        ' Lookup 1: MemberLength and FieldOffset(0) 300, low byte first.
        Assert.Equal(New Byte() {1, &H2C, 1, 0, 0, 1, 0, 0, &H2C, 1, 0}, image.Skip(10963).Take(11))
        ' The file sets nothing after offset 11027, so every byte from there to the end of the
        ' image must be zero.
        Assert.All(image.Skip(11027), Sub(b) Assert.Equal(0, b))
    End Sub

    <Fact>
    Public Sub DownloadProgramOfAFileEndingAfterTheBlockUsesDefaults()
        ' Without the full part the file stops after the 128-byte block. The control fills the
        ' rest of the image itself.
        Dim image As Byte() = SendProgram("short.txt", ProgramFile.Make("MAIN", False))
        ' Another name than "apg": the built-in block, not the file's.
        Assert.Equal(New Byte() {&H11, 0, &HFF, &H3E, 0, 8, 2, &H92, 4, 0, 1, 1, &HF7, 3, 0, &H18}, image.Skip(10163).Take(16))
        ' The 640 bytes from 10291 to 10931 hold the pairs and lead codes in the full file. Here
        ' they stay zero.
        Assert.All(image.Skip(10291).Take(640), Sub(b) Assert.Equal(0, b))
        Assert.Equal(New Byte() {0, 0, 0, 0, 0, 1, 0, 0, 1, 0, 0}, image.Skip(10931).Take(11))
    End Sub

    <Fact>
    Public Sub DownloadProgramEncodesCharactersOver128ByCulture()
        ' Under the culture the test run starts with, "ä" cannot be encoded and goes out as the
        ' single byte "?".
        Assert.Equal(New Byte() {Asc("B"), Asc("?"), Asc("r"), 0}, SendProgram("a.txt", ProgramFile.Make("Bär")).Skip(1).Take(4))
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' Lines is cleared so that the AssertCommands call inside SendProgram again expects
            ' exactly one M line.
            Terminal.Lines.Clear()
            Assert.Equal(New Byte() {Asc("B"), &HE4, Asc("r"), 0}, SendProgram("b.txt", ProgramFile.Make("Bär")).Skip(1).Take(4))
            ' Shift-JIS has no "ä": one byte, "?".
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ja-JP")
            Terminal.Lines.Clear()
            Assert.Equal(New Byte() {Asc("B"), Asc("?"), Asc("r"), 0}, SendProgram("c.txt", ProgramFile.Make("Bär")).Skip(1).Take(4))
        Finally
            ' Restoring the culture in Finally keeps a failed assertion from leaving de-DE or
            ' ja-JP on the thread for later tests.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub DownloadProgramOfAFileLoadValCannotParseSendsNothing()
        ' The text stops inside the first menu's caption, so no M command is sent. The BuzzerHz
        ' call that follows shows the port still answers.
        Assert.False(Control.DownloadProgram("", WriteFile("bad.apg", Text.Encoding.ASCII.GetBytes("00,MAIN"))))
        Assert.True(Control.BuzzerHz("", 1))
        AssertCommands("B"c)
    End Sub

    <Fact>
    Public Sub DownloadLookupSendsTheCountAndEachRecord()
        Assert.True(Control.DownloadLookup("", WriteFile("a.txt", Text.Encoding.ASCII.GetBytes("A1,x" & vbCrLf & "B2,y" & vbCrLf))))
        AssertCommands("K"c)
        Assert.Equal({"A1,x" & vbCrLf, "B2,y" & vbCrLf}, Terminal.LookupRecords.Select(Function(r) Text.Encoding.ASCII.GetString(r)))
        ' No final CR LF: the library counts the last record and ends it.
        Assert.True(Control.DownloadLookup("", WriteFile("b.txt", Text.Encoding.ASCII.GetBytes("A1" & vbCr & "x" & vbLf & "B2"))))
        AssertCommands("K"c, "K"c)
        Assert.Equal({"A1" & vbCr & "x" & vbLf, "B2" & vbCrLf}, Terminal.LookupRecords.Select(Function(r) Text.Encoding.ASCII.GetString(r)))
    End Sub

    <Fact>
    Public Sub DownloadLookupRefusals()
        Terminal.LookupCapacity = 1
        Using d As New Dialogs(Sub(f) Dialogs.Click(f, "OK"))
            Assert.False(Control.DownloadLookup("", WriteFile("a.txt", Text.Encoding.ASCII.GetBytes("A" & vbCrLf & "B" & vbCrLf))))
            Assert.Equal({"Exceed the maximum lookup record! Please reduce your lookup file."}, d.Messages)
        End Using
        ' An empty path, a missing file and an empty file each return False without sending K, as
        ' the single K line shows.
        Assert.False(Control.DownloadLookup("", ""))
        Assert.False(Control.DownloadLookup("", Path.Combine(mDir, "missing.txt")))
        Assert.False(Control.DownloadLookup("", WriteFile("empty.txt", {})))
        AssertCommands("K"c)
        ' LookupRecords is cleared and filled only after a count is accepted, so the refused
        ' download leaves it empty.
        Assert.Empty(Terminal.LookupRecords)
    End Sub

    Private Shared Function Kernel(ByVal size As Integer) As Byte()
        ' Values run 0 to 250 and then start again: byte 251 is 0.
        Return Enumerable.Range(0, size).Select(Function(i) CByte(i Mod 251)).ToArray()
    End Function

    <Fact>
    Public Sub UpdateKernalSends64KiBBlockByBlock()
        Dim file As Byte() = Kernel(65536)
        Assert.True(Control.UpdateKernal("", WriteFile("k.bin", file)))
        AssertCommands("N"c)
        ' Reversed and inverted, then each byte Xor (&HFF minus its offset in its 256-byte block).
        Dim expected As Byte() = Enumerable.Range(0, 65536).Select(Function(k) CByte(file(65535 - k) Xor &HFF Xor (255 - k Mod 256))).ToArray()
        ' For k = 0 the byte is file(65535) Xor &HFF Xor &HFF, which is file(65535) itself. For k
        ' = 1 it is file(65534) Xor &HFF Xor &HFE, which is file(65534) Xor 1.
        Assert.Equal(expected, Terminal.Received("N"c))
    End Sub

    <Fact>
    Public Sub UpdateKernalSends256KiBWithoutItsFirst12288Bytes()
        Dim file As Byte() = Kernel(262144)
        ' A 256 KiB file goes out as command I. The 65535-byte file matches neither accepted size
        ' and is refused without any command.
        Assert.True(Control.UpdateKernal("", WriteFile("k.bin", file)))
        Assert.False(Control.UpdateKernal("", WriteFile("odd.bin", Kernel(65535))))
        AssertCommands("I"c)
        ' These bytes are reversed and inverted only, with no per-block Xor. The last one sent is
        ' file(262143 - 249855) = file(12288), so file bytes 0 to 12287 are left out.
        Dim expected As Byte() = Enumerable.Range(0, 249856).Select(Function(k) CByte(file(262143 - k) Xor &HFF)).ToArray()
        Assert.Equal(expected, Terminal.Received("I"c))
    End Sub

    <Fact>
    Public Sub ReceiveDataGivesTheCallerExactlyTheTerminalsData()
        Terminal.UploadData = Kernel(300)
        Dim data As Byte() = Nothing
        Assert.True(Control.ReceiveData("", data))
        Assert.Equal(Terminal.UploadData, data)
        Terminal.UploadData = {}
        ' An empty upload still returns True and gives an empty array rather than Nothing.
        Assert.True(Control.ReceiveData("", data))
        Assert.Empty(data)
        AssertCommands("U"c, "U"c)
    End Sub
End Class
