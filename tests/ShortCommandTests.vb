Imports Xunit

Public Class ShortCommandTests
    Inherits TerminalTest

    <Fact>
    Public Sub KernelVersionReturnsTheTerminalsVersionText()
        Terminal.Version = "KERNEL 2.15"
        Assert.Equal("KERNEL 2.15", Control.KernelVersion(""))
    End Sub

    <Fact>
    Public Sub ChangePasswordMakesTheNewPasswordTheOneChecked()
        Terminal.Password = "old"
        Assert.True(Control.ChangePassword("old", "new"))
        Assert.True(Terminal.WaitLines(1))
        Assert.Equal(Text.Encoding.ASCII.GetBytes("new       "), Terminal.Received("C"c))
        Using d As New Dialogs(Sub(f) Dialogs.Click(f, "OK"))
            ' The old password is now refused with a NAK. The control reports this with a box
            ' starting "Communications failed to establish.", which Dialogs dismisses.
            Assert.False(Control.BuzzerHz("old", 1))
            Assert.StartsWith("Communications failed to establish.", d.Messages.Single())
        End Using
        Assert.True(Control.BuzzerHz("new", 1))
        ' The refused BuzzerHz call still logs a B line, so three lines are expected.
        AssertCommands("C"c, "B"c, "B"c)
    End Sub

    <Fact>
    Public Sub DownloadRTCSendsTheClockAsBCD()
        ' The expected bytes are BCD, in the order seconds, minutes, hours, weekday, day, month,
        ' year: 58 s becomes &H58 and 2031 becomes &H31.
        Assert.True(Control.DownloadRTC("", New Date(2031, 12, 25, 23, 59, 58)))
        AssertCommands("R"c)
        ' Thursday is weekday 4.
        Assert.Equal(New Byte() {&H58, &H59, &H23, &H4, &H25, &H12, &H31}, Terminal.Received("R"c))
    End Sub

    <Fact>
    Public Sub SetUpCallsDeliverTheirBytesAndRefuseValuesOutOfRange()
        ' None of these refused values sends a command, because AssertCommands below lists only
        ' the eight accepted ones. LCDBackLight refuses 61 and 254 but accepts 255.
        Assert.False(Control.AutoPowerOff("", 61))
        Assert.False(Control.LCDBackLight("", 61))
        Assert.False(Control.LCDBackLight("", 254))
        Assert.False(Control.KeypadLED("", 100))
        Assert.False(Control.Delection("", 1))
        Assert.False(Control.Prompting("", 10000))

        Assert.True(Control.AutoPowerOff("", 60))
        Assert.True(Control.LCDBackLight("", 255))
        Assert.True(Control.BuzzerHz("", 200))
        Assert.True(Control.TestBuzzer("", 3))
        Assert.True(Control.KeypadLED("", 99))
        Assert.True(Control.Delection("", &H80))
        Assert.True(Control.Prompting("", 1234))
        Assert.True(Control.Settings("", "0102030405060708090A0B0CFF"))
        AssertCommands("A"c, "L"c, "B"c, "T"c, "Y"c, "D"c, "P"c, "S"c)
        Assert.Equal(New Byte() {60}, Terminal.Received("A"c))
        Assert.Equal(New Byte() {255}, Terminal.Received("L"c))
        Assert.Equal(New Byte() {200}, Terminal.Received("B"c))
        Assert.Equal(New Byte() {3}, Terminal.Received("T"c))
        Assert.Equal(New Byte() {99}, Terminal.Received("Y"c))
        Assert.Equal(New Byte() {&H80}, Terminal.Received("D"c))
        ' Prompting sends 1234 as two bytes, high byte first: 1234 = 4 * 256 + 210.
        Assert.Equal(New Byte() {4, 210}, Terminal.Received("P"c))
        ' Settings turns the 26 hex digits into 13 bytes, two digits each, so "0A" becomes 10 and
        ' "FF" becomes 255.
        Assert.Equal(New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 255}, Terminal.Received("S"c))
    End Sub

    <Fact>
    Public Sub ProductKeyIsAlwaysRefused()
        Assert.False(Control.ProductKey("", "ABCDEFGHIJKLM"))
        Assert.False(Control.ProductKey("", "ABCD-1234-XY"))
        AssertCommands("Z"c)
        Assert.Equal("ABCD-1234-XY", Text.Encoding.ASCII.GetString(Terminal.Received("Z"c)))
    End Sub
End Class
