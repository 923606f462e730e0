''' <summary>設定 (Shift+F5): 対象店舗を gFrm店舗選択 で設定する。</summary>
Public Class FrmH0791QFAA_設定
    Inherits Form

    Friend WithEvents btn店舗 As New Button With {.Text = "対象店舗", .Bounds = New Rectangle(12, 12, 120, 32)}
    Private ReadOnly lbl店舗 As New Label With {.Bounds = New Rectangle(140, 18, 200, 24)}
    Private ReadOnly btnClose As New Button With {.Text = "閉じる", .Bounds = New Rectangle(244, 56, 96, 28), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = "設定"
        Me.ClientSize = New Size(352, 96)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.AddRange({btn店舗, lbl店舗, btnClose})
        Me.CancelButton = btnClose
    End Sub

    ''' <summary>
    ''' Runs on Load and again after the store dialog closes, so the label always shows the shared
    ''' selector's current name and checked count.
    ''' </summary>
    Private Sub subDisp() Handles Me.Load
        lbl店舗.Text = gFrm店舗選択.mstr名称 & " : " & gFrm店舗選択.mintTenpo_Max & " 店舗"
    End Sub

    Private Sub btn店舗_Click(sender As Object, e As EventArgs) Handles btn店舗.Click
        ' gFrm店舗選択 is one shared instance, so checks persist between showings, and its count
        ' changes only when 決定 is pressed.
        gFrm店舗選択.ShowDialog()
        subDisp()
    End Sub
End Class
