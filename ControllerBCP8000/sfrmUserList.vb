''' <summary>
''' Edits a table of up to 64 user entries, kept in the arrays Us, L and P, through a grid with an
''' ID column, a letter column and a level column. On load, entries are copied into rows until the
''' first empty ID, with index 0 shown as "A" and level 0 shown as "Admin". OK requires at least one
''' Admin row, drops rows with a blank ID and writes the grid back over all 64 slots. Cancel closes
''' without touching the arrays, and edits outside the letter column warn about IDs that are not all
''' digits.
''' </summary>
Public Class sfrmUserList

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click

        Dim inb As Integer, chk As Boolean

        chk = False
        For inb = 0 To DataGridView1.Rows.Count - 1
            ' A row counts as admin when its ID is set and its level is "Admin" or blank, since a
            ' blank level is saved as 0.
            If DataGridView1.Rows(inb).Cells(0).Value <> "" And (DataGridView1.Rows(inb).Cells(2).Value = "Admin" Or DataGridView1.Rows(inb).Cells(2).Value = "") Then
                chk = True
            End If
        Next

        ' A count of 1 is taken to mean only the grid's new-entry row, so an empty list can be
        ' saved without an Admin.
        If chk = False And DataGridView1.Rows.Count > 1 Then
            Select Case My.Application.Culture.EnglishName
                Case "Chinese (Taiwan)"
                    MsgBox("最少要設定一位 'Admin'")
                Case "Chinese (People's Republic of China)"
                    MsgBox("最少要设定一位 'Admin'")
                Case Else
                    MsgBox("Please at least assign one 'Admin'")
            End Select
            Return
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        ' Rows whose User ID was cleared are dropped, so the users stay in consecutive slots:
        ' loading stops at the first empty slot, and an empty first slot reads as an empty table.
        For inb = DataGridView1.Rows.Count - 1 To 0 Step -1
            If DataGridView1.Rows(inb).Cells(0).Value = "" And Not DataGridView1.Rows(inb).IsNewRow Then DataGridView1.Rows.RemoveAt(inb)
        Next

        ' Every slot is written, so slots past the remaining rows are cleared and entries removed
        ' from the grid do not survive. The trailing new-entry row has an empty ID and is cleared
        ' the same way.
        For inb = 0 To 63
            If inb >= DataGridView1.Rows.Count Then
                Us(inb) = ""
                L(inb) = 0
                P(inb) = 0
            Else
                If DataGridView1.Rows(inb).Cells(0).Value = "" Then
                    Us(inb) = ""
                    L(inb) = 0
                    P(inb) = 0
                Else
                    Us(inb) = DataGridView1.Rows(inb).Cells(0).Value
                    ' "Admin" maps to 0 and other text goes through Val, so "3" gives 3.
                    ' Non-numeric text also gives 0 and reloads as "Admin".
                    L(inb) = IIf(DataGridView1.Rows(inb).Cells(2).Value = "Admin", 0, Val(DataGridView1.Rows(inb).Cells(2).Value))
                    If DataGridView1.Rows(inb).Cells(1).Value = "" Then
                        P(inb) = 0
                    Else
                        ' The first character's code minus 65 gives the index: "C" (67) gives 2,
                        ' and codes of 64 or less give 0. Load reverses this with Chr(65 + index).
                        P(inb) = IIf(Asc(DataGridView1.Rows(inb).Cells(1).Value) > 64, Asc(DataGridView1.Rows(inb).Cells(1).Value) - 65, 0)
                    End If
                End If
            End If
        Next

        Me.Close()

    End Sub

    ''' <summary>
    ''' The arrays are left as they were.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub


    Private Sub sfrmUserList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim inb As Integer

        Dim comboC As New DataGridViewComboBoxColumn
        With comboC
            .Width = 70
            .HeaderText = "Partition"
            .Items.Clear()
            ' P(64) sets how many letters are offered, for example 4 gives A to D. With 0 or 1
            ' only "A" is offered and the column is hidden, and a value outside 0 to 6 leaves the
            ' list empty.
            Select Case P(64)
                Case 0, 1
                    .Items.AddRange(New Object() {"A"})
                    .Visible = False
                Case 2
                    .Items.AddRange(New Object() {"A", "B"})
                Case 3
                    .Items.AddRange(New Object() {"A", "B", "C"})
                Case 4
                    .Items.AddRange(New Object() {"A", "B", "C", "D"})
                Case 5
                    .Items.AddRange(New Object() {"A", "B", "C", "D", "E"})
                Case 6
                    .Items.AddRange(New Object() {"A", "B", "C", "D", "E", "F"})
            End Select
        End With
        ' The designer's column 1 is swapped for this combo column at the same position, so the
        ' column indexes used elsewhere still hold.
        DataGridView1.Columns.RemoveAt(1)
        DataGridView1.Columns.Insert(1, comboC)

        Select Case My.Application.Culture.EnglishName
            Case "Chinese (Taiwan)"
                DataGridView1.Columns(0).HeaderText = "用戶帳號"
                DataGridView1.Columns(1).HeaderText = "工作區"
                DataGridView1.Columns(2).HeaderText = "等級"
                OK_Button.Text = "確定"
                Cancel_Button.Text = "離開"
            Case "Chinese (People's Republic of China)"
                DataGridView1.Columns(0).HeaderText = "用户账号"
                DataGridView1.Columns(1).HeaderText = "工作区"
                DataGridView1.Columns(2).HeaderText = "等级"
                OK_Button.Text = "确定"
                Cancel_Button.Text = "离开"
        End Select

        For inb = 0 To 63
            ' Loading stops at the first empty ID, which matches the consecutive layout OK writes.
            If Us(inb) = "" Then Exit For
            Dim row(3) As String
            row(0) = Us(inb)
            row(1) = Chr(65 + P(inb))
            row(2) = IIf(L(inb) = 0, "Admin", L(inb).ToString)
            DataGridView1.Rows.Add(row)
            ' Rows are added in order from index 0, so Rows(inb) is the row just added.
            DataGridView1.Rows(inb).Cells(1).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        Next


    End Sub

    Private Sub DataGridView1_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged

        Dim inb As Integer
        Dim row, col As Integer

        If (e.RowIndex < 0) Then Return
        col = e.ColumnIndex
        row = e.RowIndex

        ' Changes to the letter column and rows with a blank ID skip the digit check.
        If col = 1 Then Return
        If DataGridView1.Rows(row).Cells(0).Value = "" Then Return

        ' Each non-digit character raises its own message, so "a1b" warns twice. The cell is only
        ' selected and its value is kept, so this warns and does not reject the ID.
        For inb = 0 To DataGridView1.Rows(row).Cells(0).Value.ToString.Length - 1
            If Asc(DataGridView1.Rows(row).Cells(0).Value.ToString.Substring(inb, 1)) < Asc("0") Or Asc(DataGridView1.Rows(row).Cells(0).Value.ToString.Substring(inb, 1)) > Asc("9") Then
                Select Case My.Application.Culture.EnglishName
                    Case "Chinese (Taiwan)"
                        MsgBox("建議使用數字!!")
                    Case "Chinese (People's Republic of China)"
                        MsgBox("建议使用数字!!")
                    Case Else
                        MsgBox("Numeric only !!")
                End Select
                DataGridView1.Rows(row).Cells(0).Selected = True
            End If
        Next

    End Sub

End Class
