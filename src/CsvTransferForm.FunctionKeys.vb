' Handles the function keys raised by CntFP for a screen that reads a CSV file, sorts its rows
' into normal, processing-error and unprocessed-error counts, and then prints them, writes a PDF,
' or writes the error rows to a new CSV. Key 10 runs the read and uses the three counts to decide
' which other keys are enabled. Key 11 picks the file, and key 8 writes a heading line, a
' column-title line and then the error rows, all through gobjCommDB. Status text is fetched by
' message number with FncGET_MSG and shown with CntFP.cntsubFP_Disp(5). When the form closes, the
' staff code and last-used CSV folders are written back to gobjCommDB.Xml初期設定, and then the shared
' objects are released.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Extensibility

Partial Public Class CsvTransferForm
    Inherits System.Windows.Forms.Form

    '操作履歴へ書込用

    Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down

        ' e is the key number passed by CntFP.cntFkey_Down. Any number not listed below does
        ' nothing.
        Select Case e

            Case 1  '/* Ｆ１（戻る）キー */

                Me.Close()

            Case 3  '/* Ｆ３（クリア）キー */

                Call sub画面初期化()

            Case 5   '/* Ｆ５（ＵＳＥ）キー */

                Dim Frm帳票印刷 = New mFrmRptPrint

                ' gintPrintType tells mFrmRptPrint which rows to print: 1 here, 2 for key 6 and 3
                ' after the PDF output of key 7.
                gintPrintType = 1       '正常のみ
                Frm帳票印刷.ShowDialog()
                Frm帳票印刷 = Nothing

            Case 6   '/* Ｆ６（ＵＳＥ）キー */

                Dim Frm帳票印刷 = New mFrmRptPrint

                gintPrintType = 2       '異常のみ
                ' Message 24 is shown before the modal print dialog opens, and message 25 replaces
                ' it after the dialog closes.
                With gobjCommDB
                    If .FncGET_MSG(24, 24) Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                Call CntFP.cntsubFP_Disp(5)

                ' The panel is refreshed here so the message is painted before ShowDialog blocks
                ' the UI thread.
                CntFP.Refresh()

                Frm帳票印刷.ShowDialog()
                Frm帳票印刷 = Nothing
                With gobjCommDB
                    If .FncGET_MSG(25, 25) Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                Call CntFP.cntsubFP_Disp(5)

            Case 7   '/* Ｆ７（ＵＳＥ）キー */

                Dim Frm帳票印刷 = New mFrmRptPrint

                '処理中表示
                With gobjCommDB
                    If .FncGET_MSG(28, 28) Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                Call CntFP.cntsubFP_Disp(5)

                ' The print form opens only when FncPDFFile_Out returns 0. Any other result leaves
                ' message 28 on the panel and the form unopened.
                If FncPDFFile_Out() = 0 Then
                    gintPrintType = 3
                    Frm帳票印刷.ShowDialog()
                    Frm帳票印刷 = Nothing
                End If

            Case 8   '/* Ｆ8（ＵＳＥ）キー */

                Call subCSV書出処理()

            Case 9   '/* Ｆ9（ＵＳＥ）キー */

                Dim Frm変更 = New FrmH0791QFAA_変更
                ' The settings form opens read-only. Key 21 opens the same form with editing
                ' allowed.
                Frm変更.gblnRead_only = True
                Frm変更.ShowDialog()
                Frm変更 = Nothing

                Call CntFP.cntsubFP_Disp(1)

            Case 10   '/* Ｆ10（ＵＳＥ）キー */

                ' If the read fails, the screen is reset and none of the key states below are
                ' changed.
                If FncCSV読込処理() = False Then
                    Call sub画面初期化()
                    Exit Sub
                End If
                lblOK_Co.Text = Format(gintOK_Co, "#0")
                lblOKNG_Co.Text = Format(gintOKNG_Co, "#0")
                lblNG_Co.Text = Format(gintNG_Co, "#0")

                Fkey(1) = True
                Fkey(3) = False
                ' Keys 5 to 8 print or export error rows, so they are enabled only when an error
                ' row exists. For example, with 10 normal rows and 0 errors the sum is 0 and all
                ' four keys are disabled.
                If gintOKNG_Co + gintNG_Co = 0 Then
                    Fkey(5) = False
                    Fkey(6) = False
                    Fkey(7) = False
                    Fkey(8) = False
                Else
                    Fkey(5) = True
                    Fkey(6) = True
                    Fkey(7) = True
                    Fkey(8) = True
                End If
                '* Ｆ１１（検索）キー
                Fkey(10) = False
                '* Ｆ１２（条件クリア）キー
                Fkey(9) = False
                '* Ｆ１４（項目クリア）キー
                Fkey(11) = False
                '* Ｆ１４（項目クリア）キー
                If gintOK_Co + gintOKNG_Co = 0 Then
                    ' The execute key (12) is enabled only when there are normal or
                    ' processing-error rows. With 0 normal, 0 processing-error and 5
                    ' unprocessed-error rows it stays disabled.
                    Fkey(12) = False
                Else
                    Fkey(12) = True
                End If
                '* Ｆ１２（取消）キー
                Fkey(13) = False
                '* Ｆ２１（変更）キー
                Fkey(21) = False
                Fkey(17) = False

                ' subFkey_Function applies the Fkey flags set above. Focus then moves to key 12,
                ' the next expected step.
                Call subFkey_Function()
                CntFP.cntsubFP_Focus(12)
            Case 11
                '** Ｆ11（検索）キー

                If FncCSV検索処理() = False Then
                    Call sub画面初期化()
                    Exit Sub                '取消し
                End If
                ' The chosen name goes to both the text box and gstrReadFile. FncCSV読込処理 reopens
                ' the file from gstrReadFile.
                txtRead_File.Text = gstrCSV_File_Name
                gstrReadFile = gstrCSV_File_Name

            Case 12   '/* Ｆ12（ＵＳＥ）キー */

                Call Fnc実行処理()

            Case 13  ' /* Ｆ13（戻る）キー */

                ' The cancel flag is raised before the staff lookup opens. Only a completed
                ' selection in subHome_Key_Down clears it again.
                mblnChk_Cancel = True
                Call subHome_Key_Down(0)

            Case 17  '/* Ｆ18（ＵＳＥ）キー */

                Dim Frm設定 = New FrmH0791QFAA_設定

                Frm設定.ShowDialog()
                Frm設定 = Nothing

                Call CntFP.cntsubFP_Disp(1)

            Case 21  '/* F22（ＵＳＥ）キー */

                Dim Frm変更 = New FrmH0791QFAA_変更
                ' Each screen-definition field is copied into the change form's own mXml画面定義, so
                ' the form edits a copy that starts from the current values.
                Frm変更.mXml画面定義.Xml名称 = mXml画面定義.Xml名称
                Frm変更.mXml画面定義.Xmlタイトル = mXml画面定義.Xmlタイトル
                Frm変更.mXml画面定義.Xml種別 = mXml画面定義.Xml種別
                Frm変更.mXml画面定義.Xmlヘダー = mXml画面定義.Xmlヘダー
                Frm変更.mXml画面定義.Xml店舗 = mXml画面定義.Xml店舗
                Frm変更.mXml画面定義.Xml端末 = mXml画面定義.Xml端末
                Frm変更.mXml画面定義.Xml伝票番号 = mXml画面定義.Xml伝票番号
                Frm変更.mXml画面定義.Xml区分 = mXml画面定義.Xml区分
                Frm変更.mXml画面定義.Xml行番号 = mXml画面定義.Xml行番号
                Frm変更.mXml画面定義.Xml棚卸日付 = mXml画面定義.Xml棚卸日付
                Frm変更.mXml画面定義.Xml棚卸時間 = mXml画面定義.Xml棚卸時間
                Frm変更.mXml画面定義.Xml棚番号 = mXml画面定義.Xml棚番号
                Frm変更.mXml画面定義.Xml担当者 = mXml画面定義.Xml担当者
                Frm変更.mXml画面定義.Xml仕入先 = mXml画面定義.Xml仕入先
                Frm変更.mXml画面定義.Xmlメーカー = mXml画面定義.Xmlメーカー
                Frm変更.mXml画面定義.Xml部門 = mXml画面定義.Xml部門
                Frm変更.mXml画面定義.Xml商品 = mXml画面定義.Xml商品
                Frm変更.mXml画面定義.Xml委託 = mXml画面定義.Xml委託
                Frm変更.mXml画面定義.Xml税区分 = mXml画面定義.Xml税区分
                Frm変更.mXml画面定義.Xml数量 = mXml画面定義.Xml数量
                Frm変更.mXml画面定義.Xml原価 = mXml画面定義.Xml原価
                Frm変更.mXml画面定義.Xml原価S = mXml画面定義.Xml原価S
                Frm変更.mXml画面定義.Xml売価 = mXml画面定義.Xml売価
                Frm変更.mXml画面定義.Xml売価S = mXml画面定義.Xml売価S
                Frm変更.mXml画面定義.Xml原価合計 = mXml画面定義.Xml原価合計
                Frm変更.mXml画面定義.Xml原価合計S = mXml画面定義.Xml原価合計S
                Frm変更.mXml画面定義.Xml売価合計 = mXml画面定義.Xml売価合計
                Frm変更.mXml画面定義.Xml売価合計S = mXml画面定義.Xml売価合計S
                Frm変更.mXml画面定義.Xmlデータ作成 = mXml画面定義.Xmlデータ作成
                Frm変更.mXml画面定義.Xmlデータエラー = mXml画面定義.Xmlデータエラー
                Frm変更.mXml画面定義.Xml品番 = mXml画面定義.Xml品番
                Frm変更.mXml画面定義.Xmlカラー = mXml画面定義.Xmlカラー
                Frm変更.mXml画面定義.Xmlサイズ = mXml画面定義.Xmlサイズ
                Frm変更.mXml画面定義.Xml季節 = mXml画面定義.Xml季節
                Frm変更.mXml画面定義.Xmlカラー名称 = mXml画面定義.Xmlカラー名称
                Frm変更.mXml画面定義.Xmlサイズ名称 = mXml画面定義.Xmlサイズ名称
                Frm変更.mXml画面定義.Xml読込ファイル = mXml画面定義.Xml読込ファイル
                Frm変更.mXml画面定義.Xml正常ファイル = mXml画面定義.Xml正常ファイル
                Frm変更.mXml画面定義.Xmlエラーファイル = mXml画面定義.Xmlエラーファイル
                Frm変更.mXml画面定義.Xml帳票ヘッダーA = mXml画面定義.Xml帳票ヘッダーA
                Frm変更.mXml画面定義.Xmlプリンター = mXml画面定義.Xmlプリンター

                Frm変更.gblnRead_only = False
                Frm変更.ShowDialog()

                '変更ＯＫ後の処理
                If Frm変更.gblnSetFlag = True Then
                    Call sub画面初期化()
                End If

                Frm変更 = Nothing

                Call CntFP.cntsubFP_Disp(1)
        End Select

    End Sub

    Private Sub sub処理区分画面設定()

    End Sub

    '機能：担当者コードキー入力 KeyDown処理
    Private Sub subHome_Key_Down(ByVal intTag As Integer)
        ' objMasterGet is a master lookup dialog. It is given the shared DB object and connection,
        ' and it reports its result through mblnOutFlag and mlngOutCD.
        Dim objMasterGet As New frmMASTER_GET.mfrmMASTER_GET
        With objMasterGet

            .mobjCmn = gobjCommDB
            .mcnnMate = gobjCommDB.mcnnMate

            ' Both extra conditions are switched off, so the height adjustment below is skipped
            ' and the dialog keeps its own size.
            .mblnInCond1_Flag = False
            .mstrInCond1_Name = ""
            .mlngInCond1_From = 0
            .mlngInCond1_To = 0

            .mblnInCond2_Flag = False
            .mstrInCond2_Name = ""
            .mlngInCond2_From = 0
            .mlngInCond2_To = 0

            ' The master type comes from the item table at intTag. After the dialog, only type 14
            ' is handled.
            .mintInMaster = gudt項目Data(intTag).intColam
            .mintInKaisya = gintIni会社

            ' Raising the cancel flag before the dialog means that, if nothing is chosen, a later
            ' subTANTO_Get skips the staff check.
            mblnChk_Cancel = True

            If .mblnInCond1_Flag = True Then
                .Height = 500
                If .mblnInCond2_Flag = True Then .Height = 525
            End If

            .ShowDialog()

            If .mblnOutFlag = True Then
                Select Case .mintInMaster
                    Case 14
                        ' The code is written as four digits here. subTANTO_OK rewrites it as five
                        ' digits once the check passes.
                        CntHP.mcntHP_NAME(8) = Format(.mlngOutCD, "0000")
                        mblnChk_Cancel = False
                        Call subTANTO_Get(True)
                        ' After a valid selection, focus moves on to the next control and the key
                        ' states are reapplied.
                        Me.SelectNextControl(Me.ActiveControl, True, True, True, True)

                        Call subFkey_Function()
                End Select
            Else
                ' On cancel, the key states are reapplied only when the lookup was opened for item
                ' 0.
                If intTag = 0 Then Call subFkey_Function()
            End If
        End With
        objMasterGet = Nothing
    End Sub

    '機能：担当者チェック処理
    Private Sub subTANTO_Get(ByVal blnCheck As Boolean)
        Dim lngTanto As Long

        Dim blnOK As Boolean

        ' The error flag starts set and only subTANTO_OK clears it. A skipped or failed check
        ' therefore leaves it True.
        mblnERR_On = True

        If mblnChk_Cancel = False Then

            ' CLng throws if the panel text is not numeric. The text is normally a code written by
            ' the lookup.
            lngTanto = CLng(CntHP.mcntHP_NAME(8))

            gobjTanto.mintKAISYA = gintIni会社
            gobjTanto.mlngCD = lngTanto
            blnOK = gobjTanto.fncTANTO_Check()

            If blnOK = True Then
                ' With blnCheck False the password step is skipped. With blnCheck True, a stored
                ' password of 0 means the staff member has no password.
                If blnCheck = False Then
                    Call subTANTO_OK(lngTanto)
                Else
                    If gobjTanto.mintPassWord = 0 Then
                        Call subTANTO_OK(lngTanto)
                    Else
                        Call gobjPassWord.ShowDialog()
                        ' The stored password is compared with the value typed into gobjPassWord.
                        ' On a mismatch the lookup reopens, and it can call back into this method,
                        ' so the cycle repeats until a valid entry or a cancel.
                        If gobjTanto.mintPassWord = gobjPassWord.mintPassWord Then
                            Call subTANTO_OK(lngTanto)
                        Else
                            MsgBox("パスワードが違います。担当者入力できません")
                            mblnERR_On = True
                            Call subHome_Key_Down(0)
                        End If
                    End If
                End If
            Else
                ' An unknown code shows the unregistered text in the name field and reopens the
                ' lookup.
                CntHP.mcntHP_NAME(9) = "担当者未登録"
                mblnERR_On = True
                Call subHome_Key_Down(0)
            End If

        End If

        ' The header is redrawn and the cancel flag is cleared on every path, so the next check is
        ' not skipped.
        CntHP.mcntHP_Disp()
        mblnChk_Cancel = False

    End Sub

    '機能：担当者ＯＫ処理
    Private Sub subTANTO_OK(ByVal lngTANTO As Long)
        ' Five-digit display, for example 42 becomes "00042". The same format is written back when
        ' the form closes.
        CntHP.mcntHP_NAME(8) = Format(lngTANTO, "00000")
        CntHP.mcntHP_NAME(9) = gobjTanto.mstrTANTO_Name

        ' These globals hold the logged-in staff member and level. FormClosed saves them.
        glngIni担当者 = lngTANTO
        gintIni担当Level = gobjTanto.mintLevel

        mblnERR_On = False
    End Sub

    'iniファイル書き込み
    Private Sub mFrmH0791QFA_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Format pads the code, for example 42 becomes "00042". The level becomes a single
        ' unpadded number.
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")

        ' The write folder is updated only after a successful CSV write (see subCSV書出処理), so a
        ' failed or cancelled save keeps the previous folder.
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast = gstrIniCSV_READ_PATHLast

        ' psb共通終了 runs before the connection is closed. The connection is closed only when
        ' mblnDBOpen shows it was opened.
        gobjCommDB.psb共通終了()

        If mblnDBOpen = True Then
            gobjCommDB.mcnnMate.Close()
        End If

        ' The shared globals are cleared once the settings are saved, so nothing should use them
        ' after this point.
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSiire = Nothing
        gobjSystm = Nothing
        gobjMaker = Nothing
        gobjClass = Nothing
        gobjHinban = Nothing
        gobjSname = Nothing
        gobjSyohn = Nothing
        gobjTaxMF = Nothing
        gobjPassWord = Nothing
        gobjJan = Nothing
        gFrm店舗選択 = Nothing
        gobjTNATZ = Nothing
    End Sub

    Private Function FncCSV検索処理() As Boolean
        Dim Rtn As Boolean = True

        With gobjCommDB
            .mstrCSV_Read_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"

            ' A setting of 1 starts the dialog in the last folder used. Any other value uses the
            ' configured default folder.
            If gintIniCSV_READ_Last = 1 Then
                .mstrCSV_Read_Path = gstrIniCSV_READ_PATHLast
            Else
                .mstrCSV_Read_Path = gstrIniCSV_READ_PATH
            End If

            .mstrCSV_Read_File_Name = "*.CSV"
            .mstrCSV_Read_Name = "*.CSV"

            .mstrCSV_Read_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"

            .pfcCSV_READ_Main()

            ' Status 0 returns True and stores the chosen name. Status 1 and 2 show messages 21
            ' and 22 and return False. Status 3 returns False silently. Any other status returns
            ' True and leaves gstrCSV_File_Name unchanged.
            Select Case .mintCSV_Read_Status

                Case 0  '//正常終了
                    Rtn = True
                    gstrCSV_File_Name = .mstrCSV_Read_File_Name

                Case 1  '//指定ファイルが存在しない
                    With gobjCommDB
                        If .FncGET_MSG(21, 21) Then
                            CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                        Call CntFP.cntsubFP_Disp(5)
                    End With
                    Rtn = False

                Case 2  '//処理対象のファイル名でない
                    With gobjCommDB
                        If .FncGET_MSG(22, 22) Then
                            CntFP.mcntFPstrMsg = .mstrMsg_1
                        End If
                        Call CntFP.cntsubFP_Disp(5)
                    End With
                    Rtn = False

                Case 3  '//インポート中止
                    Rtn = False
            End Select
        End With
        Return Rtn

    End Function

    '機能：ＣＳＶ書出処理
    Private Sub subCSV書出処理()
        ' Message 26 is shown while the save dialog and the write run.
        With gobjCommDB
            If .FncGET_MSG(26, 26) Then
                CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
        End With
        Call CntFP.cntsubFP_Disp(5)

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"

        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If

        ' The suggested file name is the space-stripped title, then "_", then the program id and
        ' ".csv". For example, title "A B" with id "X1" gives "AB_X1.csv".
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"

        gobjCommDB.pfcCSV_Write_Main()

        ' Status 0 writes the heading and title lines first and the rows last. The success message
        ' and the folder update happen only if all three writes succeed. Status 1 shows message
        ' 21, status 2 shows message 23, and any other status shows message 20.
        Select Case gobjCommDB.mintCSV_Write_Status
            Case 0  'ＯＫ
                If fncCSV_Write_Head() = True Then
                    If fncCSV_Write_Item() = True Then
                        With gobjCommDB
                            If .FncGET_MSG(27, 27) Then
                                CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        Call CntFP.cntsubFP_Disp(5)
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                    End If
                End If

            Case 1  'ファイル選択なし
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    Call CntFP.cntsubFP_Disp(5)
                End With

            Case 2
                With gobjCommDB
                    If .FncGET_MSG(23, 23) Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    Call CntFP.cntsubFP_Disp(5)
                End With

            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    Call CntFP.cntsubFP_Disp(5)
                End With
        End Select

    End Sub

    Private Function fncCSV_Write_Head() As Boolean
        Dim strData As String
        Dim Rtn As Boolean

        ' The first line is the title with the program id in brackets, plus CRLF. It is passed
        ' with False, while every later line is passed with True.
        strData = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")" & vbCrLf
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strData) = True Then
            If fncCSV_Write_Title() = True Then
                Rtn = True
            Else
                Rtn = False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Rtn = False
        End If
        Return Rtn

    End Function

    Private Function fncCSV_Write_Title() As Boolean
        Dim strData As String

        Dim Rtn As Boolean

        strData = ""
        ' The column titles come from the first header record, each followed by a comma, so the
        ' line has eight names and a trailing comma.
        With gudt帳票ヘッダー項目Data(0)
            strData = strData & .mstrHeaderNm1 & ","
            strData = strData & .mstrHeaderNm2 & ","

            strData = strData & .mstrHeaderNm3 & ","
            strData = strData & .mstrHeaderNm4 & ","

            strData = strData & .mstrHeaderNm5 & ","
            strData = strData & .mstrHeaderNm6 & ","
            strData = strData & .mstrHeaderNm7 & ","
            strData = strData & .mstrHeaderNm8 & ","

        End With

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
            Rtn = True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Rtn = False
        End If
        Return Rtn

    End Function

    Private Function fncCSV_Write_Item() As Boolean

        Dim intLoopCnt As Integer
        Dim Rtn As Boolean

        Dim strData As String

        Rtn = True
        ' The progress bar maximum is Length - 1 because index 0 is never written. The loop starts
        ' at 1.
        CntFP.mcntFPintPbar(0) = gudtTNATZ.Length - 1
        CntFP.mcntFPintPbar(1) = 0
        Call CntFP.cntsubFP_Disp(6)

        'エラー分書出し
        For intLoopCnt = 1 To gudtTNATZ.Length - 1
            With gudtTNATZ(intLoopCnt)
                strData = ""
                ' Only rows with a nonzero error code are written. Code 9 is labelled as an
                ' unprocessed error and any other nonzero code as a processing error. The first
                ' column is the row's array index.
                If .mintERR <> 0 Then
                    strData = strData & Format(intLoopCnt, "#0") & ","

                    strData = strData & Format(.mintSDATE, "#0") & ","
                    strData = strData & Format(.mintTENPO, "#0") & ","
                    strData = strData & Format(.mintSIIRE, "#0") & ","

                    strData = strData & Format(.mintDENP, "#0") & ","
                    strData = strData & Format(.mintGYO, "#0") & ","
                    strData = strData & Format(.mlngJAN, "#0") & ","

                    If .mintERR = 9 Then
                        strData = strData & "未処理エラー,"
                    Else
                        strData = strData & "処理エラー,"
                    End If

                    strData = strData & .mstrErr & ","

                    ' One failed line stops the export at once. The lines already written stay in
                    ' the file, and the final progress update is skipped.
                    If FncCSV_Write(strData) = False Then
                        Rtn = False
                        Exit Function
                    End If
                    ' The bar moves only when a row is written, so it can jump over rows that have
                    ' no error.
                    CntFP.mcntFPintPbar(1) = intLoopCnt
                    Call CntFP.cntsubFP_Disp(6)
                End If
            End With
        Next

        ' When the For loop finishes, intLoopCnt is one past the last index. For example, Length
        ' 101 leaves it at 101, and the bar is set to 100, which is full.
        CntFP.mcntFPintPbar(1) = intLoopCnt - 1
        Call CntFP.cntsubFP_Disp(6)
        CntFP.Refresh()

        Return Rtn

    End Function

    Private Function FncCSV_Write(ByVal strData As String) As Boolean
        Dim Rtn As Boolean

        Rtn = True

        ' A True result keeps Rtn True. A False result shows message 20 in a message box.
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)
                End If
            End With
            Rtn = False
        End If
        Return Rtn
    End Function

    Private Function FncCSV読込処理() As Boolean
        Dim Rtn As Boolean

        Rtn = True
        CntFP.mcntFPstrMsg = "ＣＳＶファイル読込処理中です。"
        Call CntFP.cntsubFP_Disp(5)
        CntFP.Refresh()

        'ログ出力
        gobjCommDB.psbログ出力("読込処理開始しました。")

        'エラー表示区分
        If rbnERROff.Checked = True Then
            ' The radio button sets gintERRType to 9 or 1, the same values as the row error codes,
            ' which tells the read which kind of error to report.
            gintERRType = 9  '未処理エラー
        Else
            gintERRType = 1  '処理エラー
        End If

        'ＣＳＶファイルの妥当性チェック
        If FncFile_Check() = True Then
            ' After the check, the read stream is closed so that FncCSV読込処理_GO can run. It is then
            ' reopened with ReadWrite, and gblnRead_File_Lock records that the stream is held.
            Fs_READ.Close()

            Call FncCSV読込処理_GO()
            lblOK_Co.Text = Format(gintOK_Co, "#0")
            lblOKNG_Co.Text = Format(gintOKNG_Co, "#0")
            lblNG_Co.Text = Format(gintNG_Co, "#0")

            'ログ出力
            gobjCommDB.psbログ出力("読込処理正常件数 ," & Format(gintOK_Co, "#0") & "件")
            gobjCommDB.psbログ出力("読込処理処理エラー件数 ," & Format(gintOKNG_Co, "#0") & "件")
            gobjCommDB.psbログ出力("読込処理未処理エラー件数 ," & Format(gintNG_Co, "#0") & "件")

            Fs_READ = IO.File.Open(gstrReadFile, IO.FileMode.Open, IO.FileAccess.ReadWrite)
            gblnRead_File_Lock = True

        Else
            ' On a failed check, each of the three streams is closed only if its lock flag says it
            ' is open, and that flag is then cleared. This keeps the flags and the streams in
            ' step.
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

            Rtn = False
        End If

        ' The processing message is cleared on both the success and failure paths before
        ' returning.
        CntFP.mcntFPstrMsg = ""
        Call CntFP.cntsubFP_Disp(5)
        CntFP.Refresh()
        Return Rtn

    End Function

End Class
