''' <summary>
''' Checks that the definition file round-trips. Closing the Shift+F9 dialog without saving leaves
''' the file unchanged, while a saved cell change reaches the file, the main form's definition and
''' the next F10 read. A first run writes a definition that reads back equal to what the form holds,
''' and a damaged file makes the main form show message 90 and close itself. SetCell builds the
''' dialog step that edits one part of a named entry and then saves or closes.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class DefinitionTests

    Private ReadOnly DefFile As String = AppDir & "/INI/H0791QFA_棚卸CSV取込.xml"

    <SetUp>
    Public Sub SetUp()
        Reset()
    End Sub

    ''' <summary>
    ''' Parts are counted from 0 and cell 0 holds the field name, so part n sits in cell n+1. Part 3
    ''' of an entry is its column number.
    ''' </summary>
    Private Shared Function SetCell(ByVal strEntry As String, ByVal intPart As Integer, ByVal strValue As String, ByVal blnSave As Boolean) As Action(Of Form)
        Return Sub(f)
                   Dim frm = CType(f, FrmH0791QFAA_変更)
                   frm.dgvDef.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = strEntry).Cells(intPart + 1).Value = strValue
                   If blnSave Then frm.btnSave.PerformClick() Else frm.Close()
               End Sub
    End Function

    <Test>
    Public Sub ShiftF9_SavedMappingIsWhatTheNextReadUses_CloseChangesNothing()
        WriteDefinition()
        WriteInput("店舗,日付,棚,JAN,数量,別数量", "1,20261201,1,4900000000001,3,7")
        ' The text is captured before any dialog opens so it can be compared with the file after
        ' the unsaved close.
        Dim strBefore As String = File.ReadAllText(DefFile, SJIS)
        Dim frm As New CsvTransferForm
        Dim strUnsaved As String = Nothing
        Drive(frm, Stp(AddressOf Main, Sub(f) Press(frm, Keys.F9 Or Keys.Shift)),
              Stp(AddressOf Dialog(Of FrmH0791QFAA_変更), SetCell("Xml数量", 3, "006", False)),
              Stp(AddressOf Main, Sub(f)
                                      strUnsaved = File.ReadAllText(DefFile, SJIS)
                                      Press(frm, Keys.F9 Or Keys.Shift)
                                  End Sub),
              Stp(AddressOf Dialog(Of FrmH0791QFAA_変更), SetCell("Xml数量", 3, "006", True)),
              Stp(AddressOf Main, Sub(f) Press(frm, Keys.F10)),
              Stp(AddressOf Main, Sub(f)
                                  End Sub))
        Assert.That(strUnsaved, Iz.EqualTo(strBefore))
        Assert.That(File.ReadAllText(DefFile, SJIS), Does.Contain("数量,0001,006,"))
        Assert.That(frm.mXml画面定義.Xml数量, Does.Contain(",0001,006,"))
        ' With the 数量 column changed to 006, the read takes the sixth field, 別数量, giving 7 instead
        ' of 3.
        Assert.That(gudtTNATZ(1).mdecKOSU, Iz.EqualTo(7D))
        frm.Close()
    End Sub

    <Test>
    Public Sub FirstRun_WritesTheDefinitionThatLaterRunsReadBack_DamagedOneSays90()
        Dim frm As New CsvTransferForm
        Drive(frm, Stp(AddressOf Main, Sub(f)
                                       End Sub))
        Dim defWritten As CsvTransferForm.XmlData = frm.mXml画面定義
        frm.Close()
        Using sr As New StreamReader(DefFile, SJIS)
            Assert.That(CType(frm.serializer.Deserialize(sr), CsvTransferForm.XmlData), Iz.EqualTo(defWritten))
        End Using
        Assert.That(defWritten.Xml正常ファイル, Does.StartWith("c:\Mate\READ_OK_FILE,OK_棚卸File,0030,"))

        Reset()
        ' Text that is not valid XML serves as the damaged definition.
        File.WriteAllText(DefFile, "<broken", SJIS)
        frm = New CsvTransferForm
        Dim strMsg As String = Nothing
        Drive(frm, MsgStep(Sub(s) strMsg = s))
        ' The expected text is read from msgmf row 90 rather than written into the test.
        Assert.That(strMsg, Iz.EqualTo(CStr(Sql("SELECT msg FROM msgmf WHERE no = 90").Rows(0)(0))))
        Assert.That(frm.IsDisposed)
    End Sub
End Class
