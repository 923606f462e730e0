<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ReadTests

    <SetUp>
    Public Sub SetUp()
        Reset()
    End Sub

    ''' <summary>Shows the form, presses F10 (choosing 'no error rows' first when asked) and leaves it open.</summary>
    Private Shared Function ReadWith(ByVal blnErrOff As Boolean) As CsvTransferForm
        Dim frm As New CsvTransferForm
        Drive(frm, Stp(AddressOf Main, Sub(f)
                                           frm.rbnERROff.Checked = blnErrOff
                                           Press(frm, Keys.F10)
                                       End Sub),
              Stp(AddressOf Main, Sub(f)
                                  End Sub))
        Return frm
    End Function

    Private Shared Function Counts(ByVal frm As CsvTransferForm) As String()
        Return {frm.lblRead_Co.Text, frm.lblOK_Co.Text, frm.lblOKNG_Co.Text, frm.lblNG_Co.Text}
    End Function

    Private Shared Function Row(ByVal intJan As Long) As DataRow
        Return gdtbMain.Select("JAN = " & intJan).First()
    End Function

    ''' <summary>Default definition plus supplier (col 6, checked) and cost total (col 7); the last row has quantity 0.</summary>
    Private Shared Sub ReadJobDefinition()
        WriteDefinition(Function(d)
                            d.Xml仕入先 = Entry("仕入先", "0001", "006", "00001", "001", "0000", "0006", "1")
                            d.Xml原価合計 = Entry("原価合計税抜", "0001", "007", "00000", "001", "0000", "0009", "0")
                            Return d
                        End Function)
        WriteInput("店舗,日付,棚,JAN,数量,仕入先,原価合計",
                   "1,20261201,1,4900000000001,3,600,100",
                   "2,20261201,1,4900000000002,2,500,400",
                   "9,20261201,1,4900000000003,1,500,90",
                   "1,20261301,1,4900000000004,1,500,200",
                   "1,20261201,1",
                   "1,20261201,1,4999999999999,1,500,10",
                   "1,20261201,1,4900000000002,0,500,400")
    End Sub

    <Test>
    Public Sub F10_CountsRowsAndPricesThem()
        ReadJobDefinition()
        Dim frm = ReadWith(False)
        Assert.That(Counts(frm), Iz.EqualTo({"7", "3", "3", "1"}))
        ' quantity 0 with the cost total from the file: the unit price from the master, not total / 0
        Assert.That({gudtTNATZ(7).mdecDKIN, gudtTNATZ(7).mdecDKEI}, Iz.EqualTo({200D, 400D}))
        ' store 1's own product row: supplier kept from the file, cost total from the file, sale price from the master
        Dim drw = Row(4900000000001)
        Assert.That({drw("SIIRE"), drw("DKEI"), drw("UKIN"), drw("UKEI")}, Iz.EqualTo({600, 100D, 140D, 420D}))
        Assert.That(CDec(drw("DKIN")), Iz.EqualTo(100D / 3))
        ' other store: the TENPO 0 product
        Assert.That(Row(4900000000002)("UKIN"), Iz.EqualTo(300D))
        Assert.That(CInt(drw("SEQ")), Iz.GreaterThan(0))
        Dim blnKey = frm.CntFP.mcntFPintF_FUNC
        Assert.That({blnKey(5), blnKey(8), blnKey(10), blnKey(12), blnKey(13)}, Iz.EqualTo({True, True, False, True, False}))
        frm.Close()

        Reset()
        ReadJobDefinition()
        frm = ReadWith(True)
        Assert.That(Counts(frm), Iz.EqualTo({"7", "3", "0", "4"}))
        frm.Close()
    End Sub

    <Test>
    Public Sub F10_MissingInputSaysNothingToProcess()
        WriteDefinition()
        Dim frm As New CsvTransferForm
        Dim strMsg As String = Nothing
        Drive(frm, Stp(AddressOf Main, Sub(f) Press(frm, Keys.F10)),
              MsgStep(Sub(s) strMsg = s),
              Stp(AddressOf Main, Sub(f)
                                  End Sub))
        Assert.That(strMsg, Iz.EqualTo("処理対象はありませんでした。"))
        Assert.That(frm.CntFP.mcntFPintF_FUNC(10), Iz.True)
        frm.Close()
    End Sub

    ''' <summary>
    ''' Every check kind, the type and header lines, the tax derivation and the slip breaks, on one file:
    ''' store, 区分 (empty allowed), line, date, time, JAN, quantity (zero and 4 digits checked, empty flagged),
    ''' department, tax kind and tax-inclusive cost from the file.
    ''' </summary>
    <Test>
    Public Sub F10_ChecksEachRuleOnTheRows()
        WriteDefinition(Function(d)
                            d.Xml種別 = Entry("TANA", "0001", "000", "00000", "000", "0000", "0000", "0")
                            d.Xml店舗 = Entry("店舗", "0001", "001", "00001", "001", "0001", "0005", "1")
                            d.Xml区分 = Entry("区分", "0001", "002", "00000", "001", "0000", "0002", "0")
                            d.Xml行番号 = Entry("行番号", "0001", "003", "00000", "001", "0000", "0003", "0")
                            d.Xml棚卸日付 = Entry("棚卸日付", "0001", "004", "00001", "001", "0001", "0008", "1")
                            d.Xml棚卸時間 = Entry("棚卸時間", "0001", "005", "00001", "001", "0000", "0008", "0")
                            d.Xml棚番号 = Entry("棚番号", "0000", "000", "00000", "001", "0000", "0008", "0")
                            d.Xml商品 = Entry("商品", "0001", "006", "00000", "001", "0000", "0013", "0")
                            d.Xml数量 = Entry("数量", "0001", "007", "00000", "001", "0001", "0004", "1")
                            d.Xml部門 = Entry("部門", "0001", "008", "00001", "001", "0000", "0004", "1")
                            d.Xml税区分 = Entry("税区分", "0001", "009", "00000", "001", "0000", "0001", "0")
                            d.Xml原価S = Entry("原価税込", "0001", "010", "00000", "001", "0000", "0010", "0")
                            d.Xml品番 = Entry("品番", "0001", "011", "00000", "000", "0000", "0005", "0")
                            Return d
                        End Function)
        WriteInput("TANA", "header",
                   "1,1,1,20191001,100000,4900000000002,2,20,0,110,A",      ' 1 rate 10% from ZDATE on
                   "1,1,2,20190930,100000,4900000000002,2,20,0,108,A",      ' 2 rate 8% before ZDATE
                   "1,1,3,20191001,100000,4900000000003,1,30,2,500,A",      ' 3 non-taxable kind
                   "1,1,3,20191001,100000,4900000000002,1,20,0,110,A",      ' 4 duplicate key
                   "1,1,4,20191001,100000,4900000000002,1,10,9,110,A",      ' 5 kind 9 from the department (10: SIRTAX 1, 8%)
                   "1,,5,20191001,100000,4900000000002,1,20,0,110,A",       ' 6 empty 区分 -> 0 (C)
                   "1,1,6,20191301,250000,4900000000002,1,20,0,110,A",      ' 7 bad date and time
                   "1,1,7,20191001,100000,4900000000002,0,20,0,110,A",      ' 8 zero quantity (Z)
                   "1,1,8,20191001,100000,4900000000002,12345,20,0,110,A",  ' 9 five digits (B)
                   "1,1,9,20191001,100000,4900000000002,,20,0,110,A",       '10 empty quantity (Nu)
                   "1,1,10,20191001,100000,4900000000002,x,20,0,110,A",     '11 not numeric (N)
                   "1,1,11,20191001,100000,4900000000002,1,99,0,110,A",     '12 unknown department
                   "1,1,12,20191001,100000,4900000000002,1,20,0,110,ABCDEF", '13 text too long (B)
                   "2,1,1,20191001,100000,4900000000002,1,20,0,110,A",      '14 other store: new slip
                   "1,1,2,20191001,100000,4900000000002,1")                 '15 short row
        Dim frm = ReadWith(False)
        Assert.That(Counts(frm), Iz.EqualTo({"15", "5", "7", "3"}))
        Dim err = gudtTNATZ.Skip(1).Select(Function(t) t.mintERR.ToString() & (t.mstrErr & "").Replace(" ", "").Replace("　", "")).ToArray()
        Assert.That(err, Iz.EqualTo({"0", "0", "0", "9,(キー重複)", "0", "9,区分(C)", "1,棚卸日付(DATE),棚卸時間(DATE)", "1,数量(Z)",
                                     "1,数量(B)", "1,数量(Nu)", "1,数量(N)", "1,部門(99)", "1,品番(B)", "0", "9,全体長(7)"}))
        Dim dkin = gudtTNATZ.Skip(1).Take(5).Select(Function(t) t.mdecDKIN).ToArray()
        Assert.That(dkin, Iz.EqualTo({100D, 100D, 500D, 100D, 101.85D}))
        Assert.That(gudtTNATZ(5).mintTAXKUBN, Iz.EqualTo(1))
        Assert.That(gudtTNATZ(1).mdecDKEIS, Iz.EqualTo(220D))
        ' one slip for store 1 (line numbers from the file), a new SEQ and PR_SEQ for store 2
        Assert.That(gudtTNATZ(2).mintSEQ, Iz.EqualTo(gudtTNATZ(1).mintSEQ))
        Assert.That(gudtTNATZ(2).mintDENP, Iz.EqualTo(gudtTNATZ(1).mintSEQ))
        Assert.That(gudtTNATZ(14).mintSEQ, Iz.Not.EqualTo(gudtTNATZ(13).mintSEQ))
        Assert.That(gudtTNATZ(14).mintPR_SEQ, Iz.Not.EqualTo(gudtTNATZ(13).mintPR_SEQ))
        frm.Close()
    End Sub
End Class
