' Talks to a serial data terminal through one shared SerialPort. Most public functions open it
' with PortName, BaudRate, 8 data bits, no parity and one stop bit, then send the password
' space-padded to ten characters plus a one-letter command. They wait for ACK, send or read that
' command's payload, and close the port. DownloadProgram first has LoadVal parse a text file into
' the menu, form and lookup arrays, three framing bytes and the 128-byte block M, then streams
' them in fixed order and widths, passing text through ConvertCode. Exceptions close the port and
' raise CommunicationError; a missing ACK mostly shows a culture-chosen message.
Imports System.IO.Ports
Imports System.Windows.Forms
Imports System.Text

Public Class ControlBCP8000
    Private S As System.Text.StringBuilder
    Private mPortName As String
    Private mPassword As String
    Private mConfigFileName As String
    ''' <summary>
    ''' ACK is the reply each read after a command or block is tested against. KernelVersion and
    ''' ReceiveData also send it back.
    ''' </summary>
    Const ACK As Char = ChrW(6)
    Dim mUploadRecords As System.Text.StringBuilder
    ''' <summary>
    ''' Shared by every command. Each command closes it if it is already open and sets its name,
    ''' speed and framing again before opening, so a call started while another is running would cut
    ''' off the first one; the calls block, and must not overlap.
    ''' </summary>
    Dim SerialPort1 As New System.IO.Ports.SerialPort
    Private mOpen As Boolean = False
    ''' <summary>
    ''' Declared with upper bound 10, so eleven slots exist, but LoadVal creates and fills only
    ''' indexes 0 to 9, and DownloadProgram sends exactly those ten menus and ten forms; slot 10
    ''' stays Nothing.
    ''' </summary>
    Dim dMenu(10) As MenuArchive
    Dim bMenu(10) As MenuArchive
    Dim dForm(10) As FormArchive
    Dim bForm(10) As FormArchive
    ''' <summary>
    ''' Slots 0 to 3 exist; LoadVal fills 0 to 2 and DownloadProgram sends those three lookup
    ''' definitions, 32 bytes each, while slot 3 stays Nothing.
    ''' </summary>
    Public dLookup(3) As LookupArchive
    Public bLookup(3) As LookupArchive
    ''' <summary>
    ''' Defaults used until LoadVal replaces them: a start byte and two delimiter bytes, the first
    ''' being the comma's code 44. DownloadProgram sends these three bytes, in this order, right
    ''' after the ten menus.
    ''' </summary>
    Dim StartFrom As Byte = &H81
    Dim Delimiter1 As Byte = Asc(",")
    Dim Delimiter2 As Byte = &H0
    Dim bStartFrom As Byte = &H81
    Dim bDelimiter1 As Byte = Asc(",")
    Dim bDelimiter2 As Byte = &H0
    ''' <summary>
    ''' A 128-byte block that DownloadProgram writes in one call after the forms. LoadVal overwrites
    ''' all of it before DownloadProgram can send anything, so these initial values never reach the
    ''' device through DownloadProgram. The bytes come from the file's own hex fields when the name
    ''' ends in "apg", and from LoadVal's local bK table otherwise.
    ''' </summary>
    Dim M() As Byte = {&H11, &H0, &HFF, &H3E, &H0, &H8, &H2, &H92, &H4, &H0, &H1, &H0, &HF7, &H3, &H66, &H0,
                       &H4, &H30, &H0, &H2, &H18, &H0, &H2, &H28, &H0, &H2, &H28, &H0, &H0, &H40, &H0, &H0,
                       &H80, &HF, &H33, &H44, &H0, &H0, &H5, &H1, &H80, &H0, &H1, &H0, &HFF, &H0, &H3F, &H0,
                       &H0, &H0, &H1, &H5, &H10, &H25, &H3B, &H2B, &H0, &H21, &HAA, &H0, &H0, &H0, &H0, &H3F,
                       &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0,
                       &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0,
                       &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0,
                       &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H2, &H0, &H33, &H0, &H63, &H10}
    Dim mData As String = ""
    Public Shared mI As Integer
    Dim MCPUS As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\HARDWARE\DESCRIPTION\System\CentralProcessor\0", "ProcessorNameString", Nothing)
    ''' <summary>
    ''' Speed used when the BaudRate property has not been set; copied into SerialPort1 each time a
    ''' command opens the port.
    ''' </summary>
    Dim mBaudRate As Integer = 115200
    ''' <summary>
    ''' Holds the user table for UserList: 1025 bytes (indexes 0 to 1024) are read, which is 64
    ''' entries of 16 bytes plus one trailing byte, and only the first 1024 are written back.
    ''' </summary>
    Dim UD(1024) As Byte

    ''' <summary>
    ''' Raised with no arguments from every Catch block and from two failure paths in ReceiveData,
    ''' each time after the port is closed, so a handler learns only that some command failed, not
    ''' which one.
    ''' </summary>
    Public Event CommunicationError()

    ''' <summary>
    ''' Must be set before any command; the value is copied into SerialPort1 only when a command
    ''' opens the port, so a change takes effect on the next call.
    ''' </summary>
    Property PortName() As String
        Get
            PortName = mPortName
        End Get
        Set(ByVal value As String)
            mPortName = value
        End Set
    End Property

    ''' <summary>
    ''' Copied into SerialPort1 at the start of each command, like PortName; a value the port
    ''' rejects surfaces as an exception inside the command's Try and so as CommunicationError.
    ''' </summary>
    Property BaudRate() As Integer
        Get
            BaudRate = mBaudRate
        End Get
        Set(ByVal value As Integer)
            mBaudRate = value
        End Set
    End Property

    ''' <summary>
    ''' Parses a text file into dMenu, dForm, dLookup, StartFrom, the two delimiters and M, and
    ''' returns False if any step raises an error. The text is consumed from the front. A numeric
    ''' field is two hex digits plus one separator, removed as three characters; a text field runs
    ''' up to the next separator and is removed together with it. When a separator is missing, InStr
    ''' returns 0 and Left gets a length of -1 and throws, so a truncated file gives False, but the
    ''' arrays keep whatever was filled before the failure.
    ''' </summary>
    Function LoadVal(ByVal mFileName As String) As Boolean
        Dim I As Integer, J As Integer, mSeparator As String
        ' The file must exist and hold at least three characters: this read and the separator read
        ' below run before On Error is set, so failures here throw to the caller instead of
        ' returning False, and DownloadProgram calls this outside its Try.
        Dim mF As String = My.Computer.FileSystem.ReadAllText(mFileName)
        ' The file begins with a two-digit hex field, so its third character is taken as the
        ' separator for the whole file.
        mSeparator = mF.Substring(2, 1)
        ' Local 128-byte table copied into M when the file name does not end in "apg".
        Dim bK() As Byte = {&H11, &H0, &HFF, &H3E, &H0, &H8, &H2, &H92, &H4, &H0, &H1, &H1, &HF7, &H3, &H0, &H18,
                            &H4, &H30, &H0, &H2, &H18, &H0, &H2, &H28, &H0, &H2, &H28, &H0, &H0, &H0, &H0, &H0,
                            &H80, &HF, &H33, &H44, &H0, &H0, &H2, &H1, &H80, &H0, &H1, &H0, &HFF, &H0, &H3F, &H0,
                            &H0, &H0, &H1, &H5, &H10, &H15, &H3B, &H2B, &H0, &H21, &H0, &H0, &H0, &H0, &H0, &H3F,
                            &H1, &H2, &H3, &H4, &H5, &H6, &H7, &H8, &H9, &HA, &HB, &HC, &HD, &H9, &H0, &H0,
                            &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0,
                            &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0,
                            &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H2, &H0, &H33, &H0, &H63, &H8}
        ' From here any runtime error, such as a negative length passed to Left or Right, jumps to
        ' ErrorHandler and the function returns False.
        On Error GoTo ErrorHandler
        ' Fresh objects go into every slot on each call, so nothing from an earlier load survives;
        ' fields the file never reaches keep the defaults the new objects start with.
        For I = 0 To 9
            dMenu(I) = New MenuArchive
            dForm(I) = New FormArchive
        Next
        For I = 0 To 2
            dLookup(I) = New LookupArchive
        Next
        ' Each menu is Esc (hex), Caption (text), Data (hex), then ten pairs of Item (text) and
        ' NextItem (hex). With separator "," a menu starting "1B,Main,02," gives Esc 27, Caption
        ' "Main" and Data 2: three characters are cut after each hex field, and Len(Caption) + 1 =
        ' 5 after the caption.
        For I = 0 To 9
            dMenu(I).Esc = Val("&H" & Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            dMenu(I).Caption = Microsoft.VisualBasic.Left(mF, InStr(mF, mSeparator) - 1)
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - Len(dMenu(I).Caption) - 1)
            dMenu(I).Data = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            For J = 0 To 9
                dMenu(I).Item(J) = Microsoft.VisualBasic.Left(mF, InStr(mF, mSeparator) - 1)
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - Len(dMenu(I).Item(J)) - 1)
                dMenu(I).NextItem(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            Next J
        Next I
        ' Three hex fields follow the menus; "2C", for example, gives Val("&H2C") = 44.
        StartFrom = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
        Delimiter1 = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
        Delimiter2 = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
        ' Four characters are dropped here, not three, so the file holds one extra character after
        ' the Delimiter2 field before the forms begin.
        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 4)
        ' Each form has six hex header fields followed by eight entries. The order here must match
        ' the order DownloadProgram sends them in, since the device receives them as a plain byte
        ' stream with no tags.
        For I = 0 To 9
            dForm(I).DateStamp = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            dForm(I).Esc = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            dForm(I).Lookup = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            dForm(I).NextItem = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            dForm(I).Record = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            dForm(I).TimeStamp = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            ' Per entry: five hex fields, Prompt text, InitValue hex, InitialValue text, AddPrefix
            ' hex, Prefix text, AddSuffix hex, Suffix text and four more hex fields, sixteen
            ' values in all.
            For J = 0 To 7
                dForm(I).DataType(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dForm(I).InputSource(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dForm(I).LookupField(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dForm(I).MaxLength(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dForm(I).MinLength(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dForm(I).Prompt(J) = Microsoft.VisualBasic.Left(mF, InStr(mF, mSeparator) - 1)
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - Len(dForm(I).Prompt(J)) - 1)
                dForm(I).InitValue(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)

                dForm(I).InitialValue(J) = Microsoft.VisualBasic.Left(mF, InStr(mF, mSeparator) - 1)
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - Len(dForm(I).InitialValue(J)) - 1)

                dForm(I).AddPrefix(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dForm(I).Prefix(J) = Microsoft.VisualBasic.Left(mF, InStr(mF, mSeparator) - 1)
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - Len(dForm(I).Prefix(J)) - 1)
                dForm(I).AddSuffix(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dForm(I).Suffix(J) = Microsoft.VisualBasic.Left(mF, InStr(mF, mSeparator) - 1)
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - Len(dForm(I).Suffix(J)) - 1)
                dForm(I).ReadPartialBarcode(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dForm(I).BarcodeStartPosition(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dForm(I).BarcodeMaxLength(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dForm(I).AutoENTER(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            Next J
        Next I

        ' Compares the last three characters of the path. Both branches remove 128 three-character
        ' fields, 384 characters, so every file must carry the block; only files ending in "apg"
        ' have it loaded into M, and other files get bK.
        If mFileName.Substring(mFileName.Length - 3, 3) = "apg" Then
            For I = 0 To 127
                M(I) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            Next
        Else
            For I = 0 To 127
                M(I) = bK(I)
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            Next
        End If

        ' When fewer than two characters remain, the file ends after the block: alignment values
        ' are zeroed and the load succeeds, leaving dLookup, LeadCode and the property arrays as
        ' the new objects set them.
        If Len(mF) < 2 Then
            For I = 0 To 9
                For J = 0 To 7
                    dForm(I).FixDataLength(J) = 0
                    dForm(I).Align(J) = 0
                Next J
            Next I
            Return True
        End If
        ' One more character is skipped before the 160 FixDataLength and Align fields.
        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 1)

        For I = 0 To 9
            For J = 0 To 7
                dForm(I).FixDataLength(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dForm(I).Align(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            Next J
        Next I
        ' Four characters are skipped between the alignment fields and the lookup definitions.
        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 4)

        ' Three lookup definitions follow, each with eight hex header fields, then eight
        ' FieldOffset and FieldLength entries of three hex fields each.
        For I = 0 To 2
            dLookup(I).Name = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            dLookup(I).MemberLength = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)

            ' MemberLength is stored high byte first in the file: fields "01" and "F4" give 1 *
            ' 256 + 244 = 500.
            dLookup(I).MemberLength = dLookup(I).MemberLength * 256 + Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)

            dLookup(I).Fields = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            dLookup(I).FieldProperty = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            dLookup(I).CanBeUploaded = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            dLookup(I).NoMatchAction = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            dLookup(I).KeyField = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
            mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            For J = 0 To 7
                dLookup(I).FieldOffset(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                ' FieldOffset is stored low byte first, the reverse of MemberLength: "F4" then
                ' "01" gives 244 + 1 * 256 = 500. DownloadProgram sends both values low byte
                ' first.
                dLookup(I).FieldOffset(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2)) * 256 + dLookup(I).FieldOffset(J)
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                dLookup(I).FieldLength(J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
            Next J
        Next I
        ' Eighty LeadCode texts, one per form entry, each ended by the separator.
        For I = 0 To 9
            For J = 0 To 7
                dForm(I).LeadCode(J) = Microsoft.VisualBasic.Left(mF, InStr(mF, mSeparator) - 1)
                mF = Microsoft.VisualBasic.Right(mF, Len(mF) - Len(dForm(I).LeadCode(J)) - 1)
            Next J
        Next I
        ' The property block is 10 forms × 8 entries × 3 hex fields × 3 characters = 720
        ' characters, so it is read only when at least 720 remain; otherwise the property arrays
        ' keep their defaults and the load still succeeds.
        If Len(mF) > 719 Then
            For I = 0 To 9
                For J = 0 To 7
                    ' The entry's DataType picks the row: 12 fills row 0, 13 fills row 1, and any
                    ' other value fills row 2. Only that row gets the three values;
                    ' DownloadProgram picks the row the same way, so the two must stay in step.
                    If dForm(I).DataType(J) = 12 Then
                        dForm(I).xProperity(0, J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                        dForm(I).yProperity(0, J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                        dForm(I).zProperity(0, J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                    ElseIf dForm(I).DataType(J) = 13 Then
                        dForm(I).xProperity(1, J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                        dForm(I).yProperity(1, J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                        dForm(I).zProperity(1, J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                    Else
                        dForm(I).xProperity(2, J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                        dForm(I).yProperity(2, J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                        dForm(I).zProperity(2, J) = Val("&H" & Microsoft.VisualBasic.Left(mF, 2))
                        mF = Microsoft.VisualBasic.Right(mF, Len(mF) - 3)
                    End If
                Next J
            Next I
        End If
        Return True
' Reached through On Error GoTo; the partly filled arrays are left as they are.
ErrorHandler:
        Return False
    End Function

    ''' <summary>
    ''' Busy-waits on the calling thread, without yielding, until TickCount has moved more than mS
    ''' milliseconds past its start value; window messages are not handled meanwhile. The commands
    ''' call it between the device's ACK and the payload.
    ''' </summary>
    Private Sub Delay(mS As Integer)
        Dim Ts As Object
        Ts = My.Computer.Clock.TickCount
        Do
        Loop Until My.Computer.Clock.TickCount - Ts > mS
    End Sub

    ''' <summary>
    ''' DownloadLookup sends the file's bytes unchanged, one record at a time, where a record ends
    ''' at CR LF. A password over 10 characters, an empty path, a missing file or one shorter than
    ''' two bytes return False without a message.
    ''' </summary>
    Function DownloadLookup(ByVal mPass As String, ByVal mFile As String) As Boolean
        Dim data() As Byte
        Dim data1(0) As Byte
        Dim Progress As sfrmProgressBar = New sfrmProgressBar
        Dim mCR As Boolean
        Dim mEndOfFile As Boolean
        Dim mIndex As Long
        Dim mFIndex As Long

        mCR = False
        mEndOfFile = False
        If Len(mPass) > 10 Then Return False
        If mFile = "" Then Return False
        If Not My.Computer.FileSystem.FileExists(mFile) Then Return False

        data = My.Computer.FileSystem.ReadAllBytes(mFile)
        ' A file shorter than two bytes holds no record and returns False. Without a trailing CR
        ' LF, the count starts at 1 to include the unterminated last record, and a CR LF is sent
        ' after the data.
        If data.Length < 2 Then Return False
        If data(data.Length - 2) = &HD And data(data.Length - 1) = &HA Then
            mFIndex = 0
            mEndOfFile = True
        Else
            mFIndex = 1
            mEndOfFile = False
        End If

        ' Counts records. A CR sets the flag and the next LF ends a record; the flag is cleared
        ' only by that LF. For the bytes "A,1" CR LF "B,2" the loop counts one, and the start
        ' value of 1 adds the unterminated second record, so mFIndex = 2.
        For mIndex = 0 To data.Length - 1
            If data(mIndex) = &HD Then
                mCR = True
            End If
            If data(mIndex) = &HA And mCR Then 'End of record
                mFIndex = mFIndex + 1
                mCR = False
            End If
        Next mIndex

        ' Changing PortName on an open SerialPort throws, so a port left open is closed before the
        ' settings are applied.
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            ' Handshake shared by the commands: the password padded with Space to ten characters,
            ' then the command letter. For "1234" the port receives "1234      K", eleven
            ' characters. ReadTimeout makes ReadByte throw a TimeoutException after 3 s, which the
            ' Catch reports as CommunicationError.
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "K")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                ' The record count goes out as three bytes, high first: 70000 gives 1, 17 and 112
                ' (1 * 65536 + 17 * 256 + 112). A count of 16777216 or more does not fit the first
                ' byte and raises an overflow, handled by the Catch.
                data1(0) = Int(mFIndex / (256 * 256))
                SerialPort1.Write(data1, 0, 1)
                data1(0) = Int((mFIndex Mod (256 * 256)) / 256)
                SerialPort1.Write(data1, 0, 1)
                data1(0) = mFIndex Mod 256
                SerialPort1.Write(data1, 0, 1)

                SerialPort1.ReadTimeout = 3000
                ' The device acknowledges the count before any data. A refusal here is reported to
                ' the user as too many lookup records, and the function then falls to its end and
                ' returns False.
                If SerialPort1.ReadByte = AscW(ACK) Then
                    Progress.Show()
                    Progress.Text = ">>> Downloading data . . . . . ."
                    Progress.ProgressBar1.Maximum = data.Length
                    Progress.ProgressBar1.Value = 0
                    Progress.ProgressBar1.Refresh()
                    mCR = False
                    ' Streams the file one byte at a time. After each CR LF it waits up to 3 s for
                    ' an ACK before going on; any other byte stops the transfer with False and no
                    ' message.
                    For mIndex = 0 To data.Length - 1
                        data1(0) = data(mIndex)
                        SerialPort1.Write(data1, 0, 1)
                        If data1(0) = &HD Then
                            mCR = True
                        End If
                        If data1(0) = &HA And mCR Then 'End of record
                            mCR = False
                            SerialPort1.ReadTimeout = 3000
                            If SerialPort1.ReadByte <> AscW(ACK) Then
                                If SerialPort1.IsOpen Then SerialPort1.Close()
                                Progress.Close()
                                Return False
                            End If
                        End If
                        Progress.ProgressBar1.Value = mIndex
                    Next mIndex

                    ' The unterminated last record gets its CR LF here, and the device must
                    ' acknowledge it like any other record.
                    If Not mEndOfFile Then
                        data1(0) = &HD
                        SerialPort1.Write(data1, 0, 1)
                        data1(0) = &HA
                        SerialPort1.Write(data1, 0, 1)
                        SerialPort1.ReadTimeout = 3000
                        If SerialPort1.ReadByte <> AscW(ACK) Then
                            If SerialPort1.IsOpen Then SerialPort1.Close()
                            Progress.Close()
                            Return False
                        End If
                    End If
                    Progress.ProgressBar1.Value = mIndex
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    Progress.Close()
                    Return True
                Else
                    Progress.Close()
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    Select Case My.Application.Culture.EnglishName
                        Case "Chinese (Taiwan)"
                            MsgBox("超出索引檔記錄所允許的最大筆數！請刪減你的索引檔。")
                        Case "Chinese (People's Republic of China)"
                            MsgBox("超出索引文件记录所允许的最大笔数！请删减你的索引文件。")
                        Case Else
                            MsgBox("Exceed the maximum lookup record! Please reduce your lookup file.")
                    End Select
                End If
            Else
                ' No ACK to the password: the port is closed and the function reaches its end,
                ' returning False without a message or event.
                If SerialPort1.IsOpen Then SerialPort1.Close()
            End If
        Catch ex As Exception
            ' A read timeout or a port error lands here; the progress window is closed whether or
            ' not it was shown.
            Progress.Close()
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the configuration file through LoadVal and sends the password with "M". After the ACK
    ''' it streams a fixed-layout image of 12366 bytes with no further acknowledgements: ten
    ''' 210-byte menus, three framing bytes, ten 806-byte forms, M, 160 alignment bytes, 480
    ''' LeadCode bytes, three 32-byte lookups, 240 property bytes and 1099 zero bytes. Text fields
    ''' are ConvertCode bytes, zero-padded to a fixed width.
    ''' </summary>
    Function DownloadProgram(ByVal mPass As String, ByVal mFile As String) As Boolean
        Dim data1(0) As Byte
        Dim mProgress As Integer
        Dim I As Integer, J As Integer, K As Integer, L As Integer, N As Integer
        Dim Progress As sfrmProgressBar = New sfrmProgressBar
        Dim mLen As Integer
        Dim temp(1) As Byte
        Dim Data() As Byte


        If Len(mPass) > 10 Then Return False
        ' LoadVal runs before the port is touched; a False from it ends the call with no message.
        If Not LoadVal(mFile) Then Return False

        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "M")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Progress.Show()
                Progress.Text = ">>> Downloading data . . . . . ."
                ' mProgress adds the size of each step, and the lookup block adds 7 plus 2 per
                ' field, so the counter ends at exactly 12339. A change to the stream must keep
                ' the counter within Maximum, or setting Value throws and the Catch turns it into
                ' CommunicationError.
                Progress.ProgressBar1.Maximum = 12339
                Progress.ProgressBar1.Value = 0
                Progress.ProgressBar1.Refresh()
                mProgress = 0
                ' Each menu goes out in the order LoadVal read it: Esc byte, caption slot, Data
                ' byte, then ten item slots, each with its NextItem byte.
                For J = 0 To 9
                    data1(0) = dMenu(J).Esc
                    SerialPort1.Write(data1, 0, 1)
                    mProgress = mProgress + 1
                    Progress.ProgressBar1.Value = mProgress
                    ' ReDim gives a fresh, zeroed 18-byte buffer for the caption. ConvertCode
                    ' returns one byte for most characters and two for a double-byte one, so nine
                    ' double-byte characters fill the buffer exactly. A caption that needs more
                    ' than 18 bytes indexes past the end, and the Catch ends the transfer.
                    ReDim Data(17)
                    I = 0
                    mLen = Len(dMenu(J).Caption)
                    For K = 1 To mLen
                        temp = ConvertCode(AscW(Microsoft.VisualBasic.Mid(dMenu(J).Caption, K, 1)))
                        If temp(1) = 0 Then
                            Data(I) = temp(0)
                        Else
                            Data(I) = temp(0)
                            I = I + 1
                            Data(I) = temp(1)
                        End If
                        I = I + 1
                    Next K
                    For K = I To 17
                        Data(I) = 0
                    Next K
                    SerialPort1.Write(Data, 0, 18)
                    mProgress = mProgress + 18
                    Progress.ProgressBar1.Value = mProgress
                    data1(0) = dMenu(J).Data
                    SerialPort1.Write(data1, 0, 1)
                    mProgress = mProgress + 1
                    Progress.ProgressBar1.Value = mProgress
                    ' Each item is the same 18-byte text slot followed by its NextItem byte, 19
                    ' bytes, so a menu is 1 + 18 + 1 + 10 × 19 = 210 bytes. The buffer is reused
                    ' without ReDim; the padding loop zeroes whatever an earlier, longer text
                    ' left.
                    For K = 0 To 9
                        I = 0
                        mLen = Len(dMenu(J).Item(K))
                        For L = 1 To mLen
                            temp = ConvertCode(AscW(Microsoft.VisualBasic.Mid(dMenu(J).Item(K), L, 1)))
                            If temp(1) = 0 Then
                                Data(I) = temp(0)
                            Else
                                Data(I) = temp(0)
                                I = I + 1
                                Data(I) = temp(1)
                            End If
                            I = I + 1
                        Next L
                        For L = I To 17
                            Data(L) = 0
                        Next L
                        SerialPort1.Write(Data, 0, 18)
                        mProgress = mProgress + 18
                        Progress.ProgressBar1.Value = mProgress
                        data1(0) = dMenu(J).NextItem(K)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress
                    Next K
                Next J
                ' The three bytes LoadVal read after the menus go out in the same order.
                data1(0) = StartFrom
                SerialPort1.Write(data1, 0, 1)
                mProgress = mProgress + 1
                Progress.ProgressBar1.Value = mProgress

                data1(0) = Delimiter1
                SerialPort1.Write(data1, 0, 1)
                mProgress = mProgress + 1
                Progress.ProgressBar1.Value = mProgress

                data1(0) = Delimiter2
                SerialPort1.Write(data1, 0, 1)
                mProgress = mProgress + 1
                Progress.ProgressBar1.Value = mProgress

                ' Each form has six header bytes, then eight entries of 100 bytes: 5 single bytes,
                ' 18 Prompt, 1, 50 InitialValue, 1, 10 Prefix, 1, 10 Suffix and 4. That makes 806
                ' bytes per form.
                For J = 0 To 9
                    data1(0) = dForm(J).DateStamp
                    SerialPort1.Write(data1, 0, 1)
                    mProgress = mProgress + 1
                    Progress.ProgressBar1.Value = mProgress

                    data1(0) = dForm(J).Esc
                    SerialPort1.Write(data1, 0, 1)
                    mProgress = mProgress + 1
                    Progress.ProgressBar1.Value = mProgress

                    data1(0) = dForm(J).Lookup
                    SerialPort1.Write(data1, 0, 1)
                    mProgress = mProgress + 1
                    Progress.ProgressBar1.Value = mProgress

                    data1(0) = dForm(J).NextItem
                    SerialPort1.Write(data1, 0, 1)
                    mProgress = mProgress + 1
                    Progress.ProgressBar1.Value = mProgress

                    data1(0) = dForm(J).Record
                    SerialPort1.Write(data1, 0, 1)
                    mProgress = mProgress + 1
                    Progress.ProgressBar1.Value = mProgress

                    data1(0) = dForm(J).TimeStamp
                    SerialPort1.Write(data1, 0, 1)
                    mProgress = mProgress + 1
                    Progress.ProgressBar1.Value = mProgress

                    For I = 0 To 7
                        data1(0) = dForm(J).DataType(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress

                        data1(0) = dForm(J).InputSource(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress

                        data1(0) = dForm(J).LookupField(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress

                        data1(0) = dForm(J).MaxLength(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress

                        data1(0) = dForm(J).MinLength(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress

                        ReDim Data(17)
                        N = 0
                        mLen = Len(dForm(J).Prompt(I))
                        For K = 1 To mLen
                            temp = ConvertCode(AscW(Microsoft.VisualBasic.Mid(dForm(J).Prompt(I), K, 1)))
                            If temp(1) = 0 Then
                                Data(N) = temp(0)
                            Else
                                Data(N) = temp(0)
                                N = N + 1
                                Data(N) = temp(1)
                            End If
                            N = N + 1
                        Next K
                        For K = N To 17
                            Data(K) = 0
                        Next K
                        SerialPort1.Write(Data, 0, 18)
                        mProgress = mProgress + 18
                        Progress.ProgressBar1.Value = mProgress

                        data1(0) = dForm(J).InitValue(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress

                        ' InitialValue gets a 50-byte slot; ReDim replaces the 18-byte buffer with
                        ' a zeroed 50-byte one, and more than 50 converted bytes ends the transfer
                        ' through the Catch.
                        ReDim Data(49)
                        N = 0
                        mLen = Len(dForm(J).InitialValue(I))
                        For K = 1 To mLen
                            temp = ConvertCode(AscW(Microsoft.VisualBasic.Mid(dForm(J).InitialValue(I), K, 1)))
                            If temp(1) = 0 Then
                                Data(N) = temp(0)
                            Else
                                Data(N) = temp(0)
                                N = N + 1
                                Data(N) = temp(1)
                            End If
                            N = N + 1
                        Next K
                        For K = N To 49
                            Data(K) = 0
                        Next K
                        SerialPort1.Write(Data, 0, 50)
                        mProgress = mProgress + 50
                        Progress.ProgressBar1.Value = mProgress

                        data1(0) = dForm(J).AddPrefix(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress

                        ' Prefix and Suffix each get a 10-byte slot. Five double-byte characters
                        ' fill it; a longer text throws and ends the transfer through the Catch.
                        ReDim Data(9)
                        N = 0
                        mLen = Len(dForm(J).Prefix(I))
                        For K = 1 To mLen
                            temp = ConvertCode(AscW(Microsoft.VisualBasic.Mid(dForm(J).Prefix(I), K, 1)))
                            If temp(1) = 0 Then
                                Data(N) = temp(0)
                            Else
                                Data(N) = temp(0)
                                N = N + 1
                                Data(N) = temp(1)
                            End If
                            N = N + 1
                        Next K
                        For K = N To 9
                            Data(K) = 0
                        Next K
                        SerialPort1.Write(Data, 0, 10)
                        mProgress = mProgress + 10
                        Progress.ProgressBar1.Value = mProgress

                        data1(0) = dForm(J).AddSuffix(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress

                        ' Suffix reuses the Prefix buffer without ReDim; the padding loop below
                        ' overwrites any Prefix bytes beyond the Suffix's length.
                        N = 0
                        mLen = Len(dForm(J).Suffix(I))
                        For K = 1 To mLen
                            temp = ConvertCode(AscW(Microsoft.VisualBasic.Mid(dForm(J).Suffix(I), K, 1)))
                            If temp(1) = 0 Then
                                Data(N) = temp(0)
                            Else
                                Data(N) = temp(0)
                                N = N + 1
                                Data(N) = temp(1)
                            End If
                            N = N + 1
                        Next K
                        For K = N To 9
                            Data(K) = 0
                        Next K
                        SerialPort1.Write(Data, 0, 10)
                        mProgress = mProgress + 10
                        Progress.ProgressBar1.Value = mProgress

                        data1(0) = dForm(J).ReadPartialBarcode(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress

                        data1(0) = dForm(J).BarcodeStartPosition(I)
                        mProgress = mProgress + 1
                        SerialPort1.Write(data1, 0, 1)
                        Progress.ProgressBar1.Value = mProgress

                        data1(0) = dForm(J).BarcodeMaxLength(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress

                        data1(0) = dForm(J).AutoENTER(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 1
                        Progress.ProgressBar1.Value = mProgress
                    Next I
                Next J
                ' The 128-byte block M goes out in one write, exactly as LoadVal left it.
                SerialPort1.Write(M, 0, 128)
                mProgress = mProgress + 128
                Progress.ProgressBar1.Value = mProgress

                ' 160 bytes: FixDataLength then Align for each of the 80 entries, form by form.
                For J = 0 To 9
                    For I = 0 To 7
                        data1(0) = dForm(J).FixDataLength(I)
                        SerialPort1.Write(data1, 0, 1)
                        data1(0) = dForm(J).Align(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 2
                        Progress.ProgressBar1.Value = mProgress
                    Next I
                Next J

                ' LeadCode goes out as six bytes per entry, using Asc rather than ConvertCode.
                ' Characters after the sixth are dropped, and shorter codes are padded with zeros:
                ' "AB" gives 65, 66, 0, 0, 0, 0.
                For J = 0 To 9
                    For I = 0 To 7
                        For K = 0 To 5
                            If K >= dForm(J).LeadCode(I).Length Then
                                data1(0) = 0
                            Else
                                data1(0) = Asc(dForm(J).LeadCode(I).Substring(K, 1))
                            End If
                            SerialPort1.Write(data1, 0, 1)
                            mProgress = mProgress + 1
                            Progress.ProgressBar1.Value = mProgress
                        Next K
                    Next I
                Next J


                ' Each lookup is 8 header bytes plus 8 three-byte field entries, 32 bytes.
                ' MemberLength goes out low byte first: 500 gives 244, then Int(500 / 256) = 1.
                For J = 0 To 2
                    data1(0) = dLookup(J).Name
                    SerialPort1.Write(data1, 0, 1)
                    data1(0) = dLookup(J).MemberLength Mod 256
                    SerialPort1.Write(data1, 0, 1)
                    data1(0) = Int(dLookup(J).MemberLength / 256)
                    SerialPort1.Write(data1, 0, 1)
                    data1(0) = dLookup(J).Fields
                    SerialPort1.Write(data1, 0, 1)
                    data1(0) = dLookup(J).FieldProperty
                    SerialPort1.Write(data1, 0, 1)
                    data1(0) = dLookup(J).CanBeUploaded
                    SerialPort1.Write(data1, 0, 1)
                    data1(0) = dLookup(J).NoMatchAction
                    SerialPort1.Write(data1, 0, 1)
                    data1(0) = dLookup(J).KeyField
                    SerialPort1.Write(data1, 0, 1)
                    mProgress = mProgress + 7
                    Progress.ProgressBar1.Value = mProgress

                    ' Sends FieldOffset low byte, high byte, then FieldLength; an offset of 500
                    ' with length 10 gives 244, 1, 10.
                    For I = 0 To 7
                        data1(0) = dLookup(J).FieldOffset(I) Mod 256
                        SerialPort1.Write(data1, 0, 1)
                        data1(0) = Int(dLookup(J).FieldOffset(I) / 256)
                        SerialPort1.Write(data1, 0, 1)
                        data1(0) = dLookup(J).FieldLength(I)
                        SerialPort1.Write(data1, 0, 1)
                        mProgress = mProgress + 2
                        Progress.ProgressBar1.Value = mProgress
                    Next
                Next J


                ' Sends three property bytes per entry from the row DataType selects, matching the
                ' row LoadVal filled: 12 uses row 0, 13 row 1, and anything else row 2.
                For J = 0 To 9
                    For I = 0 To 7
                        If dForm(J).DataType(I) = 12 Then
                            data1(0) = dForm(J).xProperity(0, I)
                            SerialPort1.Write(data1, 0, 1)
                            data1(0) = dForm(J).yProperity(0, I)
                            SerialPort1.Write(data1, 0, 1)
                            data1(0) = dForm(J).zProperity(0, I)
                            SerialPort1.Write(data1, 0, 1)
                            mProgress = mProgress + 3
                        ElseIf dForm(J).DataType(I) = 13 Then
                            data1(0) = dForm(J).xProperity(1, I)
                            SerialPort1.Write(data1, 0, 1)
                            data1(0) = dForm(J).yProperity(1, I)
                            SerialPort1.Write(data1, 0, 1)
                            data1(0) = dForm(J).zProperity(1, I)
                            SerialPort1.Write(data1, 0, 1)
                            mProgress = mProgress + 3
                        Else
                            data1(0) = dForm(J).xProperity(2, I)
                            SerialPort1.Write(data1, 0, 1)
                            data1(0) = dForm(J).yProperity(2, I)
                            SerialPort1.Write(data1, 0, 1)
                            data1(0) = dForm(J).zProperity(2, I)
                            SerialPort1.Write(data1, 0, 1)
                            mProgress = mProgress + 3
                        End If
                        Progress.ProgressBar1.Value = mProgress
                    Next I
                Next J
                ' Ends the image with 1099 zero bytes, bringing the stream to its 12366-byte
                ' total.
                For J = 0 To 1098
                    data1(0) = 0
                    SerialPort1.Write(data1, 0, 1)
                    mProgress = mProgress + 1
                    Progress.ProgressBar1.Value = mProgress
                Next J
                Progress.ProgressBar1.Value = Progress.ProgressBar1.Maximum
                Progress.Close()
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return True
            Else
                ' No ACK to the "M" command: the user gets a link-failure message, and the
                ' function returns False without raising CommunicationError.
                Select Case My.Application.Culture.EnglishName

                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                Progress.Close()
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As Exception
            ' A ConvertCode overrun, a timeout on the first ACK or a port error ends here; any
            ' bytes already written have reached the port, so the device may hold part of the
            ' image.
            Progress.Close()
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the current password with "C", waits 300 ms after the ACK, and writes the new password
    ''' padded to ten characters. Nothing is read back, so True means only that the bytes were
    ''' written.
    ''' </summary>
    Function ChangePassword(ByVal mPass As String, ByVal mNewPass As String) As Boolean
        If Len(mPass) > 10 Or Len(mNewPass) > 10 Then Return False
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "C")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Call Delay(300)
                SerialPort1.Write(mNewPass & Microsoft.VisualBasic.Space(10 - Len(mNewPass)))
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return True
            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Sends the clock as seven BCD bytes, seconds first; each value v becomes Int(v / 10) * 16 + v
    ''' Mod 10, so 47 becomes &amp;H47 = 71. The order is second, minute, hour, day of week
    ''' (DayOfWeek, 0 for Sunday through 6), day, month and year minus 2000. Only years 2000 to 2099
    ''' fit two BCD digits.
    ''' </summary>
    Function DownloadRTC(ByVal mPass As String, ByVal mT As Date) As Boolean
        Dim I As Integer
        Dim S As Integer
        Dim M As Integer
        Dim H As Integer
        Dim D As Integer
        Dim Mo As Integer
        Dim Y As Integer
        Dim temp(6) As Byte
        If Len(mPass) > 10 Then Return False
        Y = mT.Year - 2000
        temp(6) = Int(Y / 10) * 16 + Y Mod 10
        Mo = mT.Month
        temp(5) = Int(Mo / 10) * 16 + Mo Mod 10
        D = mT.Day
        temp(4) = Int(D / 10) * 16 + D Mod 10
        I = mT.DayOfWeek
        temp(3) = Int(I / 10) * 16 + I Mod 10
        H = mT.Hour
        temp(2) = Int(H / 10) * 16 + H Mod 10
        M = mT.Minute
        temp(1) = Int(M / 10) * 16 + M Mod 10
        S = mT.Second
        temp(0) = Int(S / 10) * 16 + S Mod 10

        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "R")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Call Delay(300)
                ' The seven bytes go out 300 ms after the ACK; no reply is awaited.
                SerialPort1.Write(temp, 0, 7)
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return True
            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one byte of minutes after the "A" command; values above 60 return False before the
    ''' port opens.
    ''' </summary>
    Function AutoPowerOff(ByVal mPass As String, ByVal PowerOffMinutes As Integer) As Boolean
        If PowerOffMinutes > 60 Then Return False
        If Len(mPass) > 10 Then Return False
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "A")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Call Delay(300)
                ' Write(String) encodes the character with the port's Encoding; every accepted
                ' value from 0 to 60 is below 128, so it goes out as a single byte equal to the
                ' number.
                SerialPort1.Write(Chr(PowerOffMinutes))
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return True
            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends one byte after "L". Values 61 to 254 are rejected before the port opens, while 0 to 60
    ''' and 255 are sent as given.
    ''' </summary>
    Function LCDBackLight(ByVal mPass As String, ByVal InTurnTimeInterval As Integer) As Boolean
        Dim B(1) As Byte
        If Len(mPass) > 10 Then Return False
        B(0) = InTurnTimeInterval
        If InTurnTimeInterval > 60 And InTurnTimeInterval < 255 Then Return False
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "L")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Call Delay(300)
                SerialPort1.Write(B, 0, 1)
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return True
            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends Hz as one byte after "B". There is no range check, so the caller must pass 0 to 255
    ''' for the assignment to the byte to succeed.
    ''' </summary>
    Function BuzzerHz(ByVal mPass As String, ByVal Hz As Integer) As Boolean
        Dim B(1) As Byte
        If Len(mPass) > 10 Then Return False
        B(0) = Hz
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "B")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Call Delay(300)
                SerialPort1.Write(B, 0, 1)
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return True
            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence as BuzzerHz, with "T" as the command letter.
    ''' </summary>
    Function TestBuzzer(ByVal mPass As String, ByVal Hz As Integer) As Boolean
        Dim B(1) As Byte
        If Len(mPass) > 10 Then Return False
        B(0) = Hz
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "T")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Call Delay(300)
                SerialPort1.Write(B, 0, 1)
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return True
            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes a kernel image of 65536 or 262144 bytes; any other length returns False before the
    ''' port opens. The 65536-byte image uses "N", is transformed twice and is sent in 256-byte
    ''' blocks, each block after the first waiting for an ACK. The 262144-byte image uses "I", is
    ''' transformed once and is streamed without block ACKs. Both paths wait 10 s for a final ACK
    ''' and return True only when it arrives.
    ''' </summary>
    Function UpdateKernal(ByVal mPass As String, ByVal mPath As String) As Boolean
        Dim I As Integer
        Dim T As Byte
        Dim fInfo As System.IO.FileInfo
        Dim L As Long
        Dim K As Long
        Dim F As sfrmProgressBar = New sfrmProgressBar
        If Len(mPass) > 10 Then Return False
        ' GetFileInfo and Length run outside the Try, so mPath must name an existing file.
        fInfo = My.Computer.FileSystem.GetFileInfo(mPath)
        If fInfo.Length <> 262144 And fInfo.Length <> 65536 Then Return False
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()

            ' The 65536-byte branch returns on every path, so the code after it runs only for
            ' 262144-byte files.
            If fInfo.Length = 65536 Then
                SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "N")
                SerialPort1.ReadTimeout = 10000
                If SerialPort1.ReadByte = AscW(ACK) Then
                    Call Delay(100)
                    F.Show()
                    Dim data() As Byte = My.Computer.FileSystem.ReadAllBytes(mPath)
                    F.ProgressBar1.Maximum = 65536
                    F.Text = "Downloading Kernel " & mPath
                    F.ProgressBar1.Value = 0
                    L = data.GetUpperBound(0)
                    ' Start value for the per-block XOR counter used below.
                    I = &HFF
                    ' Reverses the array and inverts every byte in one pass: positions K and L - K
                    ' swap, and both are XORed with &HFF. With L = 65535 the loop runs K = 0 to
                    ' 32767, pairing 0 with 65535 up to 32767 with 32768, so each byte is handled
                    ' once.
                    For K = 0 To Int(L / 2)
                        T = data(K) Xor &HFF
                        data(K) = data(L - K) Xor &HFF
                        data(L - K) = T
                    Next
                    ' XORs each byte with a counter that restarts at &HFF at every multiple of 256
                    ' and falls by one per byte. Byte 0 gets &HFF, byte 1 &HFE, byte 255 &H00, and
                    ' byte 256 &HFF again.
                    For K = 0 To &HFFFF
                        If K Mod 256 = 0 Then I = &HFF
                        data(K) = data(K) Xor I
                        I = I - 1
                    Next
                    ' Sends the image one byte at a time. At every 256-byte boundary after the
                    ' first, the device must ACK within 5 s before the next block, so it receives
                    ' 256 blocks and 255 intermediate ACKs.
                    For K = 0 To F.ProgressBar1.Maximum - 1
                        If K Mod 256 = 0 And K <> 0 Then
                            SerialPort1.ReadTimeout = 5000
                            If SerialPort1.ReadByte <> AscW(ACK) Then
                                Select Case My.Application.Culture.EnglishName
                                    Case "Chinese (Taiwan)"
                                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                                    Case "Chinese (People's Republic of China)"
                                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                                    Case Else
                                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                                End Select
                                If SerialPort1.IsOpen Then SerialPort1.Close()
                                F.Close()
                                Return False
                            End If
                        End If
                        SerialPort1.Write(data, K, 1)
                        F.ProgressBar1.Value = K
                    Next
                    ' Final ACK after the last byte, with 10 s allowed.
                    SerialPort1.ReadTimeout = 10000
                    If SerialPort1.ReadByte() <> AscW(ACK) Then
                        F.Close()
                        If SerialPort1.IsOpen Then SerialPort1.Close()
                        Return False
                    End If
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    F.Close()
                    Return True
                Else
                    Select Case My.Application.Culture.EnglishName
                        Case "Chinese (Taiwan)"
                            MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                        Case "Chinese (People's Republic of China)"
                            MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                        Case Else
                            MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                    End Select
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    F.Close()
                    Return False
                End If
            End If

            ' Only 262144-byte files reach this point.
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "I")
            SerialPort1.ReadTimeout = 10000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Call Delay(100)
                F.Show()
                Dim data() As Byte = My.Computer.FileSystem.ReadAllBytes(mPath)
                ' 249856 is both the progress Maximum and the number of bytes sent, 12288 fewer
                ' than the file holds. After the reversal, the first 249856 positions hold the
                ' file's last 249856 bytes, inverted and in reverse order, so the file's first
                ' 12288 bytes are not sent.
                F.ProgressBar1.Maximum = 249856
                F.Text = "Downloading Kernel " & mPath
                F.ProgressBar1.Value = 0
                L = data.GetUpperBound(0)

                ' Same reverse-and-invert pass as for the small image (K = 0 to 131071 for L =
                ' 262143), without the counter XOR.
                For K = 0 To Int(L / 2)
                    T = data(K) Xor &HFF
                    data(K) = data(L - K) Xor &HFF
                    data(L - K) = T
                Next

                For K = 0 To F.ProgressBar1.Maximum - 1
                    SerialPort1.Write(data, K, 1)
                    F.ProgressBar1.Value = K
                Next
                SerialPort1.ReadTimeout = 10000
                If SerialPort1.ReadByte() <> AscW(ACK) Then
                    F.Close()
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    Return False
                End If
                If SerialPort1.IsOpen Then SerialPort1.Close()
                F.Close()
                Return True
            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                F.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            F.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends "V" and returns the device's reply as text, or "Invalid Password" or "Communications
    ''' Error"; callers tell these from a version only by comparing the text. It uses no
    ''' ReadTimeout. It polls BytesToRead until at least nine bytes are buffered or 3 s pass, then
    ''' takes everything buffered and acknowledges with ACK.
    ''' </summary>
    Function KernelVersion(ByVal mPass As String) As String
        Dim mReturn As String
        Dim RT As Object
        Dim Progress As sfrmProgressBar = New sfrmProgressBar
        If Len(mPass) > 10 Then Return "Invalid Password"
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "V")
            RT = My.Computer.Clock.TickCount
            ' The loop ends on nine bytes, but ReadExisting below takes all that has arrived, so
            ' the result can be longer than nine characters.
            Do While SerialPort1.BytesToRead < 9
                If My.Computer.Clock.TickCount - RT > 3000 Then
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    Progress.Close()
                    Return "Communications Error"
                End If
            Loop
            ' ReadExisting decodes with the port's Encoding, so bytes above 127 do not come
            ' through as themselves.
            mReturn = SerialPort1.ReadExisting()
            ' The host acknowledges the reply once it has read it.
            SerialPort1.Write(ACK)
            If SerialPort1.IsOpen Then SerialPort1.Close()
            Return mReturn
        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            Progress.Close()
            RaiseEvent CommunicationError()
            Return "Communications Error"
        End Try

    End Function
    ''' <summary>
    ''' Sends 13 setting bytes after "S", parsed from the first 26 characters of mSvalue as hex
    ''' pairs. The random fill of mRV is fully replaced, since all 13 indexes are written. mSvalue
    ''' must hold at least 26 characters; a shorter string makes Substring throw before the Try, so
    ''' the exception reaches the caller.
    ''' </summary>
    Function Settings(ByVal mPass As String, ByVal mSvalue As String) As Boolean
        Dim mRan As System.Random = New System.Random()
        Dim mRV(12) As Byte
        mRan.NextBytes(mRV)
        Dim I As Integer

        If Len(mPass) > 10 Then Return False
        For I = 1 To 25 Step 2
            mRV((I - 1) / 2) = Val("&H" & mSvalue.Substring(I - 1, 2))
        Next
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "S")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte() = AscW(ACK) Then
                Delay(300)
                ' All 13 bytes are written 300 ms after the ACK; no reply is read.
                SerialPort1.Write(mRV, 0, 13)
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return True
            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Receives the device's stored data into X. After "U" the device must answer ACK, then six
    ''' characters giving the length; the host sends ACK, reads that many bytes into X and sends ACK
    ''' again. Waits poll BytesToRead for up to 3 s, or 5 s of silence during the data. The user may
    ''' accept a partial transfer, so True does not prove X is complete.
    ''' </summary>
    Function ReceiveData(ByVal mPass As String, ByRef X() As Byte) As Boolean
        Dim I As Integer
        Dim mLen As Integer
        Dim temp As Integer
        Dim mD As String
        Dim rt As Object
        Dim Progress As sfrmProgressBar = New sfrmProgressBar

        ' An over-long password is reported to the user here before returning False.
        If Len(mPass) > 10 Then
            Select Case My.Application.Culture.EnglishName
                Case "Chinese (Taiwan)"
                    MsgBox("密碼錯誤！")
                Case "Chinese (People's Republic of China)"
                    MsgBox("密码错误！")
                Case Else
                    MsgBox("Invalid Password")
            End Select
            Return False
        End If
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "U")
            Progress.Text = "<<< Receiving data . . . . . ."
            Progress.Show()
            rt = My.Computer.Clock.TickCount

            ' Waits up to 3 s for the first reply byte, which must be ACK.
            Do While SerialPort1.BytesToRead <= 0
                If My.Computer.Clock.TickCount - rt > 3000 Then
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    Progress.Close()
                    Select Case My.Application.Culture.EnglishName
                        Case "Chinese (Taiwan)"
                            MsgBox("通訊錯誤！")
                        Case "Chinese (People's Republic of China)"
                            MsgBox("通讯错误！")
                        Case Else
                            MsgBox("Communications Error")
                    End Select

                    Return False
                End If
            Loop

            ' A first byte other than ACK closes the port, raises CommunicationError and shows the
            ' link-failure message.
            If SerialPort1.ReadByte = AscW(ACK) Then
                rt = My.Computer.Clock.TickCount
                ' Waits until more than five bytes are buffered; ReadExisting must then return
                ' exactly six characters, and a longer burst fails as a communications error.
                Do While SerialPort1.BytesToRead <= 5
                    If My.Computer.Clock.TickCount - rt > 3000 Then
                        If SerialPort1.IsOpen Then SerialPort1.Close()
                        Progress.Close()
                        Select Case My.Application.Culture.EnglishName
                            Case "Chinese (Taiwan)"
                                MsgBox("通訊錯誤！")
                            Case "Chinese (People's Republic of China)"
                                MsgBox("通讯错误！")
                            Case Else
                                MsgBox("Communications Error")
                        End Select

                        Return False
                    End If
                Loop
                mD = SerialPort1.ReadExisting
                If Len(mD) <> 6 Then
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    Progress.Close()
                    Select Case My.Application.Culture.EnglishName
                        Case "Chinese (Taiwan)"
                            MsgBox("通訊錯誤！")
                        Case "Chinese (People's Republic of China)"
                            MsgBox("通讯错误！")
                        Case Else
                            MsgBox("Communications Error")
                    End Select

                    Return False
                End If

                ' Each of the six characters is read as a digit by subtracting 48, and pairs form
                ' bytes as high * 16 + low, taken high byte first. "001234" gives ((0 * 16 + 0) *
                ' 256 + 1 * 16 + 2) * 256 + 3 * 16 + 4 = 18 * 256 + 52 = 4660.
                mLen = (((Asc(mD.Substring(0, 1)) - 48) * 16 + (Asc(mD.Substring(1, 1)) - 48)) * 256 + (Asc(mD.Substring(2, 1)) - 48) * 16 + (Asc(mD.Substring(3, 1)) - 48)) * 256 + (Asc(mD.Substring(4, 1)) - 48) * 16 + (Asc(mD.Substring(5, 1)) - 48)
                SerialPort1.Write(ACK)
                ' X is resized to mLen bytes; a length of 0 gives an empty array, the read loop is
                ' skipped, and the call returns True after the closing ACK.
                ReDim X(mLen - 1)
                Progress.ProgressBar1.Maximum = mLen
                I = 0
                rt = My.Computer.Clock.TickCount
                ' Reads whatever is buffered, never more than is still missing. The silence timer
                ' restarts whenever bytes arrive, so only 5 s without any data triggers the
                ' question below.
                Do While I < mLen
                    If SerialPort1.BytesToRead > 0 Then
                        temp = Math.Min(SerialPort1.BytesToRead, mLen - I)
                        I = I + SerialPort1.Read(X, I, temp)
                        rt = My.Computer.Clock.TickCount
                    End If
                    Progress.ProgressBar1.Value = I
                    ' After 5 s of silence the user chooses. Yes leaves the loop, sends ACK and
                    ' returns True with the unread tail of X left as zeros; No closes the port,
                    ' raises CommunicationError and returns False.
                    If My.Computer.Clock.TickCount - rt > 5000 Then
                        If MsgBox("May lose some datas, Do you want to continue?(Y/N) ", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            Exit Do
                        Else
                            If SerialPort1.IsOpen Then SerialPort1.Close()
                            RaiseEvent CommunicationError()
                            Select Case My.Application.Culture.EnglishName
                                Case "Chinese (Taiwan)"
                                    MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                                Case "Chinese (People's Republic of China)"
                                    MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                                Case Else
                                    MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                            End Select
                            Progress.Close()
                            Return False
                        End If
                    End If
                Loop
                ' Closing ACK, sent after the loop ends normally or after the user accepts a
                ' partial read.
                SerialPort1.Write(ACK)
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Progress.ProgressBar1.Value = Progress.ProgressBar1.Maximum
                Progress.Close()
                Return True
            Else
                If SerialPort1.IsOpen Then SerialPort1.Close()
                RaiseEvent CommunicationError()
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                Progress.Close()
                Return False
            End If

        Catch ex As System.Exception
            ' An exception, for example a port failure, also lets the user choose; Yes returns
            ' True even though X may be unfilled or not yet resized.
            If SerialPort1.IsOpen Then SerialPort1.Close()
            Progress.Close()
            RaiseEvent CommunicationError()
            If MsgBox("May lose some datas, Do you want to continue?(Y/N) ", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Return True
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends a value of 0 to 9999 after "P" as two bytes, high first: 1234 gives 4 and 210 (4 * 256
    ''' + 210).
    ''' </summary>
    Function Prompting(ByVal mPass As String, ByVal RecordPrompting As Integer) As Boolean
        Dim B(1) As Byte
        If Len(mPass) > 10 Then Return False
        B(0) = Int(RecordPrompting / 256)
        B(1) = RecordPrompting And 255
        If RecordPrompting > 9999 Or RecordPrompting < 0 Then Return False
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "P")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Call Delay(300)
                SerialPort1.Write(B, 0, 2)
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return True
            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends one byte of 0 to 99 after "Y"; other values return False before the port opens.
    ''' </summary>
    Function KeypadLED(ByVal mPass As String, ByVal LightOnTimeInterval As Integer) As Boolean
        Dim B(1) As Byte
        If Len(mPass) > 10 Then Return False
        B(0) = LightOnTimeInterval
        If LightOnTimeInterval > 99 Or LightOnTimeInterval < 0 Then Return False
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "Y")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Call Delay(300)
                SerialPort1.Write(B, 0, 1)
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return True
            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns one character code into the bytes sent to the device. Codes up to 128 pass through as
    ''' one byte. Larger codes are split into little-endian UTF-16 bytes, as Encoding.Unicode
    ''' expects, and converted to the code page picked by the culture's English name; &amp;H4E2D,
    ''' for example, becomes B = {&amp;H2D, &amp;H4E} before conversion. A culture with no matching
    ''' page gets "?" (&amp;H3F). Callers treat a zero Bx(1) as a one-byte result and write Bx(0)
    ''' first.
    ''' </summary>
    Private Function ConvertCode(ByVal mT As Integer) As Byte()
        Dim B(1) As Byte
        Dim Bx(1) As Byte
        If mT > 128 Then
            B(1) = Int(mT / 256)
            B(0) = mT And 255

            Select Case My.Application.Culture.EnglishName
                Case "Chinese (Taiwan)"
                    Bx = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.GetEncoding("big5"), B)
                Case "Chinese (People's Republic of China)"
                    Bx = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.GetEncoding("gb2312"), B)
                Case "Japanese (Japan)"
                    Bx = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.GetEncoding("shift_jis"), B)
                Case "Korean (Korea)"
                    Bx = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.GetEncoding("ks_c_5601-1987"), B)
                Case Else
                    ' Other cultures are matched by the first two letters of their English name,
                    ' so the choice applies to every culture whose name starts with those letters.
                    Select Case My.Application.Culture.EnglishName.Substring(0, 2)
                        Case "Cz"
                            Bx = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.GetEncoding("Windows-1250"), B)
                        Case "Ge"
                            Bx = System.Text.Encoding.Convert(System.Text.Encoding.Unicode, System.Text.Encoding.GetEncoding("Windows-1252"), B)
                        Case Else
                            Bx(1) = 0
                            Bx(0) = &H3F
                            Return Bx
                    End Select
            End Select
            ' A character that the code page holds in one byte, or sends as "?", converts to a
            ' single byte. Bx keeps two elements so the callers' test of Bx(1) reads it as zero.
            ReDim Preserve Bx(1)
            Return Bx
        Else
            Bx(1) = 0
            Bx(0) = mT
            Return Bx
        End If
    End Function

    ''' <summary>
    ''' Sends one byte after "D"; only &amp;H80 and 0 are accepted, and anything else returns False
    ''' before the port opens.
    ''' </summary>
    Function Delection(ByVal mPass As String, ByVal OnOff As Integer) As Boolean
        Dim B(1) As Byte
        If Len(mPass) > 10 Then Return False
        B(0) = OnOff
        If OnOff <> &H80 And OnOff <> 0 Then Return False
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "D")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Call Delay(300)
                SerialPort1.Write(B, 0, 1)
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return True
            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' User table from the last UserList call: Us holds each ID, and L and P hold the low and high
    ''' nibbles of the entry's 16th byte. They are Public Shared, so all instances share them and
    ''' they can be reached without an instance; P(64) receives the table's final byte.
    ''' </summary>
    Public Shared Us(64) As String
    Public Shared L(64) As Byte
    Public Shared P(64) As Byte
    ''' <summary>
    ''' Reads the user table with "H", makes the user log in against it, lets them edit it, and
    ''' writes it back with "h". It returns "OK", "Cancel", "Invalid ID", "Invalid Password" or
    ''' "Communications Error". The table travels with each byte XORed with &amp;HFF in both
    ''' directions. Entries are 16 bytes: up to 15 ID characters, zero-padded, then a byte split
    ''' into L (low nibble) and P (high nibble).
    ''' </summary>
    Public Function UserList(ByVal mPass As String) As String
        Dim I As Integer, J As Integer, mS As String
        Dim UserListDialog As New sfrmUserList
        Dim rt As Object
        Dim mChanged As Boolean
        If Len(mPass) > 10 Then Return "Invalid Password"
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With

            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "H")
            rt = My.Computer.Clock.TickCount
            Do While SerialPort1.BytesToRead <= 0
                If My.Computer.Clock.TickCount - rt > 3000 Then
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    Return "Communications Error"
                End If
            Loop

            ' The reply to "H" must be ACK before the table bytes arrive.
            If SerialPort1.ReadByte <> AscW(ACK) Then
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return "Communications Error"
            End If

            ' UD and the shared arrays are cleared, so no entry from an earlier call survives into
            ' this one.
            For I = 0 To 1024
                UD(I) = 0
            Next
            For I = 0 To 64
                Us(I) = ""
                L(I) = 0
                P(I) = 0
            Next
            ' Reads 1025 bytes, each with its own 3 s wait, and undoes the XOR with &HFF; the
            ' device must send one byte beyond the 64 entries.
            For I = 0 To 1024
                rt = My.Computer.Clock.TickCount
                Do While SerialPort1.BytesToRead <= 0
                    If My.Computer.Clock.TickCount - rt > 3000 Then
                        If SerialPort1.IsOpen Then SerialPort1.Close()
                        Return "Communications Error"
                    End If
                Loop
                UD(I) = SerialPort1.ReadByte Xor &HFF
            Next I
            ' The 1025th byte goes to P(64); it is not part of the 1024 bytes written back.
            P(64) = UD(1024)
            ' If the first entry's first byte is zero, the table counts as empty: no login is
            ' asked, and the edit dialog opens directly.
            If UD(0) <> 0 Then
                ' Zero bytes are skipped, so an ID is made of its non-zero characters. After the
                ' inner loop J is 15, so I * 16 + J addresses the entry's 16th byte: &H25 gives L
                ' = 5 and P = 2.
                For I = 0 To 63
                    mS = ""
                    For J = 0 To 14
                        If UD(I * 16 + J) <> 0 Then mS = mS + Chr(UD(I * 16 + J))
                        Us(I) = mS
                    Next J
                    L(I) = UD(I * 16 + J) And &HF
                    P(I) = Int(UD(I * 16 + J) / 16)
                Next
                ' Up to four login attempts: J counts them, and the check at the bottom returns
                ' "Invalid ID" once J passes 3. An empty answer, including a cancelled InputBox,
                ' returns "Cancel".
                J = 0
                Do
                    J = J + 1

                    Select Case My.Application.Culture.EnglishName
                        Case "Chinese (Taiwan)"
                            mS = InputBox("請輸入用戶帳號： ", "Login")
                        Case "Chinese (People's Republic of China)"
                            mS = InputBox("请输入用户账号： ", "Login")
                        Case Else
                            mS = InputBox("Your User ID : ", "Login")
                    End Select

                    If mS = "" Then
                        Return "Cancel"
                    End If

                    ' A fixed ID written in the code ends the login at once without a table match,
                    ' and the dialog below then opens.
                    If mS = "MASTER_USER_ID" Then
                        Exit Do
                    End If

                    ' The first entry whose ID matches decides. An entry with L = 0 logs in and
                    ' goes on to the dialog. A match with any other L asks only for a new ID,
                    ' stores it unless the answer is empty, and skips the dialog through mChanged.
                    For I = 0 To 63
                        If mS = Us(I) And L(I) = 0 Then
                            Exit Do
                        End If

                        If mS = Us(I) Then
                            Select Case My.Application.Culture.EnglishName
                                Case "Chinese (Taiwan)"
                                    mS = InputBox("請輸入新的用戶帳號： ", "修改用戶帳號", Us(I))
                                Case "Chinese (People's Republic of China)"
                                    mS = InputBox("请输入新的用户账号： ", "修改用户账号", Us(I))
                                Case Else
                                    mS = InputBox("Enter your new User ID : ", "Change User ID", Us(I))
                            End Select
                            If mS <> "" Then
                                Us(I) = mS
                            End If
                            mChanged = True
                            Exit Do
                        End If
                    Next
                    If J > 3 Then
                        If SerialPort1.IsOpen Then SerialPort1.Close()
                        Return "Invalid ID"
                    End If
                Loop
            End If

            ' The dialog is modal and shown only when no ID was renamed; Cancel returns before
            ' anything is written, so the table on the device stays as it was.
            If Not mChanged Then
                UserListDialog.ShowDialog()
                If UserListDialog.DialogResult = DialogResult.Cancel Then
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    Return "Cancel"
                End If
            End If

            ' Rebuilds the 1024 bytes from the shared arrays. Each non-empty ID is written as its
            ' first 15 characters through Asc, zero-padded, and byte 15 packs L in the low nibble
            ' and P in the high one: L = 5, P = 2 gives &H25. An empty ID gives 16 zero bytes, so
            ' its L and P are dropped.
            For I = 0 To 63
                If Us(I) <> "" Then
                    For J = 0 To 14
                        If J >= Us(I).Length Then
                            UD(I * 16 + J) = 0
                        Else
                            UD(I * 16 + J) = Asc(Us(I).Substring(J, 1))
                        End If
                    Next J
                    UD(I * 16 + J) = ((L(I) Or (P(I) * 16)) And 255)
                Else
                    For J = 0 To 14
                        UD(I * 16 + J) = 0
                    Next J
                    UD(I * 16 + J) = 0
                End If
            Next
            ' Applies the same XOR with &HFF used on reading; UD(1024) is left unchanged and is
            ' not sent.
            For I = 0 To 1023
                UD(I) = UD(I) Xor &HFF
            Next

            ' The write command "h" goes out on the still-open port and needs its own ACK before
            ' the table follows.
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "h")

            rt = My.Computer.Clock.TickCount
            Do While SerialPort1.BytesToRead <= 0
                If My.Computer.Clock.TickCount - rt > 3000 Then
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    Return "Communications Error"
                End If
            Loop

            If SerialPort1.ReadByte <> AscW(ACK) Then
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return "Communications Error"
            End If

            ' Only the 1024 table bytes are written and no reply is awaited, so "OK" means they
            ' were sent.
            SerialPort1.Write(UD, 0, 1024)
            If SerialPort1.IsOpen Then SerialPort1.Close()
            Return "OK"
        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return "Communications Error"
        End Try

    End Function

    ''' <summary>
    ''' Sends a key of up to 12 characters after "Z", then waits up to 10 s for the device's reply
    ''' and returns True only if that reply is ACK. A different reply or the timeout returns False
    ''' without a message.
    ''' </summary>
    Function ProductKey(ByVal mPass As String, ByVal mKey As String) As Boolean
        Dim R As Object
        If Len(mPass) > 10 Or mKey.Length > 12 Then Return False
        If SerialPort1.IsOpen Then SerialPort1.Close()
        Try
            With SerialPort1
                .PortName = mPortName
                .BaudRate = mBaudRate
                .Parity = IO.Ports.Parity.None
                .DataBits = 8
                .StopBits = IO.Ports.StopBits.One
            End With
            SerialPort1.Open()
            SerialPort1.Write(mPass & Microsoft.VisualBasic.Space(10 - Len(mPass)) & "Z")
            SerialPort1.ReadTimeout = 3000

            If SerialPort1.ReadByte = AscW(ACK) Then
                Call Delay(300)
                ' Written through Write(String), so the key is encoded with the port's Encoding.
                SerialPort1.Write(mKey)
                R = My.Computer.Clock.TickCount
                Do While SerialPort1.BytesToRead <= 0
                    If My.Computer.Clock.TickCount - R > 10000 Then
                        If SerialPort1.IsOpen Then SerialPort1.Close()
                        Return False
                    End If
                Loop
                If SerialPort1.ReadByte <> AscW(ACK) Then
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    Return False
                Else
                    If SerialPort1.IsOpen Then SerialPort1.Close()
                    Return True
                End If

            Else
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("無法建立連線！   " & ControlChars.CrLf & "請檢查連接線路以及  " & ControlChars.CrLf & "確認 BCP-8000 是否正常開機與設定。")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("无法建立联机！   " & ControlChars.CrLf & "请检查连接线路以及  " & ControlChars.CrLf & "确认 BCP-8000 是否正常开机与设定。")
                    Case Else
                        MsgBox("Communications failed to establish.   " & ControlChars.CrLf & "Check physical connections and  " & ControlChars.CrLf & "make sure BCP-8000 is powered up.")
                End Select
                If SerialPort1.IsOpen Then SerialPort1.Close()
                Return False
            End If

        Catch ex As System.Exception
            If SerialPort1.IsOpen Then SerialPort1.Close()
            RaiseEvent CommunicationError()
            Return False
        End Try

    End Function

End Class
