Imports Xunit

Public Class ErrorPathTests
    Inherits TerminalTest

    <Fact>
    Public Sub PasswordOverTenCharactersIsRefusedWithoutOpeningThePort()
        Dim pass As String = "12345678901"
        ' The port path does not exist, so any call that reached the port would raise
        ' CommunicationError. The count of 0 at the end shows that every call refused the
        ' eleven-character password first.
        Control.PortName = "/dev/no-such-port"
        Dim data As Byte() = Nothing
        Assert.False(Control.DownloadProgram(pass, "missing.txt"))
        Assert.False(Control.DownloadLookup(pass, "missing.txt"))
        Assert.False(Control.ChangePassword(pass, "1"))
        ' The new password is length-checked as well as the one used to log in.
        Assert.False(Control.ChangePassword("1", pass))
        Assert.False(Control.DownloadRTC(pass, Now))
        Assert.False(Control.AutoPowerOff(pass, 1))
        Assert.False(Control.LCDBackLight(pass, 1))
        Assert.False(Control.BuzzerHz(pass, 1))
        Assert.False(Control.TestBuzzer(pass, 1))
        Assert.False(Control.UpdateKernal(pass, "missing.bin"))
        Assert.False(Control.Settings(pass, ""))
        Assert.False(Control.Prompting(pass, 1))
        Assert.False(Control.KeypadLED(pass, 1))
        Assert.False(Control.Delection(pass, 0))
        Assert.False(Control.ProductKey(pass, "1"))
        ' KernelVersion and UserList report the refusal as text instead of returning False.
        Assert.Equal("Invalid Password", Control.KernelVersion(pass))
        Assert.Equal("Invalid Password", Control.UserList(pass))
        ' Of these calls, only ReceiveData shows a message box here. Dialogs clicks its OK button
        ' and records its text.
        Using d As New Dialogs(Sub(f) Dialogs.Click(f, "OK"))
            Assert.False(Control.ReceiveData(pass, data))
            Assert.Equal({"Invalid Password"}, d.Messages)
        End Using
        Assert.Equal(0, CommunicationErrors)
    End Sub

    <Fact>
    Public Sub PortThatDoesNotExistRaisesCommunicationError()
        Control.PortName = "/dev/no-such-port"
        Assert.False(Control.DownloadRTC("", Now))
        Assert.False(Control.BuzzerHz("", 1))
        Assert.Equal("Communications Error", Control.KernelVersion(""))
        Assert.Equal("Communications Error", Control.UserList(""))
        ' Each of the four calls raises CommunicationError once.
        Assert.Equal(4, CommunicationErrors)
    End Sub
End Class
