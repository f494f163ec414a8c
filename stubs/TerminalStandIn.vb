' Stand-in for the BCP-8000 terminal, for tests and tries only: a device is not rebuilt here. It opens a
' pseudo-terminal whose slave path serves as the library's PortName, answers the commands of
' shared/bcp8000-protocol.md and keeps what it receives. Console start:
'   mono TerminalStandIn.exe [--password P] [--partitions N] [--version TEXT] [--data FILE]
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Public Class TerminalStandIn
    Implements IDisposable

    Const ACK As Byte = 6
    Const NAK As Byte = 21

    ' What a test or the command line sets.
    Public Password As String = ""
    Public Version As String = "STAND-IN V1.00"
    Public UploadData As Byte() = {}
    Public Partitions As Byte = 1
    Public LookupCapacity As Integer = 1000
    ' The user table as the terminal holds it (not inverted).
    Public UserTable(1023) As Byte
    ' What it received: each command's payload by its letter, the lookup records, and a line for each command.
    Public ReadOnly Received As New Dictionary(Of Char, Byte())
    Public ReadOnly LookupRecords As New List(Of Byte())
    Public ReadOnly Lines As New List(Of String)
    Public ReadOnly PortName As String

    Private ReadOnly mFd As Integer
    Private ReadOnly mThread As Thread
    Private mStop As Boolean

    <DllImport("libc")> Private Shared Function posix_openpt(ByVal flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function grantpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function unlockpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function ptsname(ByVal fd As Integer) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function poll(ByVal fds As Integer(), ByVal nfds As UInteger, ByVal timeout As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function read(ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function write(ByVal fd As Integer, ByVal buf As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <DllImport("libc")> Private Shared Function close(ByVal fd As Integer) As Integer
    End Function

    Public Sub New()
        mFd = posix_openpt(&H102) ' O_RDWR Or O_NOCTTY
        If mFd < 0 OrElse grantpt(mFd) <> 0 OrElse unlockpt(mFd) <> 0 Then Throw New InvalidOperationException("no pseudo-terminal")
        PortName = Marshal.PtrToStringAnsi(ptsname(mFd))
        mThread = New Thread(AddressOf Run) With {.IsBackground = True}
        mThread.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mStop = True
        mThread.Join()
        close(mFd)
    End Sub

    ' Waits until the stand-in has handled n commands in all.
    Public Function WaitLines(ByVal n As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            SyncLock Lines
                If Lines.Count >= n Then Return True
            End SyncLock
            Thread.Sleep(20)
        Loop While sw.ElapsedMilliseconds < 10000
        Return False
    End Function

    Private Sub Say(ByVal line As String)
        Console.WriteLine(line)
        SyncLock Lines
            Lines.Add(line)
        End SyncLock
    End Sub

    ' One byte, or -1 after timeoutMs (-1: no limit). A read fails while no process holds the slave open.
    Private Function ReadByte(ByVal timeoutMs As Integer) As Integer
        Dim b(0) As Byte
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do Until mStop
            If poll(New Integer() {mFd, 1}, 1, 50) > 0 Then
                If read(mFd, b, New IntPtr(1)).ToInt64() = 1 Then Return b(0)
                Thread.Sleep(20)
            End If
            If timeoutMs >= 0 AndAlso sw.ElapsedMilliseconds > timeoutMs Then Exit Do
        Loop
        Return -1
    End Function

    ' n bytes, each within gapMs of the one before; Nothing when the library stopped sending.
    Private Function ReadBytes(ByVal n As Integer, Optional ByVal gapMs As Integer = 1000) As Byte()
        Dim data(n - 1) As Byte
        For i As Integer = 0 To n - 1
            Dim b As Integer = ReadByte(gapMs)
            If b < 0 Then Return Nothing
            data(i) = CByte(b)
        Next
        Return data
    End Function

    Private Sub Send(ByVal data As Byte())
        write(mFd, data, New IntPtr(data.Length))
    End Sub

    Private Sub Run()
        Do Until mStop
            Dim first As Integer = ReadByte(-1)
            If first < 0 Then Exit Do
            Dim rest As Byte() = ReadBytes(10)
            If rest Is Nothing Then Continue Do
            Handle((ChrW(first) & Encoding.ASCII.GetString(rest, 0, 9)).TrimEnd(" "c), ChrW(rest(9)))
        Loop
    End Sub

    Private Sub Handle(ByVal pass As String, ByVal cmd As Char)
        If pass <> Password Then
            If cmd <> "V"c Then Send(New Byte() {NAK})
            Say(cmd & ": wrong password, refused")
            Return
        End If
        If cmd = "V"c Then
            Send(Encoding.ASCII.GetBytes(Version))
            ReadByte(1000)
            Say("V: version " & Version & " sent")
            Return
        End If
        Send(New Byte() {ACK})
        Dim data As Byte() = Nothing
        Select Case cmd
            Case "A"c, "L"c, "B"c, "T"c, "Y"c, "D"c
                data = ReadBytes(1)
            Case "P"c
                data = ReadBytes(2)
            Case "S"c
                data = ReadBytes(13)
            Case "C"c
                data = ReadBytes(10)
                If data IsNot Nothing Then Password = Encoding.ASCII.GetString(data).TrimEnd(" "c)
            Case "R"c
                data = ReadBytes(7)
                If data IsNot Nothing Then
                    Dim t As New Date(2000 + Bcd(data(6)), Bcd(data(5)), Bcd(data(4)), Bcd(data(2)), Bcd(data(1)), Bcd(data(0)))
                    Say("R: clock set to " & t.ToString("yyyy-MM-dd HH:mm:ss") & ", weekday " & Bcd(data(3)))
                    Received(cmd) = data
                    Return
                End If
            Case "M"c
                data = ReadBytes(12366)
            Case "Z"c
                Dim key As New List(Of Byte)
                Dim b As Integer = ReadByte(1000)
                Do While b >= 0 AndAlso key.Count < 12
                    key.Add(CByte(b))
                    b = If(key.Count < 12, ReadByte(300), -1)
                Loop
                data = key.ToArray()
                Send(New Byte() {NAK})
                Received(cmd) = data
                Say("Z: product key " & Encoding.ASCII.GetString(data) & " refused")
                Return
            Case "K"c
                DownloadLookup()
                Return
            Case "U"c
                Upload()
                Return
            Case "H"c
                Dim table(1024) As Byte
                Array.Copy(UserTable, table, 1024)
                table(1024) = Partitions
                Send(Invert(table))
                Say("H: user table sent, " & Partitions & " partitions")
                Return
            Case "h"c
                data = ReadBytes(1024)
                If data IsNot Nothing Then UserTable = Invert(data)
            Case "N"c
                Dim kernel As New List(Of Byte)
                For block As Integer = 1 To 256
                    Dim b As Byte() = ReadBytes(256)
                    If b Is Nothing Then Exit For
                    kernel.AddRange(b)
                    Send(New Byte() {ACK})
                Next
                If kernel.Count = 65536 Then data = kernel.ToArray()
            Case "I"c
                data = ReadBytes(249856)
                If data IsNot Nothing Then Send(New Byte() {ACK})
        End Select
        If data Is Nothing Then
            Say(cmd & ": the library stopped sending")
        Else
            Received(cmd) = data
            Say(cmd & ": " & data.Length & " bytes received" & If(data.Length < 16, " " & BitConverter.ToString(data), ""))
        End If
    End Sub

    Private Sub DownloadLookup()
        Dim c As Byte() = ReadBytes(3)
        If c Is Nothing Then Return
        Dim count As Integer = c(0) * 65536 + c(1) * 256 + c(2)
        If count > LookupCapacity Then
            Send(New Byte() {NAK})
            Say("K: " & count & " records refused")
            Return
        End If
        Send(New Byte() {ACK})
        LookupRecords.Clear()
        For r As Integer = 1 To count
            Dim record As New List(Of Byte)
            Dim cr As Boolean = False
            Dim b As Integer
            Do
                b = ReadByte(1000)
                If b < 0 Then
                    Say("K: the library stopped sending")
                    Return
                End If
                record.Add(CByte(b))
                If b = 13 Then cr = True
            Loop Until b = 10 And cr
            LookupRecords.Add(record.ToArray())
            Send(New Byte() {ACK})
        Next
        Say("K: " & count & " records received")
    End Sub

    Private Sub Upload()
        Dim n As Integer = UploadData.Length
        Dim header(5) As Byte
        For i As Integer = 0 To 5
            header(i) = CByte(48 + ((n >> (4 * (5 - i))) And 15))
        Next
        Send(header)
        If ReadByte(1000) <> ACK Then
            Say("U: no ACK for the length")
            Return
        End If
        Send(UploadData)
        ReadByte(1000)
        Say("U: " & n & " bytes sent")
    End Sub

    Private Shared Function Bcd(ByVal b As Byte) As Integer
        Return (b >> 4) * 10 + (b And 15)
    End Function

    Private Shared Function Invert(ByVal data As Byte()) As Byte()
        Dim result(data.Length - 1) As Byte
        For i As Integer = 0 To data.Length - 1
            result(i) = data(i) Xor CByte(&HFF)
        Next
        Return result
    End Function

    Public Shared Sub Main(ByVal args As String())
        Dim t As New TerminalStandIn()
        For i As Integer = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--password" : t.Password = args(i + 1)
                Case "--partitions" : t.Partitions = CByte(args(i + 1))
                Case "--version" : t.Version = args(i + 1)
                Case "--data" : t.UploadData = IO.File.ReadAllBytes(args(i + 1))
            End Select
        Next
        Console.WriteLine("Stand-in terminal on port " & t.PortName)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Class
