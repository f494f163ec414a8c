''' <summary>
''' Edits one entry of the shared Us and P arrays, chosen by mI. On load, the form shows Us(mI) and
''' shows P(mI) as a letter. OK writes both back unless the ID box is empty.
''' </summary>
Public Class sfrmNewID

    ' 對話方塊設定成像是接受時，例如 ' 這就是 OK 按鈕的方法。

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' An empty ID is refused: the old Us(mI) is put back and selected for retyping, and the
        ' dialog stays open.
        If Me.TextBox1.Text = "" Then
            Me.TextBox1.Text = Us(mI)
            Me.TextBox1.SelectionStart = 0
            Me.TextBox1.SelectionLength = Me.TextBox1.Text.Length
            Me.TextBox1.Focus()
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Us(mI) = Me.TextBox1.Text
            ' Only the first character of the letter is read and turned back into a number, so "C"
            ' gives 67 - 65 = 2.
            P(mI) = Asc(Me.ComboBox1.Text) - 65
            Me.Close()
        End If
    End Sub

    ' 對話方塊設定成像是取消時，例如 ' 這就是取消按鈕的方法。

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub sfrmNewID_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim mCulture As String = My.Application.Culture.EnglishName
        If mCulture = "Chinese (Taiwan)" Then
            Me.Label1.Text = "新用戶帳號："
            Me.Label2.Text = "工作區："
            Me.OK_Button.Text = "確定"
            Me.Cancel_Button.Text = "離開"
        ElseIf mCulture = "Chinese (People's Republic of China)" Then
            Me.Label1.Text = "新用户账号："
            Me.Label2.Text = "工作区："
            Me.OK_Button.Text = "确定"
            Me.Cancel_Button.Text = "离开"
        Else
            Me.Label1.Text = "Your New User ID:"
            Me.Label2.Text = "Partition:"
        End If
        Me.TextBox1.Text = Us(mI)
        ' This is the reverse of the OK mapping: a P(mI) of 2 shows "C".
        Me.ComboBox1.Text = Chr(65 + P(mI))
    End Sub
End Class
