Namespace cntFkeyPanel

    ''' <summary>
    ''' 画面下部のファンクションキーパネル。キー 1～12 は通常段、13～24 は Shift 段。
    ''' メッセージ行とプログレスバーを持つ。
    ''' </summary>
    Public Class cntFkeyPanel
        Inherits UserControl

        Public Event cntFkey_Down(ByVal intKey As Integer)
        Public Event cntFkey_Mouse(ByVal blnEnter As Boolean, ByVal intKey As Integer)

        ''' <summary>
        ''' Arrays run 0 to 24 and are indexed by key number 1 to 24; element 0 is reset by
        ''' mcntFP_Init but never shown on a button.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String = ""
        ''' <summary>
        ''' Element 0 is the bar's maximum and element 1 its value, both applied by mode 6.
        ''' </summary>
        Public mcntFPintPbar(1) As Integer

        Private mintShift As Integer                    '表示中の段 0:通常 12:Shift
        ''' <summary>
        ''' Slots 1 to 12 hold the buttons; slot 0 stays empty.
        ''' </summary>
        Private ReadOnly mbtnKey(12) As Button
        Private ReadOnly mlblMsg As New Label
        Private ReadOnly mpbrBar As New ProgressBar

        Public Sub New()
            Me.Size = New Size(1012, 100)
            mlblMsg.SetBounds(4, 2, 1004, 24)
            mlblMsg.Font = New Font("MS UI Gothic", 12.0!, FontStyle.Bold)
            mlblMsg.ForeColor = Color.Blue
            mpbrBar.SetBounds(4, 28, 1004, 14)
            Me.Controls.Add(mlblMsg)
            Me.Controls.Add(mpbrBar)
            For intI As Integer = 1 To 12
                Dim btn As New Button
                ' Buttons sit 84 pixels apart, so button 12 starts at 928 and ends at 1008 inside
                ' the 1012-wide panel; Tag keeps the position 1 to 12.
                btn.SetBounds(4 + (intI - 1) * 84, 44, 80, 52)
                btn.Font = New Font("MS UI Gothic", 8.25!, FontStyle.Bold)
                btn.Tag = intI
                AddHandler btn.Click, AddressOf subButton_Click
                ' The shift offset is read when the mouse moves, so hovering reports keys 13 to 24
                ' while the Shift row is shown.
                AddHandler btn.MouseEnter, Sub(s, e) RaiseEvent cntFkey_Mouse(True, CInt(btn.Tag) + mintShift)
                AddHandler btn.MouseLeave, Sub(s, e) RaiseEvent cntFkey_Mouse(False, CInt(btn.Tag) + mintShift)
                mbtnKey(intI) = btn
                Me.Controls.Add(btn)
            Next
        End Sub

        Public Sub mcntFP_Init()
            ' Resets the data only; nothing on screen changes until cntsubFP_Disp is called.
            For intI As Integer = 0 To 24
                mcntFPintF_FUNC(intI) = False
                mcntFPstrL_NAME(intI) = ""
                mcntFPstrB_NAME(intI) = ""
                mcntFPcolBColor(intI) = SystemColors.Control
                mcntFPcolFColor(intI) = SystemColors.ControlText
            Next
            mcntFPstrMsg = ""
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
        End Sub

        ''' <summary>1:通常段 2:Shift段 5:メッセージ 6:プログレスバー</summary>
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Select Case intMode
                Case 1, 2
                    mintShift = If(intMode = 2, 12, 0)
                    For intI As Integer = 1 To 12
                        Dim intKey As Integer = intI + mintShift
                        With mbtnKey(intI)
                            .Text = mcntFPstrL_NAME(intKey) & vbCrLf & mcntFPstrB_NAME(intKey)
                            .BackColor = mcntFPcolBColor(intKey)
                            .ForeColor = mcntFPcolFColor(intKey)
                            ' A button is clickable only when its key is enabled and has a lower
                            ' name, so a blank lower name disables the button even when the flag
                            ' is set.
                            .Enabled = mcntFPintF_FUNC(intKey) AndAlso mcntFPstrB_NAME(intKey) <> ""
                        End With
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                Case 6
                    mpbrBar.Maximum = Math.Max(mcntFPintPbar(0), 0)
                    ' Both numbers are clamped: a maximum of 100 with a value of 150 shows 100,
                    ' and negative values become 0.
                    mpbrBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbrBar.Maximum)
            End Select
        End Sub

        Public Sub cntsubFP_Focus(ByVal intKey As Integer)
            ' Keys 13 to 24 map onto buttons 1 to 12, so key 14 focuses button 2.
            mbtnKey((intKey - 1) Mod 12 + 1).Focus()
        End Sub

        ''' <summary>キーボードの F1～F12。Shift 段表示中は 13～24 として扱う。</summary>
        Public Sub cntFkey_Down_Chk(ByVal intKey As Integer)
            ' Keys 1 to 12 are offset by the row shown, while 13 to 24 pass unchanged and numbers
            ' above 24 raise nothing; unlike the button state, only the flag is checked here, not
            ' the lower name.
            If intKey <= 12 Then intKey += mintShift
            If intKey <= 24 AndAlso mcntFPintF_FUNC(intKey) Then
                RaiseEvent cntFkey_Down(intKey)
            End If
        End Sub

        Private Sub subButton_Click(sender As Object, e As EventArgs)
            ' Clicks go through the same check with the button's position, so the shown row
            ' decides which key is raised.
            cntFkey_Down_Chk(CInt(CType(sender, Button).Tag))
        End Sub
    End Class

End Namespace
