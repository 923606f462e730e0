Namespace cntHeadPanel

    ''' <summary>画面上部のヘッダーパネル。項目 0～9 (題名, PGMID, Ver, 店舗, 端末, 担当者)。</summary>
    Public Class cntHeadPanel
        Inherits UserControl

        Public mcntHP_NAME(9) As String
        ''' <summary>
        ''' Label i shows mcntHP_NAME(i); label 0 is the large centred title at 20 points, the rest
        ''' are 12-point and left-aligned.
        ''' </summary>
        Private ReadOnly mlblName(9) As Label

        Public Sub New()
            Me.Size = New Size(1012, 96)
            Me.BackColor = Color.SteelBlue
            Dim rctPos() As Rectangle = {New Rectangle(260, 8, 492, 36), New Rectangle(8, 12, 120, 24),
                New Rectangle(884, 12, 120, 24), New Rectangle(268, 64, 84, 24), New Rectangle(352, 64, 64, 24),
                New Rectangle(424, 64, 84, 24), New Rectangle(508, 64, 64, 24), New Rectangle(580, 64, 68, 24),
                New Rectangle(648, 64, 72, 24), New Rectangle(724, 64, 280, 24)}
            For intI As Integer = 0 To 9
                mlblName(intI) = New Label With {.Bounds = rctPos(intI), .ForeColor = Color.White,
                    .Font = New Font("MS UI Gothic", If(intI = 0, 20.0!, 12.0!), FontStyle.Bold),
                    .TextAlign = If(intI = 0, ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft)}
                Me.Controls.Add(mlblName(intI))
            Next
        End Sub

        Public Sub mcntHP_Init()
            For intI As Integer = 0 To 9
                mcntHP_NAME(intI) = ""
            Next
            ' Clearing the array alone would leave the old text on screen, so the labels are
            ' refreshed here.
            mcntHP_Disp()
        End Sub

        Public Sub mcntHP_Disp()
            ' Changes to mcntHP_NAME appear on screen only when this is called.
            For intI As Integer = 0 To 9
                mlblName(intI).Text = mcntHP_NAME(intI)
            Next
        End Sub
    End Class

End Namespace
