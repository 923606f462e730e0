' Turns CSV text into the form's import rows and writes them to the database. Definition rows are
' split into arrays of item settings (gudt項目Data), command strings and report header names. Code
' master tables are loaded into keyed DataTables, and the Fnc*_Check functions look codes up in
' them. So SubDataTable_set must run before any check. Each import row in gudtTNATZ can then be
' filled from the product and department masters and grouped into slips with sequence numbers. It
' is then added to gdtbMain, and Fncデータ出力実行_Go copies gdtbMain into the insert array and writes it
' in one transaction.
Partial Public Class CsvTransferForm
    Inherits System.Windows.Forms.Form

    '----------------------------------------------------------------------
    '処 理 名：項目定義変換処理
    '関 数 名：sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
    '
    '戻    値：なし
    '
    '引    数：ByVal strData()  As String　：　CSV記述内容
    '　　　　：ByVal intI As Integer　：　行カウンタ
    '
    '機能説明：NoおよびNm（項目名）にもとづいて定義されている項目をO_Data型配列
    '　　　　：gudt項目Data()へセットする。
    '----------------------------------------------------------------------*/
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Copies one definition row into slot intI, field by field in fixed order, so strData
        ' needs at least nine elements. Text goes straight into numeric fields through implicit
        ' conversion, so a non-numeric value in fields 2 to 8 raises a conversion error instead of
        ' being skipped.
        With gudt項目Data(intI)
            .strDummy = strData(0)
            .strName = strData(1)
            ' intFlag greater than zero marks the item as in use, and only items in use can raise
            ' the column maximum below.
            .intFlag = strData(2)
            .intColam = strData(3)
            .intCheck = strData(4)
            .intNumeric = strData(5)
            .intZero = strData(6)
            .intByte = strData(7)
            .intNull = strData(8)
            '初期Data
            If intI < 100 AndAlso .intFlag > 0 AndAlso .intColam > gintMax_SITZMcolam Then
                ' gintMax_SITZMcolam keeps the largest column number of any item in use read so
                ' far. For example, items in use at columns 3, 7 and 5 leave it at 7.
                gintMax_SITZMcolam = .intColam
            End If
            '項目
            If .intFlag > 0 AndAlso .intColam > gintMax_SITZMcolam Then
                ' The maximum is never lowered here, so it starts from whatever value it held
                ' before the first definition row was read.
                gintMax_SITZMcolam = .intColam
            End If
        End With
    End Sub
    '----------------------------------------------------------------------
    '処 理 名：Ｃｏｍｍａｎｄ項目定義変換処理
    '関 数 名：subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
    '
    '戻    値：なし
    '
    '引    数：ByVal strData()  As String　：　CSV記述内容
    '
    '機能説明：NoおよびNmにもとづいて定義されているCommand項目を
    '　　　　：gudtCommandData()へセットする
    '----------------------------------------------------------------------*/
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        ' Each CSV field is stored one slot higher: field 0 goes to gudtCommandData(1), up to
        ' field 4 in slot 5.
        Dim intLoop As Integer
        ' With fewer than five fields the later slots keep their earlier values. Fields past the
        ' fifth fall into Case Else and are ignored, and slot 0 is never written.
        For intLoop = 0 To strData.GetUpperBound(0)
            Select Case intLoop
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)
                Case Else
            End Select
        Next intLoop
    End Sub
    '----------------------------------------------------------------------
    '処 理 名：帳票ヘッダー項目定義変換処理
    '関 数 名：sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
    '
    '戻    値：なし
    '
    '引    数：ByVal strData()  As String　：　CSV記述内容
    '　　　　：ByVal intI As Integer　：　行カウンタ
    '
    '機能説明：Noにもとづいて定義されている印字項目を帳票ヘッダー項目Data配列
    '　　　　：gudt帳票ヘッダー項目Data()へセットする
    '----------------------------------------------------------------------*/
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Field 0 of the row is not copied; fields 1 to 30 fill header names 1 to 30 in order. The
        ' row must therefore have at least 31 elements, or the read past its end raises
        ' IndexOutOfRangeException.
        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With
    End Sub

    '----------------------------------------------------------------------
    '処 理 名：コンボボックス用意処理
    'パラメタ：なし
    '戻 り 値：なし
    '機能説明：使用するコンボボックスの内容をセット
    '----------------------------------------------------------------------
    Private Sub SubDataTable_set()

        '部分ＤＢ用
        Call SubDataTable_Tenpo()
        ' Each loader adds its key columns to an existing table, and DataColumnCollection.Add
        ' throws on a duplicate column name. So this set-up can run only once for the same table
        ' objects.
        Call SubDataTable_bumon()
        Call SubDataTable_maker()
        Call SubDataTable_Class()
        Call SubDataTable_Siire()
        Call SubDataTable_Hinban()
        Call SubDataTable_Tanto()
        Call SubDataTable_Sname()
    End Sub

    '----------------------------------------------------------------------
    '処 理 名：店舗ＤＢコンボボックス用意処理
    'パラメタ：なし
    '戻 り 値：なし
    '機能説明：使用するコンボボックスの内容をセット
    '----------------------------------------------------------------------
    Private Sub SubDataTable_Tenpo()
        ' A one-element array is what DataTable.PrimaryKey takes. The key is set before loading so
        ' that FncTenpo_Check can use Rows.Find on the CD column.
        Dim colPkey(0) As DataColumn

        ' The column is typed Int32, and FncTenpo_Check passes an Integer to Rows.Find, so the key
        ' types match.
        colPkey(0) = gdtbTenpo.Columns.Add("CD", Type.GetType("System.Int32"))
        gdtbTenpo.PrimaryKey = colPkey
        With gobjTenpo
            .mintKAISYA = gintIni会社
            ' The loader fills the keyed table with rows for the company from the initial
            ' settings.
            Call .fncSQL_DataTable_Index_Get(gdtbTenpo)
        End With
    End Sub

    '----------------------------------------------------------------------
    '処 理 名：部門ＤＢコンボボックス用意処理
    'パラメタ：なし
    '戻 り 値：なし
    '機能説明：使用するコンボボックスの内容をセット
    '----------------------------------------------------------------------
    Private Sub SubDataTable_bumon()
        Dim colPkey(0) As DataColumn

        ' As for stores: an Int32 CD key for FncBumon_Check.
        colPkey(0) = gdtbBumon.Columns.Add("CD", Type.GetType("System.Int32"))
        gdtbBumon.PrimaryKey = colPkey
        With gobjBumon
            .mintKaisya = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbBumon)
        End With
    End Sub

    '----------------------------------------------------------------------
    '処 理 名：メーカーＤＢコンボボックス用意処理
    'パラメタ：なし
    '戻 り 値：なし
    '機能説明：使用するコンボボックスの内容をセット
    '----------------------------------------------------------------------
    Private Sub SubDataTable_maker()
        Dim colPkey(0) As DataColumn

        ' An Int32 CD key that FncMaker_Check searches with Rows.Find.
        colPkey(0) = gdtbMaker.Columns.Add("CD", Type.GetType("System.Int32"))
        gdtbMaker.PrimaryKey = colPkey
        With gobjMaker
            .mintKaisya = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbMaker)
        End With

    End Sub

    '----------------------------------------------------------------------
    '処 理 名：クラスＤＢコンボボックス用意処理
    'パラメタ：なし
    '戻 り 値：なし
    '機能説明：使用するコンボボックスの内容をセット
    '----------------------------------------------------------------------
    Private Sub SubDataTable_Class()
        Dim colPkey(0) As DataColumn

        ' An Int32 CD key used by FncClass_Check.
        colPkey(0) = gdtbClass.Columns.Add("CD", Type.GetType("System.Int32"))
        gdtbClass.PrimaryKey = colPkey

        With gobjClass
            .mintKaisya = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbClass)
        End With
    End Sub

    '----------------------------------------------------------------------
    '処 理 名：仕入先ＤＢコンボボックス用意処理
    'パラメタ：なし
    '戻 り 値：なし
    '機能説明：使用するコンボボックスの内容をセット
    '----------------------------------------------------------------------
    Private Sub SubDataTable_Siire()
        Dim colPkey(0) As DataColumn

        ' An Int32 CD key used by FncSiire_Check.
        colPkey(0) = gdtbSiire.Columns.Add("CD", Type.GetType("System.Int32"))
        gdtbSiire.PrimaryKey = colPkey

        With gobjSiire
            .mintKAISYA = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbSiire)
        End With
    End Sub


    ''' <summary>
    ''' Product numbers are unique only within a maker, so the key is the pair (MAKER, HINBAN).
    ''' </summary>
    Private Sub SubDataTable_Hinban()
        Dim colPkey(1) As DataColumn

        ' Key order matters: FncHinban_Check passes the maker first and the trimmed product number
        ' second.
        colPkey(0) = gdtbHinban.Columns.Add("MAKER", Type.GetType("System.Int32"))
        colPkey(1) = gdtbHinban.Columns.Add("HINBAN", Type.GetType("System.String"))
        gdtbHinban.PrimaryKey = colPkey

        With gobjHinban
            .mintKAISYA = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbHinban)
        End With
    End Sub

    Private Sub SubDataTable_Tanto()
        Dim colPkey(0) As DataColumn

        ' The staff code key is Int64, which is why FncTanto_Check takes a Long rather than an
        ' Integer.
        colPkey(0) = gdtbTanto.Columns.Add("CD", Type.GetType("System.Int64"))
        gdtbTanto.PrimaryKey = colPkey

        With gobjTanto
            .mintKAISYA = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbTanto)
        End With
    End Sub

    Private Sub SubDataTable_Sname()
        ' Keyed by the pair (Main, Sub), searched in that order by FncSName_Check.
        Dim colPkey(1) As DataColumn

        colPkey(0) = gdtbSname.Columns.Add("Main", Type.GetType("System.Int32"))
        colPkey(1) = gdtbSname.Columns.Add("Sub", Type.GetType("System.Int32"))
        gdtbSname.PrimaryKey = colPkey

        With gobjSname
            .mintKaisya = gintIni会社
            Call .fncSQL_DataTable_Index_Get(gdtbSname)
        End With
    End Sub

    '----------------------------------------------------------------------
    '処 理 名：店舗チェック
    'パラメタ：intCD
    '戻 り 値：成功（True),失敗(False)
    '----------------------------------------------------------------------
    Private Function FncTenpo_Check(ByVal intCD As Integer) As Boolean
        ' A zero code counts as "not entered" and passes. Only a nonzero code that is missing from
        ' the loaded store table returns False.
        Dim blnReturnCode As Boolean = True
        Dim sKey(0) As Object
        If intCD = 0 Then

        Else
            sKey(0) = intCD
            ' Rows.Find works only because SubDataTable_Tenpo set CD as the primary key. Without a
            ' key it would throw MissingPrimaryKeyException.
            Dim drwFind As DataRow = gdtbTenpo.Rows.Find(sKey)
            If drwFind Is Nothing Then
                blnReturnCode = False
            End If
        End If
        Return blnReturnCode
    End Function

    '----------------------------------------------------------------------
    '処 理 名：部門チェック
    'パラメタ：intCD
    '戻 り 値：成功（True),失敗(False)
    '----------------------------------------------------------------------
    Private Function FncBumon_Check(ByVal intCD As Integer) As Boolean
        ' Same rule as the store check: zero passes, and a nonzero code must exist in gdtbBumon.
        Dim blnReturnCode As Boolean = True
        Dim sKey(0) As Object
        If intCD = 0 Then

        Else
            sKey(0) = intCD
            Dim drwFind As DataRow = gdtbBumon.Rows.Find(sKey)
            If drwFind Is Nothing Then
                blnReturnCode = False
            End If
        End If
        Return blnReturnCode
    End Function

    '----------------------------------------------------------------------
    '処 理 名：メーカーチェック
    'パラメタ：intCD
    '戻 り 値：成功（True),失敗(False)
    '----------------------------------------------------------------------
    Private Function FncMaker_Check(ByVal intCD As Integer) As Boolean
        ' Same rule: zero passes, and a nonzero code must exist in gdtbMaker.
        Dim blnReturnCode As Boolean = True
        Dim sKey(0) As Object
        If intCD = 0 Then

        Else
            sKey(0) = intCD
            Dim drwFind As DataRow = gdtbMaker.Rows.Find(sKey)
            If drwFind Is Nothing Then
                blnReturnCode = False
            End If
        End If
        Return blnReturnCode
    End Function

    '----------------------------------------------------------------------
    '処 理 名：クラスチェック
    'パラメタ：intCD
    '戻 り 値：成功（True),失敗(False)
    '----------------------------------------------------------------------
    Private Function FncClass_Check(ByVal intCD As Integer) As Boolean
        ' Same rule: zero passes, and a nonzero code must exist in gdtbClass.
        Dim blnReturnCode As Boolean = True
        Dim sKey(0) As Object
        If intCD = 0 Then

        Else
            sKey(0) = intCD
            Dim drwFind As DataRow = gdtbClass.Rows.Find(sKey)
            If drwFind Is Nothing Then
                blnReturnCode = False
            End If
        End If
        Return blnReturnCode
    End Function

    '----------------------------------------------------------------------
    '処 理 名：仕入先チェック
    'パラメタ：intCD
    '戻 り 値：成功（True),失敗(False)
    '----------------------------------------------------------------------
    Private Function FncSiire_Check(ByVal intCD As Integer) As Boolean
        ' Same rule: zero passes, and a nonzero code must exist in gdtbSiire.
        Dim blnReturnCode As Boolean = True
        Dim sKey(0) As Object
        If intCD = 0 Then

        Else
            sKey(0) = intCD
            Dim drwFind As DataRow = gdtbSiire.Rows.Find(sKey)
            If drwFind Is Nothing Then
                blnReturnCode = False
            End If
        End If
        Return blnReturnCode
    End Function

    ''' <summary>
    ''' A blank or all-space product number passes whatever the maker is. Otherwise the pair (maker,
    ''' trimmed number) must exist, so maker 5 with " A1 " looks up (5, "A1").
    ''' </summary>
    Private Function FncHinban_Check(ByVal intMaker As Integer, ByVal strHinban As String) As Boolean
        Dim blnReturnCode As Boolean = True
        Dim sKey(1) As Object
        ' strHinban must not be Nothing, since Trim is called on it directly.
        If strHinban.Trim() = "" Then

        Else
            sKey(0) = intMaker
            sKey(1) = strHinban.Trim()
            Dim drwFind As DataRow = gdtbHinban.Rows.Find(sKey)
            If drwFind Is Nothing Then
                blnReturnCode = False
            End If
        End If
        Return blnReturnCode
    End Function

    ''' <summary>
    ''' Zero passes; any other staff code must be a key in gdtbTanto.
    ''' </summary>
    Private Function FncTanto_Check(ByVal lngCD As Long) As Boolean
        Dim blnReturnCode As Boolean = True
        Dim sKey(0) As Object
        If lngCD = 0 Then

        Else
            sKey(0) = lngCD
            Dim drwFind As DataRow = gdtbTanto.Rows.Find(sKey)
            If drwFind Is Nothing Then
                blnReturnCode = False
            End If
        End If
        Return blnReturnCode
    End Function

    ''' <summary>
    ''' Only the sub code decides whether a check is made. With intSub zero the result is True even
    ''' when intMain is nonzero, and otherwise the pair (intMain, intSub) must exist.
    ''' </summary>
    Private Function FncSName_Check(ByVal intMain As Integer, ByVal intSub As Integer) As Boolean
        Dim blnReturnCode As Boolean = True
        Dim sKey(1) As Object
        If intSub = 0 Then

        Else
            sKey(0) = intMain
            sKey(1) = intSub
            Dim drwFind As DataRow = gdtbSname.Rows.Find(sKey)
            If drwFind Is Nothing Then
                blnReturnCode = False
            End If
        End If
        Return blnReturnCode
    End Function

    '----------------------------------------------------------------------
    '処 理 名：部門分類データ検索処理
    'パラメタ：intline
    '戻 り 値：なし
    '----------------------------------------------------------------------
    Private Sub subBUMON_Data_GET(ByVal intline As Integer)
        ' Looks up the department of row intline and, when it is found, replaces the row's tax
        ' class with the department's mintSIRTAX. When the lookup fails the row keeps its existing
        ' tax class.
        With gobjBumon
            ' The department object's buffer is cleared first, so values left from an earlier
            ' lookup (for example in FncTAX_Comp) cannot leak into this one.
            Call .sub部門_Clear_All()
            .mudtBUMON(0).mintKAISYA = gintIni会社
            .mudtBUMON(0).mintCD = gudtTNATZ(intline).mintBUMON
            If .fnc部門_get() = True Then
                gudtTNATZ(intline).mintTAXKUBN = .mudtBUMON(0).mintSIRTAX
            End If
        End With

    End Sub

    '----------------------------------------------------------------------
    '処 理 名：商品ＤＢ検索処理
    'パラメタ：intLine
    '戻 り 値：なし
    '----------------------------------------------------------------------
    Private Sub subSyohn_Data_GET(ByVal intLine As Integer)
        ' Tries the product under the row's own store first, then under store 0. The row is filled
        ' only when one of the two lookups succeeds.
        With gobjSyohn
            Call .sub商品_Clear_All()
            .mudtSYOHN(0).mintKAISYA = gintIni会社
            .mudtSYOHN(0).mintTENPO = gudtTNATZ(intLine).mintTENPO
            .mudtSYOHN(0).mlngCD = gudtTNATZ(intLine).mlngJAN
            If .fnc商品_get() = False Then
                'ない場合はTENPO＝０で検索
                .mudtSYOHN(0).mintTENPO = 0
                ' If the store-0 lookup also fails, the row is left exactly as read from the file.
                If .fnc商品_get() = False Then Exit Sub
                Call subSyohn_Data_Set(intLine)
            Else
                Call subSyohn_Data_Set(intLine)
            End If
        End With

    End Sub

    '----------------------------------------------------------------------
    '処 理 名：商品データセット処理
    'パラメタ：intline
    '戻 り 値：なし
    '機能説明：商品データの受け渡し
    '----------------------------------------------------------------------
    Private Sub subSyohn_Data_Set(ByVal intline As Integer)

        ' Only items whose definition flag is KOTEI_BI are overwritten from the product master.
        ' The supplier is taken from the master only when gintKoteiSiire is KOTEIUMU_NASI.
        With gudtTNATZ(intline)
            ' The supplier item is reached through the fixed index 14, not through a named index
            ' variable like the other items.
            If gintKoteiSiire = KOTEIUMU_NASI AndAlso
                gudt項目Data(14).intFlag = KOTEI_BI Then
                .mintSIIRE = gobjSyohn.mudtSYOHN(0).mintSIIRE
            End If
            ' Each item below follows the same rule, and items with any other flag keep the value
            ' that came from the file.
            If gudt項目Data(gintTANTOU).intFlag = KOTEI_BI Then
                .mlngTANTO = gobjSyohn.mudtSYOHN(0).mlngTANTO
            End If
            If gudt項目Data(gintMaker).intFlag = KOTEI_BI Then
                .mintMaker = gobjSyohn.mudtSYOHN(0).mintMAKER
            End If
            If gudt項目Data(gintBUMON).intFlag = KOTEI_BI Then
                .mintBUMON = gobjSyohn.mudtSYOHN(0).mintBUMON
            End If
            If gudt項目Data(gintITAKU).intFlag = KOTEI_BI Then
                .mintITAK = gobjSyohn.mudtSYOHN(0).mintITAK
            End If

            If gudt項目Data(gintHINBAN).intFlag = KOTEI_BI Then
                .mstrHINBAN = gobjSyohn.mudtSYOHN(0).mstrHINBAN
            End If
            If gudt項目Data(gintCOLONO).intFlag = KOTEI_BI Then
                .mintCOLONO = gobjSyohn.mudtSYOHN(0).mintCOLONO
            End If
            If gudt項目Data(gintSIZENO).intFlag = KOTEI_BI Then
                .mintSIZENO = gobjSyohn.mudtSYOHN(0).mintSIZENO
            End If
            If gudt項目Data(gintKISETU).intFlag = KOTEI_BI Then
                .mintKISETU = gobjSyohn.mudtSYOHN(0).mintKISETU
            End If
            If gudt項目Data(gintCOLOR).intFlag = KOTEI_BI Then
                .mstrCOLOR = gobjSyohn.mudtSYOHN(0).mstrCOLOR
            End If
            If gudt項目Data(gintSSIZE).intFlag = KOTEI_BI Then
                .mstrSSIZE = gobjSyohn.mudtSYOHN(0).mstrSSIZE
            End If


            ' The tax class comes from the product's mintURITAX here, whereas subBUMON_Data_GET
            ' uses the department's mintSIRTAX. The last of the two to run decides the row's
            ' value.
            If gudt項目Data(gintTAXKUBN).intFlag = KOTEI_BI Then
                .mintTAXKUBN = gobjSyohn.mudtSYOHN(0).mintURITAX
            End If
        End With
    End Sub

    ''' <summary>
    ''' Zero counts as "not entered" and passes. Any other value is read as eight digits, yyyyMMdd.
    ''' </summary>
    Private Function FncDate_Check(ByVal intdate As Integer) As Boolean
        Dim blnReturnCode As Boolean = True
        If intdate = 0 Then

        Else
            ' The format string puts date separators after the fourth and sixth digits, so a month
            ' of 13 or a day of 32 fails IsDate. Because "/" is the date separator placeholder,
            ' the separator follows the current culture.
            If IsDate(Format(intdate, "0000/00/00")) Then
            Else
                blnReturnCode = False
            End If
        End If
        Return blnReturnCode
    End Function


    ''' <summary>
    ''' Finds the tax number and, if needed, the tax class from the department, then leaves the
    ''' arithmetic to FncTaxSyori. An unknown department falls back to tax number 1.
    ''' </summary>
    Private Function FncTAX_Comp(ByVal decSou As Decimal, ByVal blnTAX As Boolean, ByVal intBUMON As Integer, ByVal intTAXKUBN As Integer, ByVal intDATE As Integer) As Decimal
        FncTAX_Comp = 0

        ' The shared tax object is set to two digits before each calculation, since FncTaxSyori
        ' does not set it itself.
        gobj共通TAX.mintInKeta = 2

        Dim intTAXNO As Integer

        With gobjBumon
            Call .sub部門_Clear_All()
            .mudtBUMON(0).mintKAISYA = gintIni会社
            .mudtBUMON(0).mintCD = intBUMON
            If .fnc部門_get() = True Then
                intTAXNO = .mudtBUMON(0).mintTAXNO
                ' Tax class 9 means "take it from the department", so it is replaced by the
                ' department's mintSIRTAX. If the department is not found, class 9 is passed on
                ' unchanged.
                If intTAXKUBN = 9 Then
                    '9の場合部門ＤＢより
                    intTAXKUBN = .mudtBUMON(0).mintSIRTAX
                End If
            Else
                intTAXNO = 1
            End If
        End With
        ' mintHasu is a form-level value passed as the rounding type used by the shared tax
        ' object.
        Return FncTaxSyori(intDATE, intTAXNO, intTAXKUBN, mintHasu, blnTAX, decSou)

    End Function

    ''' <summary>
    ''' Returns the amount converted between tax-included and tax-excluded form. When the class is
    ''' non-taxable or the tax master lookup fails, the input amount comes back unchanged.
    ''' </summary>
    Private Function FncTaxSyori( _
          ByVal intDate As Integer _
        , ByVal intTaxNo As Integer _
        , ByVal intTaxKubn As Integer _
        , ByVal intHasu As Integer _
        , ByVal blnIN As Boolean _
        , ByVal decSouData As Decimal) As Decimal '戻り値:補正後消費税額、

        Dim decRetuTAX As Decimal '消費税額
        decRetuTAX = decSouData


        If intTaxKubn <> TAXKUBUN_HIKAZEI Then

            '消費税額（非課税以外の場合）

            'TAX取得
            Dim decTAX As Decimal
            With gobjTaxMF
                .mintKAISYA = gintIni会社
                .mintCD = intTaxNo
                If .fncTAXMF_Check() = True Then
                    ' An unset switch date (0) or a switch date after intDate selects mdecRITU1. A
                    ' date on or after the switch selects mdecRITU2.
                    If .mintZDATE = 0 Or .mintZDATE > intDate Then
                        decTAX = .mdecRITU1
                    Else
                        decTAX = .mdecRITU2
                    End If

                    '補正TAX
                    If blnIN Then
                        With gobj共通TAX
                            .mdecTAXOutData = decSouData
                            .mintInType = intHasu
                            ' The rate is converted to Integer, and CInt uses banker's rounding,
                            ' so a fractional rate such as 8.5 becomes 8.
                            .mintTAX = CInt(decTAX)
                            Call .subTAXIN()
                        End With
                        decRetuTAX = gobj共通TAX.mdecTAXInData
                    Else
                        With gobj共通TAX
                            .mdecTAXInData = decSouData
                            .mintInType = intHasu
                            .mintTAX = CInt(decTAX)
                            Call .subTAXOut()
                        End With
                        decRetuTAX = gobj共通TAX.mdecTAXOutData
                    End If

                End If
            End With
        End If
        Return decRetuTAX
    End Function

    ''' <summary>
    ''' Selecting all text on click lets the next keystroke replace the whole value. DirectCast
    ''' throws if the handler is attached to anything other than a TextBox.
    ''' </summary>
    Private Sub subTextBox_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim txt As TextBox = DirectCast(sender, TextBox)
        txt.SelectAll()
    End Sub

    ''' <summary>
    ''' Reads row intLine - 1, so intLine must be at least 1 and gudtTNATZ(0) must exist. Rows have
    ''' to be processed in ascending order for the grouping to hold.
    ''' </summary>
    Private Sub SubgudtTNATZ_To_GdtbMain_Go(ByVal intLine As Integer)
        Dim intChanTenpo As Integer
        Dim intChanHtno As Integer
        Dim intChanKubun As Integer
        Dim intChanDenp As Integer

        With gudtTNATZ(intLine)
            ' By default the row continues the previous row's slip and print sequence numbers. A
            ' new pair is drawn only when the row starts a new group.
            .mintSEQ = gudtTNATZ(intLine - 1).mintSEQ
            .mintPR_SEQ = gudtTNATZ(intLine - 1).mintPR_SEQ

            ' The first row resets the line counter and always draws a fresh pair. Its "previous"
            ' values are zeros, so a nonzero store or terminal then draws a second pair in the
            ' change test below.
            If intLine = 1 Then
                intChanTenpo = 0
                intChanHtno = 0
                intChanKubun = 0
                intChanDenp = 0
                gintWriteLine = 0
                .mintSEQ = Fnc棚卸SEQ_Get()
                .mintPR_SEQ = Fnc棚卸SEQ_PR_Get()
            ' A footer row, or a slip that already holds gintTADENGYO lines, is compared against
            ' zeros. A row with any nonzero store, terminal, kind or slip value therefore starts a
            ' new slip.
            ElseIf .mintGYO = FOOT_GYO Or gintWriteLine >= gintTADENGYO Then
                intChanTenpo = 0
                intChanHtno = 0
                intChanKubun = 0
                intChanDenp = 0
            Else
                intChanTenpo = gudtTNATZ(intLine - 1).mintTENPO
                intChanHtno = gudtTNATZ(intLine - 1).mintHTNO
                intChanKubun = gudtTNATZ(intLine - 1).mintKUBN
                intChanDenp = gudtTNATZ(intLine - 1).mintDENP
            End If

            ' When the slip number is generated, it is first set to the previous row's value so
            ' that it cannot trigger a break on its own.
            If gudt項目Data(gintDENP).intFlag = KOTEI_BI Then
                .mintDENP = intChanDenp
            End If
            If gudt項目Data(gintSAGYO).intFlag = KOTEI_BI Then
                .mintKUBN = intChanKubun
            End If
            If .mintTENPO <> intChanTenpo Or .mintHTNO <> intChanHtno _
                Or .mintKUBN <> intChanKubun Or .mintDENP <> intChanDenp Then
                .mintSEQ = Fnc棚卸SEQ_Get()
                .mintPR_SEQ = Fnc棚卸SEQ_PR_Get()
                gintWriteLine = 0
            End If
            gintWriteLine = gintWriteLine + 1
            If gudt項目Data(gintDENP).intFlag = KOTEI_BI Then
                ' A generated slip number equals the group's SEQ, and the next row inherits it
                ' through intChanDenp.
                .mintDENP = .mintSEQ
            End If
            If gudt項目Data(gintSAGYO).intFlag = KOTEI_BI Then
                .mintKUBN = 1
            End If
            If gudt項目Data(gintGYO).intFlag = KOTEI_BI Then
                .mintGYO = gintWriteLine
            Else
                ' When line numbers come from the file, a zero line still gets the running counter
                ' value.
                If .mintGYO = 0 Then
                    .mintGYO = gintWriteLine
                End If
            End If
            If gudt項目Data(gintSDATE).intFlag = KOTEI_BI Then
                ' The processing date is today's date in yyyyMMdd form, converted to the numeric
                ' field.
                .mintSDATE = Format(Now(), "yyyyMMdd")
            End If
            Call subgudtTNATZ_To_GdtbMain_Item(intLine)

        End With

    End Sub
    '----------------------------------------------------------------------
    '処 理 名：項目ごとのデータ出力
    '関 数 名：subgudtTNATZ_To_GdtbMain_Item(ByVal intLine As Integer)
    '戻    値：なし
    '引    数：上記に同じ
    '機能説明：出力処理の項目部分
    '----------------------------------------------------------------------
    Private Sub subgudtTNATZ_To_GdtbMain_Item(ByVal intLine As Integer)
        ' Adds the row to gdtbMain unless its eight-part key is already there. A duplicate is not
        ' added and is marked with error 9 instead.
        Dim intTNAERR As Integer
        Dim lngTANTO As Long
        Dim sKey(7) As Object

        With gudtTNATZ(intLine)
            '担当者コードデフォルト入力がされていない場合
            If gudt項目Data(gintTANTOU).intFlag = KOTEI_BI Then
                ' When the staff item is generated, the staff code from the initial settings is
                ' used instead of the row's own.
                lngTANTO = glngIni担当者
            Else
                lngTANTO = .mlngTANTO
            End If
            ' Error state 1 on the row is written as TNAERR 3; every other state is written as 0.
            If .mintERR = 1 Then
                intTNAERR = 3
            Else
                intTNAERR = 0
            End If
            sKey(0) = .mintTENPO
            sKey(1) = .mintHTNO
            sKey(2) = .mintDENP
            sKey(3) = .mintSEQ
            sKey(4) = .mintKUBN
            sKey(5) = .mintMKUBN
            sKey(6) = .mintGYO
            sKey(7) = .mintBGYO
            Dim drwWork As DataRow
            ' Find uses the eight values in this order, so gdtbMain's primary key must be these
            ' same eight columns in the same order.
            drwWork = gdtbMain.Rows.Find(sKey)
            If drwWork Is Nothing Then
                'データセット
                drwWork = gdtbMain.NewRow
                drwWork("TENPO") = .mintTENPO
                drwWork("HTNO") = .mintHTNO
                drwWork("DENP") = .mintDENP
                drwWork("SEQ") = .mintSEQ
                drwWork("KUBN") = .mintKUBN
                drwWork("MKUBN") = .mintMKUBN
                drwWork("GYO") = .mintGYO
                drwWork("BGYO") = .mintBGYO
                drwWork("SDATE") = .mintSDATE
                drwWork("STIME") = .mintSTIME
                drwWork("TANA") = .mintTANA
                drwWork("TANTO") = lngTANTO
                drwWork("SIIRE") = .mintSIIRE
                drwWork("MAKER") = .mintMaker
                drwWork("BUMON") = .mintBUMON
                drwWork("JAN") = .mlngJAN
                drwWork("ITAK") = .mintITAK
                drwWork("TAXKUBN") = .mintTAXKUBN
                drwWork("KOSU") = .mdecKOSU
                drwWork("DKIN") = .mdecDKIN
                drwWork("DKINS") = .mdecDKINS
                drwWork("UKIN") = .mdecUKIN
                drwWork("UKINS") = .mdecUKINS
                ' The totals are those subDKINUKIN_SYORI settled: read from the file or rebuilt.
                drwWork("DKEI") = .mdecDKEI
                drwWork("DKEIS") = .mdecDKEIS
                drwWork("UKEI") = .mdecUKEI
                drwWork("UKEIS") = .mdecUKEIS
                ' Every row added by this import gets SKUBN 3.
                drwWork("SKUBN") = 3
                drwWork("TNAERR") = intTNAERR
                drwWork("HINBAN") = .mstrHINBAN
                drwWork("COLONO") = .mintCOLONO
                drwWork("SIZENO") = .mintSIZENO
                drwWork("KISETU") = .mintKISETU
                drwWork("COLOR") = .mstrCOLOR
                drwWork("SSIZE") = .mstrSSIZE
                drwWork("CLASS") = .mintCLASS
                drwWork("HINBAN_N") = .mintHINBAN_N
                drwWork("COLOR_N") = .mintCOLOR_N
                drwWork("SEQ_PR") = .mintPR_SEQ


                gdtbMain.Rows.Add(drwWork)

            Else
                .mintERR = 9
                ' The duplicate note is appended, so earlier messages on the row are kept.
                .mstrErr = .mstrErr & ",(キー重複)"

            End If
        End With
    End Sub

    '----------------------------------------------------------------------
    '処 理 名：棚卸ＳＥＱ取得関数
    '機能説明：棚卸ＳＥＱを取得する。
    '----------------------------------------------------------------------
    Private Function Fnc棚卸SEQ_Get() As Integer
        ' The shared DB object fills mintTnatzSEQ_999 only when pfcGetTnatzSEQ_999 is called, so
        ' the two steps must stay in this order.
        With gobjCommDB
            Call .pfcGetTnatzSEQ_999()
            Return .mintTnatzSEQ_999
        End With
    End Function

    Private Function Fnc棚卸SEQ_PR_Get() As Integer
        ' Same two-step pattern for the print sequence number used as SEQ_PR.
        With gobjCommDB
            Call .pfcGetTnatzSEQ_888()
            Return .mintTnatzSEQ_888
        End With
    End Function
    '----------------------------------------------------------------------
    '処 理 名：出力処理実行関数
    '戻 り 値：成功（True),失敗(False)
    '機能説明：出力処理の実行。
    '   作成日：H19.01.05
    '----------------------------------------------------------------------
    Private Function Fncデータ出力実行_Go() As Boolean
        Dim intMAX As Integer
        Fncデータ出力実行_Go = True

        ' The insert array is sized from gdtbMain's row count, so every row that passed into
        ' gdtbMain is written.
        intMAX = gdtbMain.Rows.Count

        With gobjTNAT配列
            'まず配列 TNAT用のクリア
            Call .SubTNATZ_配列_Clear()
            ' The array is cleared and resized before SubTNATZ_配列_Data_set fills it.
            Call .SubTNATZ_配列_ReDim(intMAX)

            'データ設定
            Call SubTNATZ_配列_Data_set()

            'Trunzaction開始
            mtrnOracle = mcnnMate.BeginTransaction
            ' The array object must receive the transaction before its insert methods run, so that
            ' both inserts join the same transaction.
            gobjTNAT配列.mtrnOracle = mtrnOracle

            ' gintMax tells the insert methods how many entries to write.
            .gintMax = intMAX
            '棚卸変換

            If .FncTNATZ_Insert配列() Then
                '棚卸リスト履歴
                If gintIni履歴実行 = 1 Then     '初期パラメータ設定
                    ' The history insert runs only when the TNATZ insert succeeded and the initial
                    ' setting gintIni履歴実行 is 1.
                    If .FncTNAPR_Insert配列() = False Then
                        Fncデータ出力実行_Go = False
                    End If
                End If
            Else

                Fncデータ出力実行_Go = False
            End If
            ' Commit happens only when every insert that ran succeeded. On failure the function
            ' returns False without committing.
            If Fncデータ出力実行_Go Then
                'COMMIT！！
                mtrnOracle.Commit()
            End If
        End With
    End Function

End Class
