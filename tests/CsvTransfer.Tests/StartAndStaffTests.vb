Imports CsvTransfer.frmMASTER_GET

''' <summary>
''' Covers start-up of CsvTransferForm, the staff picker shown when the configured staff is unknown,
''' the Shift+F1 staff change guarded by a password, and F1 writing settings back on close.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class StartAndStaffTests

    <SetUp>
    Public Sub SetUp()
        Reset()
    End Sub

    Private Shared Function PickStaff(ByVal lngCD As Long) As Action(Of Form)
        Return Sub(f)
                   Dim pick = CType(f, mfrmMASTER_GET)
                   ' This matches the item text against the code's plain decimal form, so 1
                   ' matches "1" but not "00001". First throws if nothing matches, which fails the
                   ' test at that step.
                   pick.lvwList.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = lngCD.ToString()).Selected = True
                   pick.btnOK.PerformClick()
               End Sub
    End Function

    Private Shared Function TypePassword(ByVal strPass As String) As Action(Of Form)
        Return Sub(f)
                   ' The form decides whether the password is accepted. The caller's next step
                   ' must expect either a message or the next window.
                   Dim pwd = CType(f, frmPassWord)
                   pwd.txtPassWord.Text = strPass
                   pwd.btnOK.PerformClick()
               End Sub
    End Function

    <Test>
    Public Sub Start_OpensMainWindowWithHeaderAndInitialKeys()
        Dim frm As New CsvTransferForm
        Drive(frm, Stp(AddressOf Main, Sub(f)
                                       End Sub))
        Assert.That(frm.Visible)
        ' Positions run title, program id, version, then label/value pairs for store, terminal and
        ' staff, so index 8 is the staff code and 9 the name.
        Assert.That(frm.CntHP.mcntHP_NAME.Take(10), Iz.EqualTo({"棚卸ＣＳＶ取込処理", "H0791QFA", "Ver 1.0.0.0", "店舗番号:", "1", "端末番号:", "1", "担当者:", "1", "山田太郎"}))
        Dim blnKey = frm.CntFP.mcntFPintF_FUNC
        ' F3, F5, F8 and F12 start off. ReadTests shows F5, F8 and F12 on after a read.
        Assert.That({blnKey(1), blnKey(3), blnKey(5), blnKey(8), blnKey(9), blnKey(10), blnKey(11), blnKey(12), blnKey(13), blnKey(17), blnKey(21)},
                    Iz.EqualTo({True, False, False, False, True, True, True, False, True, True, True}))
        ' Either the test input path with a backslash before the file name or the fixed default
        ' path is accepted.
        Assert.That(frm.txtRead_File.Text, Iz.EqualTo(InputFile.Replace("/TANA.CSV", "\TANA.CSV")).Or.EqualTo("c:\Mate\READ_FILE\TANA.CSV"))
        frm.Close()
    End Sub

    <Test>
    Public Sub Start_UnknownStaffOpensPickerUntilOneIsChosen()
        ' Code 00099 makes the staff lookup fail, so the picker opens before the main window is
        ' driven and the first step is that dialog.
        SetStaff("00099")
        Dim frm As New CsvTransferForm
        Dim strHeader As String = Nothing
        Drive(frm, Stp(AddressOf Dialog(Of mfrmMASTER_GET), Sub(f)
                                                                ' The header is read while the picker is still open,
                                                                ' when index 9 holds the unregistered text.
                                                                strHeader = frm.CntHP.mcntHP_NAME(9)
                                                                PickStaff(1)(f)
                                                            End Sub),
              Stp(AddressOf Main, Sub(f)
                                  End Sub))
        Assert.That(strHeader, Iz.EqualTo("担当者未登録"))
        Assert.That({frm.CntHP.mcntHP_NAME(8), frm.CntHP.mcntHP_NAME(9)}, Iz.EqualTo({"1", "山田太郎"}))
        frm.Close()
    End Sub

    <Test>
    Public Sub ShiftF1_WrongPasswordReopensPicker_RightOneSetsStaff_CancelKeepsIt()
        Dim frm As New CsvTransferForm
        Dim strMsg As String = Nothing
        ' Password 1111 is rejected, which brings up a message and then the picker again. 1234 is
        ' accepted. The second Shift+F1 closes the picker without a choice, and the staff stays as
        ' chosen.
        Drive(frm, Stp(AddressOf Main, Sub(f) Press(frm, Keys.F1 Or Keys.Shift)),
              Stp(AddressOf Dialog(Of mfrmMASTER_GET), PickStaff(2)),
              Stp(AddressOf Dialog(Of frmPassWord), TypePassword("1111")),
              MsgStep(Sub(s) strMsg = s),
              Stp(AddressOf Dialog(Of mfrmMASTER_GET), PickStaff(2)),
              Stp(AddressOf Dialog(Of frmPassWord), TypePassword("1234")),
              Stp(AddressOf Main, Sub(f) Press(frm, Keys.F1 Or Keys.Shift)),
              Stp(AddressOf Dialog(Of mfrmMASTER_GET), Sub(f) f.Close()),
              Stp(AddressOf Main, Sub(f)
                                  End Sub))
        Assert.That(strMsg, Does.StartWith("パスワードが違います"))
        ' After a pick the code shows as "00002", unlike the "1" shown at start-up.
        Assert.That({frm.CntHP.mcntHP_NAME(8), frm.CntHP.mcntHP_NAME(9)}, Iz.EqualTo({"00002", "佐藤花子"}))
        Assert.That(gintIni担当Level, Iz.EqualTo(5))
        frm.Close()
    End Sub

    <Test>
    Public Sub F1_ClosesAndWritesSettingsBack()
        SetStaff("1")
        Dim frm As New CsvTransferForm
        Drive(frm, Stp(AddressOf Main, Sub(f)
                                           ' The value is set just before F1, so the file can only
                                           ' contain it if closing writes the in-memory setting.
                                           gstrIniCSV_READ_PATHLast = "LASTREAD"
                                           Press(frm, Keys.F1)
                                       End Sub))
        ' Either a disposed or a hidden form counts as closed.
        Assert.That(frm.IsDisposed OrElse Not frm.Visible)
        Dim strIni As String = File.ReadAllText(AppDir & "/INI/MATE_INI.xml", SJIS)
        ' The staff set as "1" is written back padded to "00001".
        Assert.That(strIni, Does.Contain("<Xml担当者>00001</Xml担当者>").And.Contain("<XmlCSV_READ_PATHLast>LASTREAD<"))
        ' Closing also leaves the shared database connection closed.
        Assert.That(mcnnMate.State, Iz.EqualTo(ConnectionState.Closed))
    End Sub
End Class
