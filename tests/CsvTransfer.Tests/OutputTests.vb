''' <summary>
''' Tests the two error-list outputs of CsvTransferForm that follow a read: F8 writes a Shift-JIS
''' CSV, F7 writes a PDF, and F5 then opens a print preview of it. SetUp writes an input file with
''' three rows: a store 1 row, a store 9 row and a three-field row. Only the last two appear in the
''' error list. Each test presses F10 to read first, then drives the output key through the file
''' dialog steps that Drive takes in order. Expected messages come from the msgmf table through
''' Message, so the assertions follow the table's text.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class OutputTests

    <SetUp>
    Public Sub SetUp()
        Reset()
        WriteDefinition()
        WriteInput("店舗,日付,棚,JAN,数量",
                   "1,20261201,1,4900000000001,3",
                   "9,20261201,1,4900000000003,1",
                   "1,20261201,1")
    End Sub

    Private Shared Function Message(ByVal intNo As Integer) As String
        ' Rows(0) throws if msgmf has no row with that number, so a missing message fails the test
        ' instead of comparing against nothing.
        Return CStr(Sql("SELECT msg FROM msgmf WHERE no = " & intNo).Rows(0)(0))
    End Function

    <Test>
    Public Sub F8_WritesTitleHeaderAndErrorRows_CancelSays21()
        Dim strCsv As String = Path.Combine(WorkDir, "NG", "errors.csv")
        Dim frm As New CsvTransferForm
        Dim strCancelMsg As String = Nothing
        Drive(frm, Stp(AddressOf Main, Sub(f) Press(frm, Keys.F10)),
              Stp(AddressOf Main, Sub(f) Press(frm, Keys.F8)),
              FileStep(Nothing),
              Stp(AddressOf Main, Sub(f)
                                      ' The preceding FileStep(Nothing) cancels the save dialog,
                                      ' and this reads the message that cancel left before the
                                      ' second F8 replaces it.
                                      strCancelMsg = frm.CntFP.mcntFPstrMsg
                                      Press(frm, Keys.F8)
                                  End Sub),
              FileStep(strCsv),
              Stp(AddressOf Main, Sub(f)
                                  End Sub))
        Assert.That(strCancelMsg, Iz.EqualTo(Message(21)))
        Assert.That(frm.CntFP.mcntFPstrMsg, Iz.EqualTo(Message(27)))
        Dim strLine() As String = File.ReadAllLines(strCsv, SJIS)
        Assert.That(strLine.Take(3), Iz.EqualTo({"棚卸ＣＳＶ取込処理(H0791QFA)", "", "ライン,処理日,店舗,仕入先,伝票番号,行,商品,エラータイプ,"}))
        ' There are three title and header lines plus two error rows, because the store 1 row
        ' produces no line.
        Assert.That(strLine.Length, Iz.EqualTo(5))
        Assert.That(strLine(3), Does.Match("^2,20261201,9,600,\d+,1,4900000000003,処理エラー,,店舗\(9\),$"))
        ' The input row "1,20261201,1" has only three fields, hence 全体長(3) and zeros in every
        ' numeric column.
        Assert.That(strLine(4), Does.Match("^3,0,0,0,0,0,0,未処理エラー,,全体長\(3\),$"))
        ' A successful write records the chosen folder as the last CSV write path.
        Assert.That(gstrIniCSV_WRITE_PATHLast, Iz.EqualTo(Path.GetDirectoryName(strCsv)))
        frm.Close()
    End Sub

    <Test>
    Public Sub F7_WritesTheErrorListAsPdf_F5_ShowsIt()
        Dim strPdf As String = Path.Combine(WorkDir, "NG", "errors.PDF")
        Dim frm As New CsvTransferForm
        Dim intPictures As Integer
        Drive(frm, Stp(AddressOf Main, Sub(f) Press(frm, Keys.F10)),
              Stp(AddressOf Main, Sub(f) Press(frm, Keys.F7)),
              FileStep(strPdf),
              Stp(AddressOf Main, Sub(f) Press(frm, Keys.F5)),
              Stp(AddressOf Dialog(Of mFrmRptPrint), Sub(f)
                                                         ' The preview's first child control is expected to
                                                         ' hold exactly one PictureBox.
                                                         intPictures = f.Controls(0).Controls.OfType(Of PictureBox)().Count()
                                                         f.Close()
                                                     End Sub),
              Stp(AddressOf Main, Sub(f)
                                  End Sub))
        Assert.That(intPictures, Iz.EqualTo(1))
        ' This needs pdftotext on the PATH; the trailing "-" sends the extracted text to standard
        ' output, which is read here.
        Dim psi As New Diagnostics.ProcessStartInfo("pdftotext", "-layout """ & strPdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim strText As String
        Using prc = Diagnostics.Process.Start(psi)
            strText = prc.StandardOutput.ReadToEnd()
            prc.WaitForExit()
        End Using
        Assert.That(strText, Does.Contain("棚卸ＣＳＶ取込処理 エラーリスト (H0791QFA)"))
        Assert.That(strText, Does.Contain("エラータイプ"))
        Assert.That(strText, Does.Match("2 +20261201 +9 +600 +\d+ +1 +4900000000003 +処理エラー +店舗\(9\)"))
        Assert.That(strText, Does.Contain("未処理エラー"))
        frm.Close()
    End Sub
End Class
