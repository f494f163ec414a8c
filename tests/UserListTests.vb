Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Tests the user-list editor by calling Control.UserList, answering each dialog it opens with one
''' scripted step in order, and then checking the returned string, the commands sent to the fake
''' terminal and the bytes left in Terminal.UserTable. Every save shows up as the command pair H
''' then h, and a run that writes nothing shows only H. Partitions are the letters A, B, C and so
''' on, stored as 0, 1, 2, and access level 0 is listed as "Admin". The sfrmNewID dialog is also
''' driven directly, through values set on ControlBCP8000 before it opens.
''' </summary>
Public Class UserListTests
    Inherits TerminalTest

    ' A table entry as the terminal holds it: the ID in 15 bytes, then partition * 16 + level.
    Private Shared Function Entry(ByVal id As String, ByVal level As Integer, ByVal partition As Integer) As Byte()
        Return Text.Encoding.ASCII.GetBytes(id.PadRight(15, ChrW(0))).Concat({CByte(partition * 16 + level)}).ToArray()
    End Function

    ''' <summary>
    ''' Gives the terminal three partitions and fills slots 0 and 1: 1001 is an Admin in partition
    ''' A, and 2002 has level 2 in partition B.
    ''' </summary>
    Private Sub HoldUsers()
        Terminal.Partitions = 3
        Entry("1001", 0, 0).Concat(Entry("2002", 2, 1)).ToArray().CopyTo(Terminal.UserTable, 0)
    End Sub

    Private Shared Function Grid(ByVal f As Form) As DataGridView
        Return Dialogs.Find(Of DataGridView)(f, "DataGridView1")
    End Function

    ''' <summary>
    ''' The steps are used in order, one for each dialog that UserList shows, and Done fails the
    ''' test if any step was never used.
    ''' </summary>
    Private Function Call_(ByVal ParamArray steps As Action(Of Form)()) As String
        Using d As New Dialogs(steps)
            Call_ = Control.UserList("")
            Assert.True(d.Done)
        End Using
    End Function

    <Fact>
    Public Sub EmptyTableOpensTheDialogAndWritesTheUsersEntered()
        Terminal.Partitions = 2
        Assert.Equal("OK", Call_(Sub(f)
                                     Grid(f).Rows.Add({"1001", "A", "Admin"})
                                     Grid(f).Rows.Add({"1002", "B", "2"})
                                     Dialogs.Click(f, "OK")
                                 End Sub))
        AssertCommands("H"c, "h"c)
        ' The 992 zero bytes after the two 16-byte entries give a 1024-byte table, so every slot
        ' after those written is cleared.
        Assert.Equal(Entry("1001", 0, 0).Concat(Entry("1002", 2, 1)).Concat(New Byte(991) {}), Terminal.UserTable)
    End Sub

    <Fact>
    Public Sub AdminLoginOpensTheDialogWithTheUsersAndExitWritesNothing()
        HoldUsers()
        Dim rows As New List(Of String)
        ' Entering the Admin ID 1001 at the login opens the grid with every stored user in it.
        Assert.Equal("Cancel", Call_(Sub(f) Dialogs.Type(f, "1001"),
                                     Sub(f)
                                         For Each r As DataGridViewRow In Grid(f).Rows
                                             ' Only the first three cells are read: the ID, the
                                             ' partition letter and the level.
                                             If Not r.IsNewRow Then rows.Add(String.Join(" ", r.Cells.Cast(Of DataGridViewCell).Take(3).Select(Function(c) c.Value)))
                                         Next
                                         Dialogs.Click(f, "Exit")
                                     End Sub))
        Assert.Equal({"1001 A Admin", "2002 B 2"}, rows)
        AssertCommands("H"c)
    End Sub

    <Fact>
    Public Sub ClearingAnIDKeepsTheUsersAfterItInTheNextSlots()
        HoldUsers()
        ' Byte 32 is the start of slot 2, so the table now holds three users.
        Entry("3003", 0, 1).CopyTo(Terminal.UserTable, 32)
        Assert.Equal("OK", Call_(Sub(f) Dialogs.Type(f, "1001"),
                                 Sub(f)
                                     ' When row 1 has a blank ID, that user is dropped and 3003 is
                                     ' moved up from slot 2 to slot 1.
                                     Grid(f).Rows(1).Cells(0).Value = ""
                                     Dialogs.Click(f, "OK")
                                 End Sub))
        AssertCommands("H"c, "h"c)
        Assert.Equal(Entry("1001", 0, 0).Concat(Entry("3003", 0, 1)).Concat(New Byte(991) {}), Terminal.UserTable)
    End Sub

    <Fact>
    Public Sub UserLoginAsksForANewIDAndWritesIt()
        HoldUsers()
        ' Logging in as the non-admin 2002 opens the new-ID prompt rather than the grid, and the
        ' level and partition of that slot stay the same.
        Assert.Equal("OK", Call_(Sub(f) Dialogs.Type(f, "2002"), Sub(f) Dialogs.Type(f, "2345")))
        AssertCommands("H"c, "h"c)
        Assert.Equal(Entry("1001", 0, 0).Concat(Entry("2345", 2, 1)).Concat(New Byte(991) {}), Terminal.UserTable)
    End Sub

    <Fact>
    Public Sub UnknownIDsAndCancelAtTheLoginWriteNothing()
        HoldUsers()
        ' Four unknown IDs in a row end with "Invalid ID". Neither this call nor the Cancel call
        ' writes anything, so only two H commands are sent.
        Assert.Equal("Invalid ID", Call_(Sub(f) Dialogs.Type(f, "9"), Sub(f) Dialogs.Type(f, "8"), Sub(f) Dialogs.Type(f, "7"), Sub(f) Dialogs.Type(f, "6")))
        Assert.Equal("Cancel", Call_(Sub(f) Dialogs.Click(f, "Cancel")))
        AssertCommands("H"c, "H"c)
    End Sub

    <Fact>
    Public Sub SavingWithNoAdminShowsTheRuleAndKeepsTheDialogOpen()
        Using d As New Dialogs(Sub(f)
                                   Grid(f).Rows.Add({"1001", "A", "2"})
                                   Dialogs.Click(f, "OK")
                               End Sub,
                               Sub(f) Dialogs.Click(f, "OK"),
                               Sub(f) Dialogs.Click(f, "Exit"))
            Assert.Equal("Cancel", Control.UserList(""))
            ' The first OK is refused with the Admin rule. The second step closes that message,
            ' and Exit then returns Cancel without writing anything.
            Assert.Equal({"User Security List", "Please at least assign one 'Admin'", "User Security List"}, d.Messages)
        End Using
        AssertCommands("H"c)
    End Sub

    <Fact>
    Public Sub OnePartitionTerminalSavesEveryUserInPartitionA()
        Terminal.Partitions = 1
        Assert.Equal("OK", Call_(Sub(f)
                                     ' With a single partition the partition column is hidden, and
                                     ' every row is saved in partition 0 whatever its letter cell
                                     ' holds.
                                     Assert.False(Grid(f).Columns(1).Visible)
                                     Grid(f).Rows.Add({"1001", Nothing, "Admin"})
                                     Grid(f).Rows.Add({"1002", Nothing, "3"})
                                     Dialogs.Click(f, "OK")
                                 End Sub))
        AssertCommands("H"c, "h"c)
        Assert.Equal(Entry("1001", 0, 0).Concat(Entry("1002", 3, 0)).Concat(New Byte(991) {}), Terminal.UserTable)
    End Sub

    <Fact>
    Public Sub NewIDDialogEditsTheUserAndPartition()
        ControlBCP8000.mI = 3
        ControlBCP8000.Us(3) = "1234"
        ControlBCP8000.P(3) = 2
        Dim shown As New List(Of String)
        Using d As New Dialogs(Sub(f)
                                   ' Partition 2 is shown as the letter C.
                                   shown.Add(Dialogs.Find(Of TextBox)(f, "TextBox1").Text & " " & Dialogs.Find(Of ComboBox)(f, "ComboBox1").Text)
                                   ' Clicking OK with an empty ID keeps the dialog open, and the
                                   ' next step finds the text box showing 1234 again.
                                   Dialogs.Find(Of TextBox)(f, "TextBox1").Text = ""
                                   Dialogs.Click(f, "OK")
                               End Sub,
                               Sub(f)
                                   shown.Add(Dialogs.Find(Of TextBox)(f, "TextBox1").Text)
                                   Dialogs.Find(Of TextBox)(f, "TextBox1").Text = "5678"
                                   ' The letter E is saved as partition 4.
                                   Dialogs.Find(Of ComboBox)(f, "ComboBox1").SelectedItem = "E"
                                   Dialogs.Click(f, "OK")
                               End Sub)
            Assert.Equal(DialogResult.OK, New sfrmNewID().ShowDialog())
            Assert.True(d.Done)
        End Using
        Assert.Equal({"1234 C", "1234"}, shown)
        Assert.Equal("5678", ControlBCP8000.Us(3))
        Assert.Equal(4, ControlBCP8000.P(3))
    End Sub
End Class
