' Reads a CSV file line by line, skips the configured header lines and turns each remaining line
' into one element of gudtTNATZ, counting it as OK, OK-with-warning or NG. Control runs from
' FncCSV読込処理_GO to FncCSV_Data_処理 for each data line, then to FncCSV_Data_Check_Main for each
' mapped column, through the numeric, zero and byte checks, and into FncCSV_Data_Set, which writes
' the value or an error code into the record. After the columns are read, the lookup routines and
' subDKINUKIN_SYORI fill in missing prices and totals. The code shares the module-level array
' gudtTNATZ, the counters gintOK_Co, gintOKNG_Co and gintNG_Co, and the per-item settings in
' gudt項目Data. The reader resets the array and counters before the first line, so data records
' start at index 1.
Imports System.IO

Partial Public Class CsvTransferForm
	Inherits System.Windows.Forms.Form

#Region "ＣＳＶファイル読込処理"
	''' <summary>
	''' Returns False only when the first-line type check fails. A file whose rows are all NG still
	''' returns True, and its results show only in the counters.
	''' </summary>
	Private Function FncCSV読込処理_GO() As Boolean

		FncCSV読込処理_GO = True

		Dim objReadCSV As System.IO.StreamReader         'ファイル
		' Encoding.Default is the system's ANSI code page, so the file must be in that encoding,
		' not UTF-8.
		objReadCSV = New StreamReader(gstrReadFile, System.Text.Encoding.Default)

		Dim strReadCSV As String                         '読込文字列
		Dim strReadCSV_Sp() As String                    '読込文字列
		Dim lngReadCo As Integer                         'ファイル件数
		Dim intDataCo As Integer                         'データセット件数
		Dim intPntCo As Integer

		lngReadCo = 0
		gintOK_Co = 0
		gintOKNG_Co = 0
		gintNG_Co = 0
		intDataCo = 0
		' Leaves only element 0. intDataCo is incremented before each FncCSV_Data_処理 call, so
		' records occupy indexes 1..n and that function grows the array by one each time.
		ReDim gudtTNATZ(0)


		'プログレスバー初期設定
		intPntCo = Trim(lblRead_Co.Text)
		' The label text is converted implicitly to Integer and becomes the progress bar's
		' maximum.
		CntFP.mcntFPintPbar(0) = intPntCo
		CntFP.mcntFPintPbar(1) = 0
		CntFP.cntsubFP_Disp(6)
		CntFP.Refresh()

		' Finally closes the reader also when a row throws.
		Try
		Do While objReadCSV.Peek <> -1
			strReadCSV = objReadCSV.ReadLine()

			' A plain comma split with no quote handling, so a quoted field that contains a comma
			' shifts every later column.
			strReadCSV_Sp = Split(strReadCSV, ",")
			lngReadCo = lngReadCo + 1

			If lngReadCo = 1 Then
				If gint1LineFlag > 0 And lngReadCo = 1 And gstr種別 <> "" Then
					If Trim(strReadCSV_Sp(0)) <> Trim(gstr種別) Then
						MsgBox("ファイルの種別が違います。")
						FncCSV読込処理_GO = False
						' Leaves the loop at once. The Finally block still closes the reader, and
						' the labels below still show the zero counts.
						Exit Do
					End If
				End If
				If gint1LineFlag > 0 Or gint2LineFlag > 0 Then
				Else
					intDataCo = intDataCo + 1
					FncCSV_Data_処理(strReadCSV, intDataCo)
				End If
			End If


			If lngReadCo = 2 Then
				If gint1LineFlag > 0 And gint2LineFlag > 0 Then
					'Nothing
				Else
					intDataCo = intDataCo + 1
					FncCSV_Data_処理(strReadCSV, intDataCo)
				End If
			End If


			If lngReadCo > 2 Then
				intDataCo = intDataCo + 1
				FncCSV_Data_処理(strReadCSV, intDataCo)
			End If

			' Refreshes the labels every 100 data records. While header lines are read intDataCo
			' is 0, so 0 Mod 100 = 0 and they refresh then too.
			If intDataCo Mod 100 = 0 Then
				lblOK_Co.Text = Format(gintOK_Co, "#,##0")
				lblOKNG_Co.Text = Format(gintOKNG_Co, "#,##0")
				lblNG_Co.Text = Format(gintNG_Co, "#,##0")
				lblOK_Co.Refresh()
				lblOKNG_Co.Refresh()
				lblNG_Co.Refresh()
			End If

			CntFP.mcntFPintPbar(1) = intDataCo
			CntFP.cntsubFP_Disp(6)
		Loop
		Finally
		objReadCSV.Close()
		End Try
		lblOK_Co.Text = Format(gintOK_Co, "#,##0")
		lblOKNG_Co.Text = Format(gintOKNG_Co, "#,##0")
		lblNG_Co.Text = Format(gintNG_Co, "#,##0")
		lblOK_Co.Refresh()
		lblOKNG_Co.Refresh()
		lblNG_Co.Refresh()
	End Function

	''' <summary>
	''' intLine is the new upper bound of gudtTNATZ. The record is stamped with the run's start date
	''' and time before any column is read.
	''' </summary>
	Private Function FncCSV_Data_処理(strData As String, intLine As Integer) As Boolean

		FncCSV_Data_処理 = True
		ReDim Preserve gudtTNATZ(intLine)
		gudtTNATZ(intLine).mintSyoriDate = gintSTART_Date
		gudtTNATZ(intLine).mintSyoriTime = gintSTART_Time

		Dim astrItem() As String, i As Integer, j As Integer

		astrItem = Split(strData, ",")
		' A line with fewer columns than gintMax_SITZMcolam is marked with error 9 through
		' pseudo-code 92 and gets a message through 91. Columns are not parsed for it. Extra
		' columns beyond the maximum are ignored.
		If astrItem.Length < gintMax_SITZMcolam Then
			FncCSV_Data_Set(intLine, 92, "9")
			FncCSV_Data_Set(intLine, 91, "全体長(" & astrItem.Length & ")")
			FncCSV_Data_処理 = False
			GoTo FncCSV_Data_処理_EXIT
		End If
		gudtTNATZ(intLine).mintSIIRE = gintKoteiSiire

		' Each file column i (1-based position i+1) is matched against every item 2..150 whose
		' intFlag is 1 and whose intColam equals that position. Several items may share one
		' column. Values are stored in file-column order, and double quotes are stripped first.
		For i = 0 To gintMax_SITZMcolam - 1
			For j = 2 To 150
				If gudt項目Data(j).intFlag = 1 Then
					If gudt項目Data(j).intColam = i + 1 Then
						If FncCSV_Data_Check_Main(intLine, j, Replace(astrItem(i), """", "")) Then
						Else
							FncCSV_Data_処理 = False
							Exit For
						End If
					End If
				End If
			Next
			If FncCSV_Data_処理 = False Then
				Exit For
			End If
		Next

FncCSV_Data_処理_EXIT:
		' Records with mintERR 9, from a short line or a type code other than 1, skip the master
		' lookups, price completion and transfer to the main table. All other records go through
		' them in this order.
		If gudtTNATZ(intLine).mintERR = 9 Then
		Else
			subSyohn_Data_GET(intLine)
			If gudtTNATZ(intLine).mintTAXKUBN = 9 Then
				subBUMON_Data_GET(intLine)
			End If
			subDKINUKIN_SYORI(intLine)
			SubgudtTNATZ_To_GdtbMain_Go(intLine)
		End If

		' Only error 0 counts as OK and only 1 as OK-with-warning. Any other value, such as 9 or a
		' gintERRType that is not 1, counts as NG.
		If gudtTNATZ(intLine).mintERR = 0 Then
			gintOK_Co = gintOK_Co + 1
		Else
			If gudtTNATZ(intLine).mintERR = 1 Then
				gintOKNG_Co = gintOKNG_Co + 1
			Else
				gintNG_Co = gintNG_Co + 1
			End If
		End If

	End Function

	''' <summary>
	''' Applies the item's rules in a fixed order: numeric, then zero, then byte length. The first
	''' failure stores no value and instead sets error gintERRType and appends "name(N)", "(Z)" or
	''' "(B)". Problems are reported only through the record; the shown code never sets the return
	''' value to False.
	''' </summary>
	Private Function FncCSV_Data_Check_Main(intLine As Integer, intXml As Integer, strData As String) As Boolean
		Dim strName As String, intNumeric As Integer, intZero As Integer, intByte As Integer, intNull As Integer
		FncCSV_Data_Check_Main = True

		strName = gudt項目Data(intXml).strName.Trim
		intNumeric = gudt項目Data(intXml).intNumeric
		intZero = gudt項目Data(intXml).intZero
		intByte = gudt項目Data(intXml).intByte
		intNull = gudt項目Data(intXml).intNull

		' An empty field compares equal to Nothing. With intNull set it is flagged (Nu); otherwise
		' its default (" " or "0") is stored and checked like a read value.
		If strData = Nothing Then
			If intNull = 0 Then
				If intNumeric = 0 Then
					strData = " "
				Else
					strData = "0"
				End If
				FncCSV_Data_Set(intLine, intXml, strData)
			Else
				FncCSV_Data_Set(intLine, 90, "1")
				FncCSV_Data_Set(intLine, 91, strName & "(Nu)")
			End If
		Else
			If FncNumeric_check(strData, intNumeric) Then
				If FncZero_check(strData, intZero, intNumeric) Then
					If FncByte_check(strData, intByte, intNumeric) Then
						FncCSV_Data_Set(intLine, intXml, strData)
					Else
						FncCSV_Data_Set(intLine, 90, "1")
						FncCSV_Data_Set(intLine, 91, strName & "(B)")
					End If
				Else
					FncCSV_Data_Set(intLine, 90, "1")
					FncCSV_Data_Set(intLine, 91, strName & "(Z)")
				End If
			Else
				FncCSV_Data_Set(intLine, 90, "1")
				FncCSV_Data_Set(intLine, 91, strName & "(N)")
			End If
		End If
	End Function
	''' <summary>
	''' Only items with intNumeric = 1 are tested, and any string IsNumeric accepts passes.
	''' </summary>
	Private Function FncNumeric_check(strData As String, intNumeric As Integer) As Boolean
		FncNumeric_check = True
		If intNumeric = 1 Then
			If IsNumeric(strData) Then
			Else
				FncNumeric_check = False
			End If
		End If
	End Function
	''' <summary>
	''' Rejects a zero value only for numeric items with intZero = 1. For example, "0.00" fails.
	''' CDec is reached only after the numeric check has passed.
	''' </summary>
	Private Function FncZero_check(strData As String, intZero As Integer, intNumeric As Integer) As Boolean
		FncZero_check = True
		If intNumeric = 1 Then
			If intZero = 1 Then
				If CDec(strData) = 0 Then
					FncZero_check = False
				End If
			End If
		End If
	End Function
	''' <summary>
	''' For text items intByte is a Shift_JIS byte limit, where a full-width character counts as 2
	''' bytes, so "ＡＢ" is 4 bytes and fails a limit of 3. For numeric items it is a digit count:
	''' intByte 3 gives lngMax 999, so 1000 fails. CLng rounds fractions, and negative values always
	''' pass.
	''' </summary>
	Private Function FncByte_check(strData As String, intByte As Integer, intnumeric As Integer) As Boolean
		Dim sjisEnc As System.Text.Encoding, intChrCo As Integer, lngMax As Long
		FncByte_check = True
		If intnumeric = 0 Then
			sjisEnc = System.Text.Encoding.GetEncoding("Shift_JIS")
			intChrCo = sjisEnc.GetByteCount(strData)
			If intChrCo > intByte Then
				FncByte_check = False
			End If
		Else
			lngMax = 10 ^ intByte - 1
			If CLng(strData) > lngMax Then
				FncByte_check = False
			End If
		End If
	End Function

	''' <summary>
	''' intXml below 90 selects an item from gudt項目Data. 90, 91 and 92 are pseudo-codes: 90 sets
	''' mintERR to gintERRType, 91 appends strData to mstrErr, and 92 sets mintERR to 9. Strings are
	''' assigned to the typed fields by implicit conversion.
	''' </summary>
	Private Function FncCSV_Data_Set(intLine As Integer, intXml As Integer, strData As String) As Boolean
		Dim strFieldName As String, intCheck As Integer
		FncCSV_Data_Set = True

		strFieldName = ""
		intCheck = 0
		' Pseudo-codes have no item entry, so they keep an empty name and intCheck 0.
		If intXml < 90 Then
			strFieldName = gudt項目Data(intXml).strName.Trim
			intCheck = gudt項目Data(intXml).intCheck
		End If

		With gudtTNATZ(intLine)
			Select Case intXml
				Case 2
					.mintTENPO = strData.Trim
					If intCheck = 1 Then
						If FncTenpo_Check(.mintTENPO) Then
						Else
							.mintERR = gintERRType
							' mstrErr grows as ",name(value),name(value)…" with a leading comma,
							' one entry per failure.
							.mstrErr = .mstrErr & "," & strFieldName & "(" & .mintTENPO & ")"
						End If
					End If
				Case 3
					.mintHTNO = strData.Trim
				Case 4
					.mintDENP = strData.Trim

				Case 5	'プログラム制御により、統計TRより特売区分取得
				Case 6
					.mintKUBN = strData.Trim
					' Any type code other than 1 sets error 9, which later skips lookups for the
					' whole record.
					If .mintKUBN = 1 Then
					Else
						.mintERR = 9
						.mstrErr = .mstrErr & "," & strFieldName & "(C)"
					End If

				Case 7  'プログラム制御により、年月取得(ファイル　ヘッダ行より）

				Case 8
					.mintGYO = strData.Trim
				Case 9

				Case 10
					.mintSDATE = strData.Trim
					If intCheck = 1 Then
						If FncDate_Check(.mintSDATE) Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(DATE)"
						End If
					End If
				Case 11
					.mintSTIME = strData.Trim
					If intCheck = 1 Then
						' Expects HHMMSS, but only the upper bound 235959 is tested.
						If .mintSTIME > 235959 Then
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(DATE)"
						End If
					End If
				Case 12
					.mintTANA = strData.Trim

				Case 13
					.mlngTANTO = strData.Trim
					If intCheck = 1 Then
						If FncTanto_Check(.mlngTANTO) Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(" & .mlngTANTO & ")"
						End If
					End If
				Case 14
					.mintSIIRE = strData.Trim

					If intCheck = 1 Then
						If FncSiire_Check(.mintSIIRE) Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(" & .mintSIIRE & ")"
						End If
					End If
				Case 15
					.mintMaker = strData.Trim
					If intCheck = 1 Then
						If FncMaker_Check(.mintMaker) Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(" & .mintMaker & ")"
						End If
					End If
				Case 16
					.mintBUMON = strData.Trim
					If intCheck = 1 Then
						If FncBumon_Check(.mintBUMON) Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(" & .mintBUMON & ")"
						End If
					End If
				Case 17
					.mlngJAN = strData.Trim
				Case 18
					.mintITAK = strData.Trim
					If .mintITAK = 0 Or .mintITAK = 1 Then
					Else
						.mintERR = gintERRType
						.mstrErr = .mstrErr & "," & strFieldName & "(C)"
					End If

				Case 19
					.mintTAXKUBN = strData.Trim
					If .mintTAXKUBN = 0 Or .mintTAXKUBN = 1 Or .mintTAXKUBN = 2 Or .mintTAXKUBN = 9 Then
					Else
						.mintERR = gintERRType
						.mstrErr = .mstrErr & "," & strFieldName & "(C)"
					End If
				Case 20
					.mdecKOSU = strData.Trim
				Case 21
					.mdecDKIN = strData.Trim
				Case 22
					.mdecDKINS = strData.Trim
				Case 23
					.mdecUKIN = strData.Trim

				Case 24
					.mdecUKINS = strData.Trim
				Case 25
					.mdecDKEI = strData.Trim
					If intCheck = 1 Then
						' Compares against the quantity and unit price already in the record.
						' Because values are stored in file-column order, those columns must come
						' before this one; otherwise the defaults are used. For example, 4 × 150 =
						' 600 passes.
						If .mdecKOSU * .mdecDKIN = .mdecDKEI Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(C)"
						End If
					End If
				Case 26
					.mdecDKEIS = strData.Trim
					If intCheck = 1 Then
						If .mdecKOSU * .mdecDKINS = .mdecDKEIS Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(C)"
						End If
					End If
				Case 27
					.mdecUKEI = strData.Trim
					If intCheck = 1 Then
						If .mdecKOSU * .mdecUKIN = .mdecUKEI Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(C)"
						End If
					End If
				Case 28
					.mdecUKEIS = strData.Trim
					If intCheck = 1 Then
						If .mdecKOSU * .mdecUKINS = .mdecUKEIS Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(C)"
						End If
					End If

				Case 38
					.mstrHINBAN = strData.Trim
				Case 39
					.mintCOLONO = strData.Trim
					'カラーコード
					If intCheck = 1 Then
						' Colour, size and season codes are validated through FncSName_Check, with
						' 8, 6 and 3 as its first argument.
						If FncSName_Check(8, .mintCOLONO) Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(" & .mintCOLONO & ")"
						End If
					End If
				Case 40
					.mintSIZENO = strData.Trim
					'サイズコード
					If intCheck = 1 Then
						If FncSName_Check(6, .mintSIZENO) Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(" & .mintSIZENO & ")"
						End If
					End If
				Case 41
					.mintKISETU = strData.Trim
					'季節コード
					If intCheck = 1 Then
						If FncSName_Check(3, .mintKISETU) Then
						Else
							.mintERR = gintERRType
							.mstrErr = .mstrErr & "," & strFieldName & "(" & .mintKISETU & ")"
						End If
					End If
				Case 42
					.mstrCOLOR = strData.Trim
				Case 43
					.mstrSSIZE = strData.Trim
				Case 90
					.mintERR = gintERRType
				Case 91
					.mstrErr = .mstrErr & "," & strData
				Case 92
					.mintERR = 9

			End Select
		End With
	End Function
	''' <summary>
	''' Fills in every price and total whose item is not mapped from the file (intFlag 0). It uses,
	''' in order, the file's totals, the other price of the pair through FncTAX_Comp, and the
	''' product master values in gobjSyohn.mudtSYOHN(0). The local flags are set to 1 when a price
	''' is derived from a total, so later steps treat that price as given.
	''' </summary>
	Private Sub subDKINUKIN_SYORI(intline As Integer)
		Dim DKINFLG As Integer
		Dim DKINSFLG As Integer
		Dim UKINFLG As Integer
		Dim UKINSFLG As Integer
		Dim DKEIFLG As Integer
		Dim DKEISFLG As Integer
		Dim UKEIFLG As Integer
		Dim UKEISFLG As Integer
		Dim SYOHNDKIN As Decimal
		Dim SYOHNDKINS As Decimal
		Dim SYOHNUKIN As Decimal
		Dim SYOHNUKINS As Decimal


		' Items 21–28 are the same indexes FncCSV_Data_Set stores as DKIN…UKEIS.
		DKINFLG = gudt項目Data(21).intFlag
		DKINSFLG = gudt項目Data(22).intFlag
		UKINFLG = gudt項目Data(23).intFlag
		UKINSFLG = gudt項目Data(24).intFlag
		DKEIFLG = gudt項目Data(25).intFlag
		DKEISFLG = gudt項目Data(26).intFlag
		UKEIFLG = gudt項目Data(27).intFlag
		UKEISFLG = gudt項目Data(28).intFlag

		'商品マスタ項目順に入れる
		With gobjSyohn.mudtSYOHN(0)
			SYOHNDKIN = .mdecDKIN
			SYOHNDKINS = .mdecDKINS
			SYOHNUKIN = .mdecUKIN
			SYOHNUKINS = .mdecUKINS
		End With

		With gudtTNATZ(intline)
			' A unit price not mapped from the file is its total divided by quantity, e.g. 600 / 4
			' = 150; with no total, or a zero quantity, it comes from the product master.
			If DKINFLG = 0 Then
				If DKEIFLG = 1 AndAlso .mdecKOSU <> 0 Then
					.mdecDKIN = .mdecDKEI / .mdecKOSU
					DKINFLG = 1
				Else
					.mdecDKIN = SYOHNDKIN
				End If

			End If

			If DKINSFLG = 0 Then
				If DKEISFLG = 1 AndAlso .mdecKOSU <> 0 Then
					.mdecDKINS = .mdecDKEIS / .mdecKOSU
					DKINSFLG = 1
				Else
					.mdecDKINS = SYOHNDKINS
				End If
			End If
			' When DKIN is unmapped but DKINS is known, DKIN replaces the master value set above.
			' It is converted with FncTAX_Comp(False) when mintSOUGAKU of supplier 0 is 0;
			' otherwise DKINS is copied unchanged.
			If DKINFLG = 0 AndAlso DKINSFLG = 1 Then
				If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 0 Then
					.mdecDKIN = FncTAX_Comp(.mdecDKINS, False, .mintBUMON, .mintTAXKUBN, .mintSDATE)
				Else
					.mdecDKIN = .mdecDKINS
				End If
			End If

			' The reverse direction always converts with FncTAX_Comp(True) and has no mintSOUGAKU
			' check.
			If DKINSFLG = 0 AndAlso DKINFLG = 1 Then
				.mdecDKINS = FncTAX_Comp(.mdecDKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
			End If

			' Totals are computed only after both prices are settled; for example, 150 × 4 gives
			' 600.
			If DKEIFLG = 0 Then
				.mdecDKEI = .mdecDKIN * .mdecKOSU
			End If
			If DKEISFLG = 0 Then
				.mdecDKEIS = .mdecDKINS * .mdecKOSU
			End If


			' Repeats the same sequence for UKIN/UKINS and their totals, using items 23, 24, 27
			' and 28.
			If UKINFLG = 0 Then
				If UKEIFLG = 1 AndAlso .mdecKOSU <> 0 Then
					.mdecUKIN = .mdecUKEI / .mdecKOSU
					UKINFLG = 1
				Else
					.mdecUKIN = SYOHNUKIN
				End If
			End If

			If UKINSFLG = 0 Then
				If UKEISFLG = 1 AndAlso .mdecKOSU <> 0 Then
					.mdecUKINS = .mdecUKEIS / .mdecKOSU
					UKINSFLG = 1
				Else
					.mdecUKINS = SYOHNUKINS
				End If
			End If

			If UKINFLG = 0 AndAlso UKINSFLG = 1 Then
				If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 0 Then
					.mdecUKIN = FncTAX_Comp(.mdecUKINS, False, .mintBUMON, .mintTAXKUBN, .mintSDATE)
				Else
					.mdecUKIN = .mdecUKINS
				End If
			End If

			If UKINSFLG = 0 AndAlso UKINFLG = 1 Then
				.mdecUKINS = FncTAX_Comp(.mdecUKIN, True, .mintBUMON, .mintTAXKUBN, .mintSDATE)
			End If

			If UKEIFLG = 0 Then
				.mdecUKEI = .mdecUKIN * .mdecKOSU
			End If
			If UKEISFLG = 0 Then
				.mdecUKEIS = .mdecUKINS * .mdecKOSU
			End If
		End With

	End Sub

#End Region

End Class
