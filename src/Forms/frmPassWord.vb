''' <summary>パスワード入力。入力された番号を mintPassWord に返す (取消は 0)。</summary>
Public Class frmPassWord
    Inherits Form

    ''' <summary>
    ''' Zeroed when the form is shown and set only by OK, so a cancel returns 0.
    ''' </summary>
    Public mintPassWord As Integer
    Friend WithEvents txtPassWord As New TextBox With {.PasswordChar = "*"c, .Bounds = New Rectangle(16, 16, 200, 24)}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Bounds = New Rectangle(16, 52, 96, 28), .DialogResult = DialogResult.OK}
    Private ReadOnly btnCancel As New Button With {.Text = "取消", .Bounds = New Rectangle(120, 52, 96, 28), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = "パスワード"
        Me.ClientSize = New Size(232, 92)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.AddRange({txtPassWord, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    Private Sub frmPassWord_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Clears the previous value and text before entry so an earlier input cannot leak into
        ' this one.
        mintPassWord = 0
        txtPassWord.Text = ""
        txtPassWord.Focus()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Val reads the leading number and CInt rounds it: "123abc" gives 123, "12.7" gives 13,
        ' and text starting with a letter gives 0.
        mintPassWord = CInt(Val(txtPassWord.Text))
    End Sub
End Class
