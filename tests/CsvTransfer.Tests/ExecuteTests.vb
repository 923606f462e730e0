Imports System.Diagnostics

<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ExecuteTests

    <SetUp>
    Public Sub SetUp()
        Reset()
    End Sub

    Private Shared Sub DefaultInput()
        WriteDefinition()
        ' Two valid lines, one with store 9 and one with only three fields; the F12 test expects
        ' two OK lines, one 処理エラー and one 未処理エラー.
        WriteInput("店舗,日付,棚,JAN,数量",
                   "1,20261201,1,4900000000001,3",
                   "2,20261201,1,4900000000002,2",
                   "9,20261201,1,4900000000003,1",
                   "1,20261201,1")
    End Sub

    Private Shared ReadOnly Property OkFile As String
        Get
            ' The OK file name carries today's date as yyyyMMdd, while the NG file name has no
            ' date.
            Return Path.Combine(WorkDir, "OK", "OK_棚卸File_" & Format(Now, "yyyyMMdd") & ".csv")
        End Get
    End Property

    Private Shared ReadOnly Property NgFile As String
        Get
            Return Path.Combine(WorkDir, "NG", "NG_棚卸File.csv")
        End Get
    End Property

    Private Shared Function Count(ByVal strTable As String) As Long
        Return CLng(Sql("SELECT count(*) FROM " & strTable).Rows(0)(0))
    End Function

    ''' <summary>Shows the form, presses F10, then (after beforeF12) F12, and returns the message box's text.</summary>
    Private Shared Function ReadAndExecute(ByVal frm As CsvTransferForm, Optional ByVal beforeF12 As Action = Nothing) As String
        Dim strMsg As String = Nothing
        Drive(frm, Stp(AddressOf Main, Sub(f) Press(frm, Keys.F10)),
              Stp(AddressOf Main, Sub(f)
                                      ' beforeF12 runs after the F10 read and before F12, so a
                                      ' test can change the database between the two.
                                      If beforeF12 IsNot Nothing Then beforeF12()
                                      Press(frm, Keys.F12)
                                  End Sub),
              MsgStep(Sub(s) strMsg = s),
              Stp(AddressOf Main, Sub(f)
                                  End Sub))
        Return strMsg
    End Function

    <Test>
    Public Sub F12_WritesRowsAndFilesAndDeletesInput()
        DefaultInput()
        Dim frm As New CsvTransferForm
        Dim strMsg As String = ReadAndExecute(frm)
        Assert.That(strMsg, Iz.EqualTo("実行処理を終了しました。"))
        Assert.That({Count("tnatz"), Count("tnapr")}, Iz.EqualTo({3L, 3L}))
        Assert.That({frm.lblSyori_Co.Text, frm.lblTouroku_Co.Text}, Iz.EqualTo({"3", "3"}))
        ' Each OK line holds the run's start date and time as eight digits each, between the line
        ' number and the original fields.
        Dim strStamp As String = "," & gintSTART_Date.ToString("00000000") & "," & gintSTART_Time.ToString("00000000") & ","
        Assert.That(File.ReadAllLines(OkFile, SJIS), Iz.EqualTo({"正常,1" & strStamp & "1,20261201,1,4900000000001,3",
                                                                 "正常,2" & strStamp & "2,20261201,1,4900000000002,2"}))
        Assert.That(File.ReadAllLines(NgFile, SJIS), Iz.EqualTo({"処理エラー,3,店舗(9),9,20261201,1,4900000000003,1",
                                                                 "未処理エラー,4,全体長(3),1,20261201,1"}))
        Assert.That(File.Exists(InputFile), Iz.False)
        ' After execution the F12 key is switched off.
        Assert.That(frm.CntFP.mcntFPintF_FUNC(12), Iz.False)
        frm.Close()
    End Sub

    <Test>
    Public Sub F12_FailingInsertCommitsNothing()
        DefaultInput()
        Dim frm As New CsvTransferForm
        Dim strMsg As String = ReadAndExecute(frm, Sub()
                                                       ' A row with the same keys as the last row F12 will
                                                       ' write is inserted in advance, so F12's final
                                                       ' insert fails. Only that pre-inserted row then
                                                       ' remains, showing that the earlier inserts were
                                                       ' rolled back and the input file kept.
                                                       Dim drw = gdtbMain.Rows(gdtbMain.Rows.Count - 1)
                                                       Sql(String.Format("INSERT INTO tnatz (kaisya, tenpo, htno, denp, seq, kubn, mkubn, gyo, bgyo) VALUES (1, {0}, 0, {1}, {2}, {3}, 0, {4}, 0)",
                                                                         drw("TENPO"), drw("DENP"), drw("SEQ"), drw("KUBN"), drw("GYO")))
                                                   End Sub)
        Assert.That(strMsg, Iz.EqualTo("実行中にエラーが発生しました。"))
        Assert.That({Count("tnatz"), Count("tnapr")}, Iz.EqualTo({1L, 0L}))
        Assert.That(File.Exists(InputFile), Iz.True)
        frm.Close()
    End Sub

    ''' <summary>The store is not read from the file: the target stores decide.</summary>
    Private Shared Sub StoreNotInFile()
        WriteDefinition(Function(d)
                            ' 店舗 has flag 0000, and date, JAN and quantity take columns 001 to
                            ' 003, matching the three-field input line.
                            d.Xml店舗 = Entry("店舗", "0000", "000", "00000", "001", "0000", "0005", "0")
                            d.Xml棚卸日付 = Entry("棚卸日付", "0001", "001", "00001", "001", "0001", "0008", "1")
                            d.Xml商品 = Entry("商品", "0001", "002", "00000", "001", "0000", "0013", "0")
                            d.Xml数量 = Entry("数量", "0001", "003", "00000", "001", "0001", "0010", "1")
                            Return d
                        End Function)
        WriteInput("日付,JAN,数量", "20261201,4900000000002,2")
    End Sub

    <Test>
    Public Sub F12_RefusesUntilTargetStoresAreSet()
        StoreNotInFile()
        Dim frm As New CsvTransferForm
        Dim strMsg As String = ReadAndExecute(frm)
        Assert.That(strMsg, Iz.EqualTo("対象店舗が設定されていません。"))
        ' Without target stores, F12 refuses and writes nothing.
        Assert.That(Count("tnatz"), Iz.EqualTo(0L))
        frm.Close()

        ' A fresh start with the same input, this time with a store set through the dialogs.
        Reset()
        StoreNotInFile()
        frm = New CsvTransferForm
        strMsg = SetStoreReadAndExecute(frm)
        Assert.That(gFrm店舗選択.mintTenpo_Max, Iz.EqualTo(1))
        Assert.That(strMsg, Iz.EqualTo("実行処理を終了しました。"))
        Assert.That(Count("tnatz"), Iz.EqualTo(1L))
        frm.Close()
    End Sub

    ''' <summary>Shift+F5 → 対象店舗 → the second store checked, then F10 and F12; returns the message box's text.</summary>
    Private Shared Function SetStoreReadAndExecute(ByVal frm As CsvTransferForm) As String
        Drive(frm, Stp(AddressOf Main, Sub(f) Press(frm, Keys.F5 Or Keys.Shift)),
              Stp(AddressOf Dialog(Of FrmH0791QFAA_設定), Sub(f) CType(f, FrmH0791QFAA_設定).btn店舗.PerformClick()),
              Stp(AddressOf Dialog(Of frm店舗選択), Sub(f)
                                                         ' Index 1 is the second store in code order; it is
                                                         ' checked before 決定 so that mintTenpo_Max becomes 1.
                                                         gFrm店舗選択.lstTenpo.SetItemChecked(1, True)
                                                         gFrm店舗選択.btnOK.PerformClick()
                                                     End Sub),
              Stp(AddressOf Dialog(Of FrmH0791QFAA_設定), Sub(f) f.Close()))
        Return ReadAndExecute(frm)
    End Function

    <Test>
    Public Sub F12_StoreNotInFile_EachRunTakesItsOwnSeq()
        StoreNotInFile()
        Dim frm As New CsvTransferForm
        Assert.That(SetStoreReadAndExecute(frm), Iz.EqualTo("実行処理を終了しました。"))
        frm.Close()
        ' Only the globals are renewed; the first run's rows and the definition file stay in
        ' place.
        NewSharedObjects()
        WriteInput("日付,JAN,数量", "20261202,4900000000001,5", "20261202,4900000000003,1")
        frm = New CsvTransferForm
        Assert.That(SetStoreReadAndExecute(frm), Iz.EqualTo("実行処理を終了しました。"))
        frm.Close()
        ' The first run's row is dated 20261201 and the second run's two rows 20261202, so row 0
        ' comes from the first run and row 1 from the second.
        Dim dtb As DataTable = Sql("SELECT seq, denp FROM tnatz ORDER BY sdate, gyo")
        Dim intSeq = dtb.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("seq"))).ToArray()
        Assert.That(intSeq.Length, Iz.EqualTo(3))
        Assert.That(intSeq, Has.All.GreaterThan(0))
        ' Each row's denp equals its seq, and the two runs must not share a seq.
        Assert.That(dtb.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("denp"))), Iz.EqualTo(intSeq))
        Assert.That(intSeq(0), Iz.Not.EqualTo(intSeq(1)))
    End Sub

    <Test>
    Public Sub UnattendedRun_ReadsExecutesLogsAndCloses()
        DefaultInput()
        Dim strLog As String = Path.Combine(AppDir, "LOG", Format(Now, "yyyyMMdd") & ".log")
        File.Delete(strLog)
        ' The first run processes the input and deletes it, so the second run finds nothing to
        ' process.
        For intRun As Integer = 1 To 2
            Dim psi As New ProcessStartInfo("mono", "CsvTransfer.exe 1") With {.WorkingDirectory = AppDir, .UseShellExecute = False}
            ' MONO_IOMAP=all lets mono resolve paths regardless of case and separator style.
            psi.EnvironmentVariables("MONO_IOMAP") = "all"
            Using prc As Process = Process.Start(psi)
                ' The process must exit on its own within 90 seconds, with exit code 0.
                Assert.That(prc.WaitForExit(90000), "closed by itself")
                Assert.That(prc.ExitCode, Iz.EqualTo(0))
            End Using
        Next
        Assert.That(Count("tnatz"), Iz.EqualTo(3L))
        Assert.That(File.Exists(InputFile), Iz.False)
        ' The first 20 characters of each log line are dropped, leaving only the message text.
        Dim strText() As String = File.ReadAllLines(strLog, SJIS).Select(Function(l) l.Substring(20)).ToArray()
        Assert.That(strText.First(), Iz.EqualTo("自動実行開始しました。"))
        Assert.That(strText, Does.Contain("実行処理を終了しました。"))
        ' Both runs log their end, and one of them logs that there was nothing to process.
        Assert.That(strText.Where(Function(l) l = "自動実行終了しました。").Count(), Iz.EqualTo(2))
        Assert.That(strText, Does.Contain("処理対象はありませんでした。"))
    End Sub

    <Test>
    Public Sub Start_RemovesDatedOkFilesOlderThanTheFlagDays()
        WriteDefinition()
        Dim strOk As String = Path.Combine(WorkDir, "OK")
        ' Files dated 31 and 29 days back sit on either side of the 0030 in the OK file entry, and
        ' a differently named file 60 days old is included too. Only the dated OK file older than
        ' that is removed.
        Dim strOld As String = Path.Combine(strOk, "OK_棚卸File_" & Format(Today.AddDays(-31), "yyyyMMdd") & ".csv")
        Dim strNew As String = Path.Combine(strOk, "OK_棚卸File_" & Format(Today.AddDays(-29), "yyyyMMdd") & ".csv")
        Dim strOther As String = Path.Combine(strOk, "memo_" & Format(Today.AddDays(-60), "yyyyMMdd") & ".csv")
        For Each strFile In {strOld, strNew, strOther}
            File.WriteAllText(strFile, "x")
        Next
        Dim frm As New CsvTransferForm
        Drive(frm, Stp(AddressOf Main, Sub(f)
                                       End Sub))
        Assert.That({File.Exists(strOld), File.Exists(strNew), File.Exists(strOther)}, Iz.EqualTo({False, True, True}))
        frm.Close()
    End Sub
End Class
