' A caller's part: reads the terminal's kernel version, sets its clock, downloads a program file and
' receives the collected data.  Usage: Example.exe PORT PROGRAMFILE
Imports ControllerBCP8000

Module Program
    Sub Main(ByVal args As String())
        Dim terminal As New ControlBCP8000()
        AddHandler terminal.CommunicationError, Sub() Console.WriteLine("Communication error")
        terminal.PortName = args(0)
        Console.WriteLine("Kernel version: " & terminal.KernelVersion(""))
        Console.WriteLine("Clock set: " & terminal.DownloadRTC("", Now))
        Console.WriteLine("Program sent: " & terminal.DownloadProgram("", args(1)))
        Dim data As Byte() = Nothing
        If terminal.ReceiveData("", data) Then
            Console.WriteLine("Received " & data.Length & " bytes:")
            Console.WriteLine(Text.Encoding.Default.GetString(data))
        End If
    End Sub
End Module
