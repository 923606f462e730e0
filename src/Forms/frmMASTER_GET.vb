Imports Npgsql

Namespace frmMASTER_GET

    ''' <summary>マスタ検索。mintInMaster 14 = 会社の担当者。選ばれたコードを mlngOutCD に返す。</summary>
    Public Class mfrmMASTER_GET
        Inherits Form

        Public mobjCmn As clsCommDB.clsCommDB
        ''' <summary>
        ''' subList executes on this connection without opening it, so it must already be open when
        ''' the form loads.
        ''' </summary>
        Public mcnnMate As NpgsqlConnection
        ''' <summary>
        ''' Chooses the query that Load runs; any value other than 14 leaves the list empty.
        ''' </summary>
        Public mintInMaster As Integer
        Public mintInKaisya As Integer
        ''' <summary>
        ''' Each flag switches its code range filter on and adds its name to the condition label.
        ''' </summary>
        Public mblnInCond1_Flag, mblnInCond2_Flag As Boolean
        Public mstrInCond1_Name, mstrInCond2_Name As String
        Public mlngInCond1_From, mlngInCond1_To, mlngInCond2_From, mlngInCond2_To As Long
        ''' <summary>
        ''' Cleared on every Load and set only by a confirmed selection, so a cancel or close leaves
        ''' it False.
        ''' </summary>
        Public mblnOutFlag As Boolean
        Public mlngOutCD As Long

        Friend WithEvents lvwList As New ListView With {.View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False}
        Friend WithEvents btnOK As New Button With {.Text = "選択", .Size = New Size(96, 28)}
        Private ReadOnly btnCancel As New Button With {.Text = "取消", .Size = New Size(96, 28), .DialogResult = DialogResult.Cancel}
        Private ReadOnly lblCond As New Label With {.AutoSize = True}

        Public Sub New()
            Me.Text = "マスタ検索"
            Me.ClientSize = New Size(400, 440)
            Me.StartPosition = FormStartPosition.CenterScreen
            lvwList.Columns.Add("コード", 100)
            lvwList.Columns.Add("名称", 260)
            Me.Controls.AddRange({lvwList, btnOK, btnCancel, lblCond})
            Me.CancelButton = btnCancel
        End Sub

        Private Sub mfrmMASTER_GET_Load(sender As Object, e As EventArgs) Handles Me.Load
            mblnOutFlag = False
            ' With both flags on and names A and B, the label reads "A B"; with only the second
            ' flag on, it reads " B".
            lblCond.Text = If(mblnInCond1_Flag, mstrInCond1_Name, "") & If(mblnInCond2_Flag, " " & mstrInCond2_Name, "")
            lvwList.Items.Clear()
            Select Case mintInMaster
                Case 14
                    ' When a flag is False, NOT @f is true and that range is skipped; when it is
                    ' True, cd must fall within From to To inclusive.
                    subList("SELECT cd, name FROM tanto WHERE kaisya = @k AND (NOT @f1 OR cd BETWEEN @a1 AND @b1) AND (NOT @f2 OR cd BETWEEN @a2 AND @b2) ORDER BY cd")
            End Select
        End Sub

        Private Sub subList(ByVal strSQL As String)
            Using cmd As New NpgsqlCommand(strSQL, mcnnMate)
                cmd.Parameters.AddWithValue("k", mintInKaisya)
                cmd.Parameters.AddWithValue("f1", mblnInCond1_Flag)
                cmd.Parameters.AddWithValue("a1", mlngInCond1_From)
                cmd.Parameters.AddWithValue("b1", mlngInCond1_To)
                cmd.Parameters.AddWithValue("f2", mblnInCond2_Flag)
                cmd.Parameters.AddWithValue("a2", mlngInCond2_From)
                cmd.Parameters.AddWithValue("b2", mlngInCond2_To)
                Using rdr = cmd.ExecuteReader()
                    While rdr.Read()
                        ' The code is shown as text and later parsed back with CLng in the OK
                        ' handler.
                        lvwList.Items.Add(New ListViewItem({rdr.GetInt64(0).ToString(), rdr.GetString(1)}))
                    End While
                End Using
            End Using
        End Sub

        Private Sub mfrmMASTER_GET_Layout(sender As Object, e As LayoutEventArgs) Handles Me.Layout
            lblCond.Location = New Point(8, 8)
            lvwList.SetBounds(8, 32, ClientSize.Width - 16, ClientSize.Height - 76)
            btnOK.Location = New Point(8, ClientSize.Height - 36)
            btnCancel.Location = New Point(ClientSize.Width - 104, ClientSize.Height - 36)
        End Sub

        ''' <summary>
        ''' Shared by the button and a double-click on the list; with nothing selected it returns
        ''' and the dialog stays open.
        ''' </summary>
        Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click, lvwList.DoubleClick
            If lvwList.SelectedItems.Count = 0 Then Exit Sub
            mlngOutCD = CLng(lvwList.SelectedItems(0).Text)
            mblnOutFlag = True
            ' Setting DialogResult closes the modal dialog and returns OK from ShowDialog.
            Me.DialogResult = DialogResult.OK
        End Sub
    End Class

End Namespace
