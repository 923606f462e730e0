' Handles the run step of a form that moves CSV rows into OK and error files. SubTNATZ_配列_Data_set
' copies each row of gdtbMain into parallel arrays. Fnc実行処理 checks the store selection and calls
' Fnc実行処理_Main, which runs Fncデータ出力実行_Go and, only on success, Fnc実行後処理. That step closes the open
' streams, copies each data line of the read file to the OK or NG file according to its error code
' in gudtTNATZ, then deletes the read file. sub画面初期化 resets the screen, and FncPDFFile_Out sets up
' a PDF export and shows a status message.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.IO
Imports System.Text
Imports clsCommDB

Partial Public Class CsvTransferForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every member is a String, so quantities, costs and prices in this structure are held as text
    ''' and must be converted before any arithmetic.
    ''' </summary>
    Public Structure XmlData
        Dim Xml名称 As String
        Dim Xmlタイトル As String

        Dim Xml種別 As String
        Dim Xmlヘダー As String

        Dim Xml店舗 As String
        Dim Xml端末 As String
        Dim Xml伝票番号 As String
        Dim Xml区分 As String

        Dim Xml行番号 As String

        Dim Xml棚卸日付 As String
        Dim Xml棚卸時間 As String
        Dim Xml棚番号 As String

        Dim Xml担当者 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml部門 As String
        Dim Xml商品 As String
        Dim Xml委託 As String
        Dim Xml税区分 As String

        Dim Xml数量 As String
        Dim Xml原価 As String
        Dim Xml原価S As String
        Dim Xml売価 As String
        Dim Xml売価S As String
        Dim Xml原価合計 As String
        Dim Xml原価合計S As String
        Dim Xml売価合計 As String
        Dim Xml売価合計S As String
        Dim Xmlデータ作成 As String
        Dim Xmlデータエラー As String

        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String

        Dim Xmlカラー名称 As String
        Dim Xmlサイズ名称 As String
        Dim Xml読込ファイル As String
        Dim Xml正常ファイル As String
        Dim Xmlエラーファイル As String
        Dim Xml帳票ヘッダーA As String

        Dim Xmlプリンター As String

    End Structure
    ''' <summary>
    ''' Copies row N of gdtbMain into index N of every array in gobjTNAT配列, so each array must have
    ''' at least gdtbMain.Rows.Count slots. Only HINBAN, COLOR and SSIZE are guarded against DBNull;
    ''' a DBNull in any column read with CInt, CLng or CDec throws and stops the loop part way.
    ''' </summary>
    Private Sub SubTNATZ_配列_Data_set()
        Dim intCount As Integer

        Dim rowDATA As DataRow

        With gobjTNAT配列
            For intCount = 0 To gdtbMain.Rows.Count - 1
                rowDATA = gdtbMain.Rows(intCount)

                ' A DBNull here becomes a single space, written back into the row itself, so the
                ' CStr calls further down get a string and later users of gdtbMain see the space
                ' instead of DBNull.
                If IsDBNull(rowDATA.Item("HINBAN")) = True Then
                    rowDATA.Item("HINBAN") = " "
                End If
                If IsDBNull(rowDATA.Item("COLOR")) = True Then
                    rowDATA.Item("COLOR") = " "
                End If
                If IsDBNull(rowDATA.Item("SSIZE")) = True Then
                    rowDATA.Item("SSIZE") = " "
                End If
                ' The company and, further down, the terminal number come from the ini globals,
                ' not from the row, so every row gets the same values.
                .mintKAISYA(intCount) = gintIni会社
                .mintTENPO(intCount) = CInt(rowDATA.Item("TENPO"))
                .mintHTNO(intCount) = CInt(rowDATA.Item("HTNO"))
                .mintDENP(intCount) = CInt(rowDATA.Item("DENP"))
                .mintSEQ(intCount) = CInt(rowDATA.Item("SEQ"))
                .mintKUBN(intCount) = CInt(rowDATA.Item("KUBN"))
                .mintMKUBN(intCount) = CInt(rowDATA.Item("MKUBN"))
                .mintGYO(intCount) = CInt(rowDATA.Item("GYO"))
                .mintBGYO(intCount) = CInt(rowDATA.Item("BGYO"))
                .mintSDATE(intCount) = CInt(rowDATA.Item("SDATE"))
                .mintSTIME(intCount) = CInt(rowDATA.Item("STIME"))
                .mintTANA(intCount) = CInt(rowDATA.Item("TANA"))
                ' TANTO and JAN are the only columns read with CLng, so they can hold values
                ' beyond Integer's limit of about 2.1 billion; a 13-digit value would overflow
                ' CInt.
                .mlngTANTO(intCount) = CLng(rowDATA.Item("TANTO"))
                .mintSIIRE(intCount) = CInt(rowDATA.Item("SIIRE"))
                .mintMAKER(intCount) = CInt(rowDATA.Item("MAKER"))
                .mintBUMON(intCount) = CInt(rowDATA.Item("BUMON"))
                .mlngJAN(intCount) = CLng(rowDATA.Item("JAN"))
                .mintITAK(intCount) = CInt(rowDATA.Item("ITAK"))
                .mintTAXKUBN(intCount) = CInt(rowDATA.Item("TAXKUBN"))

                .mdecKOSU(intCount) = CDec(rowDATA.Item("KOSU"))

                .mdecDKIN(intCount) = CDec(rowDATA.Item("DKIN"))
                .mdecDKINS(intCount) = CDec(rowDATA.Item("DKINS"))
                .mdecUKIN(intCount) = CDec(rowDATA.Item("UKIN"))
                .mdecUKINS(intCount) = CDec(rowDATA.Item("UKINS"))
                .mdecDKEI(intCount) = CDec(rowDATA.Item("DKEI"))
                .mdecDKEIS(intCount) = CDec(rowDATA.Item("DKEIS"))
                .mdecUKEI(intCount) = CDec(rowDATA.Item("UKEI"))
                .mdecUKEIS(intCount) = CDec(rowDATA.Item("UKEIS"))
                .mintSKUBN(intCount) = CInt(rowDATA.Item("SKUBN"))
                .mintTNAERR(intCount) = CInt(rowDATA.Item("TNAERR"))

                ' The date and time are stored as integers, yyyyMMdd and HHmmss, so 09:30:15
                ' becomes 93015. Now() is read once for the row, so near midnight the date and
                ' time still come from the same moment.
                Dim dteNow As Date = Now()
                .mintSETDATE(intCount) = CInt(Format(dteNow, "yyyyMMdd"))
                ' A newly set record has no change or delete date yet, so both are 0.
                .mintHENDATE(intCount) = 0
                .mintDELDATE(intCount) = 0

                .mintKOSDATE(intCount) = CInt(Format(dteNow, "yyyyMMdd"))
                .mintKOSTIME(intCount) = CInt(Format(dteNow, "HHmmss"))
                .mintTNMTNO(intCount) = gintIni端末
                .mstrPGMID(intCount) = gstrPGMID

                .mstrHINBAN(intCount) = CStr(rowDATA.Item("HINBAN"))
                .mintCOLONO(intCount) = CInt(rowDATA.Item("COLONO"))
                .mintSIZENO(intCount) = CInt(rowDATA.Item("SIZENO"))

                .mintKISETU(intCount) = CInt(rowDATA.Item("KISETU"))
                .mstrCOLOR(intCount) = CStr(rowDATA.Item("COLOR"))
                .mstrSSIZE(intCount) = CStr(rowDATA.Item("SSIZE"))
                .mintCLASS(intCount) = CInt(rowDATA.Item("CLASS"))
                .mintHINBAN_N(intCount) = CInt(rowDATA.Item("HINBAN_N"))
                .mintCOLOR_N(intCount) = CInt(rowDATA.Item("COLOR_N"))
                ' The SEQ_PR column feeds mintPR_SEQ, while the print mode and type always start
                ' at 0.
                .mintPR_SEQ(intCount) = CInt(rowDATA.Item("SEQ_PR"))
                .mintPR_MODE(intCount) = 0
                .mintPR_TYPE(intCount) = 0
            Next
        End With
    End Sub
    ''' <summary>
    ''' Each stream is closed only if its lock flag is set, and the flag is then cleared, so a
    ''' second call does not close a stream twice. The handles are released before Fnc実行後処理_Go
    ''' reopens the read file and before the file is deleted.
    ''' </summary>
    Private Function Fnc実行後処理() As Boolean

        Fnc実行後処理 = True

        If gblnRead_File_Lock = True Then
            Fs_READ.Close()
            gblnRead_File_Lock = False
        End If
        If gblnOK_File_Lock = True Then
            Fs_OK.Close()
            gblnOK_File_Lock = False
        End If
        If gblnNG_File_Lock = True Then
            Fs_NG.Close()
            gblnNG_File_Lock = False
        End If
        If Fnc実行後処理_Go() = True Then
            ' The read file is deleted only after its lines have been copied into the OK and NG
            ' files.
            Dim fiFile As FileInfo = New FileInfo(gstrReadFile)
            'ファイルを削除する
            fiFile.Delete()

        Else
            Fnc実行後処理 = False
        End If
    End Function
    ''' <summary>
    ''' Reads gstrReadFile in the system default encoding and writes each data line to the OK or NG
    ''' file through gobjCommDB. Line N of the data must match gudtTNATZ(N), so the counter starts
    ''' below zero to skip the type and header lines.
    ''' </summary>
    Private Function Fnc実行後処理_Go() As Boolean
        Dim ストリーム枠 As StreamReader
        Dim strLINE As String
        Dim intCount As Integer

        Fnc実行後処理_Go = True

        intCount = 0

        ストリーム枠 = New System.IO.StreamReader(gstrReadFile, System.Text.Encoding.Default)

        CntFP.mcntFPstrMsg = "後処理中です。"
        Call CntFP.cntsubFP_Disp(5)
        CntFP.Refresh()
        ' The progress maximum is parsed from the read-count label, so that label must hold a
        ' number when this runs.
        CntFP.mcntFPintPbar(0) = CInt(Me.lblRead_Co.Text.Trim())
        CntFP.mcntFPintPbar(1) = 0
        Call CntFP.cntsubFP_Disp(6)
        CntFP.Refresh()

        If gint1LineFlag > 0 And gint2LineFlag > 0 Then
            intCount = -2
        ElseIf gint1LineFlag > 0 Or gint2LineFlag > 0 Then
            intCount = -1
        End If

        '種別の行とヘダーの行は出力しません。
        While 0 <= ストリーム枠.Peek()

            strLINE = ストリーム枠.ReadLine()

            intCount = intCount + 1

            If intCount > 0 Then
                ' An error code of 0 means the line was processed. It goes to the OK file,
                ' prefixed with 正常, the line number and the process date and time, each padded to
                ' 8 digits; a time of 93015 becomes 00093015.
                If gudtTNATZ(intCount).mintERR = 0 Then

                    ' The target file name is set before every write because OK and NG lines
                    ' interleave through the one gobjCommDB writer.
                    gobjCommDB.mstrCSV_Write_File_Name = gstrOKFile

                    strLINE = "正常," & Format(intCount, "#0") & "," & Format(gudtTNATZ(intCount).mintSyoriDate, "00000000") & "," & Format(gudtTNATZ(intCount).mintSyoriTime, "00000000") & "," & strLINE
                    gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strLINE)
                Else
                    gobjCommDB.mstrCSV_Write_File_Name = gstrNGFile
                    ' Code 9 is labelled 未処理エラー and any other non-zero code 処理エラー. Commas are
                    ' removed from the message, so "a,b" becomes "ab" and the prefix always adds
                    ' exactly three columns before the original line.
                    If gudtTNATZ(intCount).mintERR = 9 Then
                        strLINE = "未処理エラー," & Format(intCount, "#0") & "," & Replace(gudtTNATZ(intCount).mstrErr, ",", "") & "," & strLINE
                    Else
                        strLINE = "処理エラー," & Format(intCount, "#0") & "," & Replace(gudtTNATZ(intCount).mstrErr, ",", "") & "," & strLINE
                    End If
                    gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strLINE)
                End If

                ' Progress moves once per data line; skipped type and header lines do not count.
                CntFP.mcntFPintPbar(1) = intCount
                Call CntFP.cntsubFP_Disp(6)

            End If
        End While

        ストリーム枠.Close()

        CntFP.mcntFPstrMsg = ""
        Call CntFP.cntsubFP_Disp(5)
        CntFP.Refresh()

    End Function
    ''' <summary>
    ''' When item 2's flag is 1 the run goes ahead without a store check. Otherwise at least one
    ''' store must be chosen. With none, a message is shown and the function still returns True
    ''' without running anything.
    ''' </summary>
    Private Function Fnc実行処理() As Boolean

        Fnc実行処理 = True

        If gudt項目Data(2).intFlag = 1 Then
            Fnc実行処理 = Fnc実行処理_Main()
        Else
            If gFrm店舗選択.mintTenpo_Max = 0 Then
                MsgBox("対象店舗が設定されていません。")
            Else
                Fnc実行処理 = Fnc実行処理_Main()
            End If
        End If
    End Function
    Private Function Fnc実行処理_Main() As Boolean

        Fnc実行処理_Main = True

        ' The write and registration counters are cleared so that each run starts from zero.
        gintWrite_Co = 0
        gintTouroku_Co = 0

        gobjCommDB.psbログ出力("実行処理開始しました。")

        CntFP.mcntFPstrMsg = "実行処理中です。"
        Call CntFP.cntsubFP_Disp(5)
        CntFP.Refresh()

        Me.lblSyori_Co.Text = Format(gdtbMain.Rows.Count, "#,##0")

        Me.lblTouroku_Co.Text = "0"

        Me.lblSyori_Co.Refresh()
        Me.lblTouroku_Co.Refresh()

        Fnc実行処理_Main = Fncデータ出力実行_Go()

        If Fnc実行処理_Main = True Then
            ' On success the registered count shows the full row count of gdtbMain, not a separate
            ' tally.
            Me.lblTouroku_Co.Text = Format(gdtbMain.Rows.Count, "#,##0")
            Me.lblTouroku_Co.Refresh()
        End If

        CntFP.mcntFPstrMsg = ""
        Call CntFP.cntsubFP_Disp(5)
        CntFP.Refresh()

        If Fnc実行処理_Main = True Then
            ' Post-processing runs only after output succeeds, so the read file is never deleted
            ' after a failed output.
            Fnc実行処理_Main = Fnc実行後処理()
        End If

        If Fnc実行処理_Main = True Then
            ' In an automatic run only the log is written, so nothing waits for user input; the
            ' caller in Shown closes the form after its own last log line.
            If gblnAutoRun = False Then
                MsgBox("実行処理を終了しました。")
                gobjCommDB.psbログ出力("実行処理を終了しました。")
            Else
                gobjCommDB.psbログ出力("実行処理を終了しました。")
            End If
        Else
            If gblnAutoRun = False Then
                MsgBox("実行中にエラーが発生しました。")
                gobjCommDB.psbログ出力("実行中にエラーが発生しました。")
            Else
                gobjCommDB.psbログ出力("実行中にエラーが発生しました。")
            End If
        End If
        ' F12 is disabled after both success and failure, and subFkey_Function applies the change
        ' to the keys.
        Fkey(12) = False
        Call subFkey_Function()
    End Function

    ''' <summary>
    ''' Fills the file paths, clears the counts and progress, resets the store selection and sets
    ''' the function-key pattern, which takes effect only when subFkey_Function is called.
    ''' </summary>
    Public Sub sub画面初期化()
        'ヘダー部の表示設定
        Me.txtRead_File.Text = gstrReadFile
        Me.txtOK_File.Text = gstrOKFile
        Me.txtNG_File.Text = gstrNGFile

        'フレーム内の初期化
        Me.lblRead_Co.Text = ""

        Me.lblOK_Co.Text = ""
        Me.lblOKNG_Co.Text = ""
        Me.lblNG_Co.Text = ""


        Me.lblSyori_Co.Text = ""

        Me.rbnERROn.Checked = True

        ' An NG file left over from an earlier run triggers a warning, so the user checks it
        ' before its contents are mixed with new error lines.
        If System.IO.File.Exists(gstrNGFile) = True Then
            Me.lblERR_Memo.Text = "エラーデーターがあります。確認してください。"
        Else
            Me.lblERR_Memo.Text = ""
        End If

        ' The labels test the flags for exactly 1, while the line-skipping in Fnc実行後処理_Go treats
        ' any value above 0 as present.
        If gint1LineFlag = 1 Then
            If gstr種別 = "" Then
                Me.lbl種別.Text = "ファイル種別の行があります。"
            Else
                Me.lbl種別.Text = "ファイル種別の行があります。種別は : " & gstr種別 & " :です。 "
            End If
        Else
            Me.lbl種別.Text = "種別の行はありません。"
        End If

        If gint2LineFlag = 1 Then
            Me.lblヘッド.Text = "ヘダーの行があります。"
        Else
            Me.lblヘッド.Text = "ヘダーの行はありません。"
        End If

        Me.lblTouroku_Co.Text = ""

        ' Clearing every store here means Fnc実行処理 refuses to run until stores are chosen again,
        ' unless item 2's flag is 1.
        gFrm店舗選択.mstr名称 = "対象店舗自由"
        gFrm店舗選択.subProc_Ｇ全解除()

        Fkey(1) = True
        Fkey(3) = False
        Fkey(5) = False
        Fkey(6) = False
        Fkey(7) = False
        Fkey(8) = False
        Fkey(10) = True
        Fkey(9) = True
        Fkey(11) = True
        Fkey(12) = False
        Fkey(13) = True


        Fkey(17) = True
        Fkey(21) = True
        Call subFkey_Function()

        CntFP.mcntFPstrMsg = ""
        Call CntFP.cntsubFP_Disp(5)

        ' Both the maximum and the current value are reset, so the bar is empty until the next
        ' post-processing pass sets them.
        CntFP.mcntFPintPbar(0) = 0
        CntFP.mcntFPintPbar(1) = 0

        Call CntFP.cntsubFP_Disp(6)

    End Sub


    ''' <summary>
    ''' Sets up gobjCommDB for a PDF save and returns its status code. The title and default file
    ''' name come from gHeaderTitle with both full-width and half-width spaces removed, so "棚卸 一覧"
    ''' gives the name 棚卸一覧_ followed by gstrPGMID and .PDF.
    ''' </summary>
    Private Function FncPDFFile_Out() As Integer
        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        Call gobjCommDB.pfcCSV_Write_Main()

        Dim intRET As Integer = gobjCommDB.mintCSV_Write_Status
        ' Status 0 shows message 29, 1 shows 21, 2 shows 22 and any other value shows 20. If
        ' FncGET_MSG fails, the message is not updated and cntsubFP_Disp redisplays the previous
        ' text.
        If intRET = 0 Then
            With gobjCommDB
                If .FncGET_MSG(29, 29) = True Then
                    CntFP.mcntFPstrMsg = .mstrMsg_1
                End If
            End With
            Call CntFP.cntsubFP_Disp(5) '項目Msg表示。
        Else
            If intRET = 1 Then
                With gobjCommDB
                    If .FncGET_MSG(21, 21) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    Call CntFP.cntsubFP_Disp(5) '項目Msg表示。
                End With
            ElseIf intRET = 2 Then
                With gobjCommDB
                    If .FncGET_MSG(22, 22) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    Call CntFP.cntsubFP_Disp(5) '項目Msg表示。
                End With
            Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) = True Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    Call CntFP.cntsubFP_Disp(5) '項目Msg表示。
                End With
            End If
        End If

        Return intRET
    End Function

End Class
