Imports Npgsql

''' <summary>対象店舗の選択。mintTenpo_Max は選ばれた店舗の数。</summary>
Public Class frm店舗選択
    Inherits Form

    Public mcnnMate As NpgsqlConnection
    Public gobjcommDB As clsCommDB.clsCommDB
    Public mstr名称 As String
    ''' <summary>
    ''' Changed only by 決定 and by subProc_Ｇ全解除, so cancelling the dialog keeps the previous count.
    ''' </summary>
    Public mintTenpo_Max As Integer
    Friend WithEvents lstTenpo As New CheckedListBox With {.Bounds = New Rectangle(12, 12, 300, 300), .CheckOnClick = True}
    Friend WithEvents btnOK As New Button With {.Text = "決定", .Bounds = New Rectangle(12, 320, 96, 28), .DialogResult = DialogResult.OK}
    Private ReadOnly btnCancel As New Button With {.Text = "取消", .Bounds = New Rectangle(216, 320, 96, 28), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.ClientSize = New Size(324, 360)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.AddRange({lstTenpo, btnOK, btnCancel})
        Me.CancelButton = btnCancel
    End Sub

    Private Sub frm店舗選択_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = mstr名称
        ' Stores are loaded only on the first Load; later showings keep the items and their
        ' checks.
        If lstTenpo.Items.Count > 0 Then Exit Sub
        Using cmd As New NpgsqlCommand("SELECT cd, name FROM tenpo WHERE kaisya = @k ORDER BY cd", mcnnMate)
            ' Only the stores of the company in gintIni会社 are listed, in code order.
            cmd.Parameters.AddWithValue("k", gintIni会社)
            Using rdr = cmd.ExecuteReader()
                While rdr.Read()
                    ' Each item starts with the code padded to five digits, so code 12 shows as
                    ' "00012 name".
                    lstTenpo.Items.Add(Format(rdr.GetInt32(0), "00000") & " " & rdr.GetString(1))
                End While
            End Using
        End Using
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        mintTenpo_Max = lstTenpo.CheckedItems.Count
    End Sub

    ''' <summary>
    ''' Unchecks every store and zeros the count, without the dialog needing to be shown.
    ''' </summary>
    Public Sub subProc_Ｇ全解除()
        For intI As Integer = 0 To lstTenpo.Items.Count - 1
            lstTenpo.SetItemChecked(intI, False)
        Next
        mintTenpo_Max = 0
    End Sub
End Class
