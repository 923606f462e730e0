Imports System.Drawing.Printing
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

''' <summary>
''' エラーリスト: gudtTNATZ のエラー行を gudt帳票ヘッダー項目Data の見出しで A4 横に並べる。
''' gintPrintType 1:画面表示 2:印刷 (gstrPrinterNm、空なら既定のプリンター) 3:PDF を gobjCommDB.mstrCSV_Write_File_Name へ。
''' ページはポイント単位で描く。
''' </summary>
Public Class mFrmRptPrint
    Inherits Form

    ''' <summary>
    ''' A4 landscape in points. With 100 points reserved, (595 − 100) / 14 floors to 35 rows per
    ''' page.
    ''' </summary>
    Private Const PAGE_W As Single = 842, PAGE_H As Single = 595, LINE_H As Single = 14, FONT_PT As Single = 9
    Private Const FONT_FILE As String = "/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf"
    ''' <summary>
    ''' Left edges, in points, of the nine columns; headings and data rows both use them.
    ''' </summary>
    Private Shared ReadOnly msngColX() As Single = {30, 66, 135, 170, 215, 275, 305, 420, 490}

    ''' <summary>ページごとの (x, y, 文字) の並び。</summary>
    Private ReadOnly mlstPage As New List(Of List(Of Tuple(Of Single, Single, String)))
    ''' <summary>
    ''' Index of the next page for the PrintPage handler; subPrint resets it before each print.
    ''' </summary>
    Private mintPrintPage As Integer
    Private ReadOnly pnlPage As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True}

    Public Sub New()
        Me.Text = "エラーリスト"
        Me.ClientSize = New Size(1140, 680)
        Me.StartPosition = FormStartPosition.CenterScreen
        Dim btnClose As New Button With {.Text = "閉じる", .Dock = DockStyle.Top, .DialogResult = DialogResult.Cancel}
        Me.Controls.AddRange({pnlPage, btnClose})
        Me.CancelButton = btnClose
        ' Pages are built once here from the globals as they stand, so a later change to them is
        ' not reflected in this form.
        subLayout()
    End Sub

    Private Sub subLayout()
        Dim strHead() As String
        With gudt帳票ヘッダー項目Data(0)
            strHead = {.mstrHeaderNm1, .mstrHeaderNm2, .mstrHeaderNm3, .mstrHeaderNm4, .mstrHeaderNm5, .mstrHeaderNm6, .mstrHeaderNm7, .mstrHeaderNm8, .mstrHeaderNm9}
        End With
        Dim lstRow As New List(Of String())
        ' Starts at 1, so element 0 of gudtTNATZ is never listed, and a null array gives no rows.
        ' The first column shows the array index.
        For intI As Integer = 1 To If(gudtTNATZ Is Nothing, 0, gudtTNATZ.Length - 1)
            With gudtTNATZ(intI)
                ' Only entries with a nonzero mintERR are listed; 9 becomes 未処理エラー and any other
                ' nonzero value becomes 処理エラー.
                If .mintERR <> 0 Then
                    ' & "" turns Nothing into an empty string, and Mid from position 2 then drops
                    ' the message's first character.
                    lstRow.Add({intI.ToString(), .mintSDATE.ToString(), .mintTENPO.ToString(), .mintSIIRE.ToString(), .mintDENP.ToString(),
                                .mintGYO.ToString(), .mlngJAN.ToString(), If(.mintERR = 9, "未処理エラー", "処理エラー"), Mid(.mstrErr & "", 2)})
                End If
            End With
        Next
        Dim intPerPage As Integer = CInt(Math.Floor((PAGE_H - 100) / LINE_H))
        ' There is always at least one page, so an empty list still prints its headings; 36 rows
        ' at 35 per page give 2 pages, the second holding one row.
        Dim intPages As Integer = Math.Max(1, CInt(Math.Ceiling(lstRow.Count / intPerPage)))
        For intP As Integer = 0 To intPages - 1
            Dim lstItem As New List(Of Tuple(Of Single, Single, String))
            lstItem.Add(Tuple.Create(30.0!, 24.0!, gHeaderTitle & " エラーリスト (" & gstrPGMID & ")   " & Format(Now, "yyyy/MM/dd HH:mm") & "   " & (intP + 1) & "/" & intPages))
            For intC As Integer = 0 To 8
                lstItem.Add(Tuple.Create(msngColX(intC), 56.0!, strHead(intC) & ""))
            Next
            ' Page p takes rows p×35 through min(count, (p+1)×35)−1, each placed 14 points below
            ' the previous one, starting at y 76.
            For intR As Integer = intP * intPerPage To Math.Min(lstRow.Count, (intP + 1) * intPerPage) - 1
                For intC As Integer = 0 To 8
                    lstItem.Add(Tuple.Create(msngColX(intC), 76 + (intR - intP * intPerPage) * LINE_H, lstRow(intR)(intC)))
                Next
            Next
            mlstPage.Add(lstItem)
        Next
    End Sub

    ''' <summary>1 ページをポイント単位で描く (画面は 72dpi のビットマップ、プリンターは PageUnit Point)。</summary>
    Private Sub subDrawPage(ByVal g As Graphics, ByVal intPage As Integer)
        Using fnt As New Font("MS UI Gothic", FONT_PT, GraphicsUnit.Point)
            For Each itm In mlstPage(intPage)
                g.DrawString(itm.Item3, fnt, Brushes.Black, itm.Item1, itm.Item2)
            Next
            ' The rule at y 70 separates the headings at y 56 from the first row at y 76.
            g.DrawLine(Pens.Black, 30, 70, PAGE_W - 30, 70)
        End Using
    End Sub

    Private Sub mFrmRptPrint_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Select Case gintPrintType
            Case 1
                For intP As Integer = 0 To mlstPage.Count - 1
                    ' 842 × 595 pixels at 72 dpi, so one pixel equals one point and the layout
                    ' coordinates draw unchanged.
                    Dim bmp As New Bitmap(CInt(PAGE_W), CInt(PAGE_H))
                    bmp.SetResolution(72, 72)
                    Using g As Graphics = Graphics.FromImage(bmp)
                        g.Clear(Color.White)
                        subDrawPage(g, intP)
                    End Using
                    ' Displayed at 4/3 scale (about 1123 × 793), which is the page's size at 96
                    ' dpi.
                    pnlPage.Controls.Add(New PictureBox With {.Image = bmp, .Size = New Size(CInt(PAGE_W * 4 / 3), CInt(PAGE_H * 4 / 3)),
                                                              .SizeMode = PictureBoxSizeMode.Zoom, .BorderStyle = BorderStyle.FixedSingle})
                Next
            Case 2
                ' Print and PDF produce their output and then close the form; only type 1 stays
                ' open for viewing.
                subPrint()
                Me.Close()
            Case 3
                subPDF(gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select
    End Sub

    Private Sub subPrint()
        Using doc As New PrintDocument
            If gstrPrinterNm <> "" Then doc.PrinterSettings.PrinterName = gstrPrinterNm
            doc.DocumentName = gHeaderTitle & " エラーリスト"
            doc.DefaultPageSettings.Landscape = True
            ' StandardPrintController prints without showing a progress dialog.
            doc.PrintController = New StandardPrintController
            mintPrintPage = 0
            ' Each PrintPage event draws the next page in points and asks for another until every
            ' page in mlstPage has been drawn.
            AddHandler doc.PrintPage, Sub(s, e)
                                          e.Graphics.PageUnit = GraphicsUnit.Point
                                          subDrawPage(e.Graphics, mintPrintPage)
                                          mintPrintPage += 1
                                          e.HasMorePages = mintPrintPage < mlstPage.Count
                                      End Sub
            doc.Print()
        End Using
    End Sub

    Private Sub subPDF(ByVal strFile As String)
        ' The font resolver is a global PdfSharp setting, so it is installed only once per
        ' process.
        If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New IPAFontResolver
        Using pdf As New PdfDocument
            For Each lstItem In mlstPage
                Dim pag As PdfPage = pdf.AddPage()
                pag.Width = XUnit.FromPoint(PAGE_W)
                pag.Height = XUnit.FromPoint(PAGE_H)
                Using gfx As XGraphics = XGraphics.FromPdfPage(pag)
                    Dim fnt As New XFont("IPAGothic", FONT_PT)
                    For Each itm In lstItem
                        ' Each string is anchored top-left in a one-line box, matching the
                        ' top-left origin that DrawString uses on screen and paper.
                        gfx.DrawString(itm.Item3, fnt, XBrushes.Black, New XRect(itm.Item1, itm.Item2, PAGE_W, LINE_H), XStringFormats.TopLeft)
                    Next
                    gfx.DrawLine(XPens.Black, 30, 70, PAGE_W - 30, 70)
                End Using
            Next
            pdf.Save(strFile)
        End Using
    End Sub

    ''' <summary>PDF の文字は IPA ゴシック (fonts-ipafont-gothic) で埋め込む。</summary>
    Private Class IPAFontResolver
        Implements IFontResolver
        ''' <summary>
        ''' Every family, bold or italic, resolves to the same face, so all PDF text uses the single
        ''' font file.
        ''' </summary>
        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo("IPAGothic")
        End Function
        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            ' The file is read on each request; if it is missing, ReadAllBytes throws and PDF
            ' output fails.
            Return System.IO.File.ReadAllBytes(FONT_FILE)
        End Function
    End Class
End Class
