' Prepares a CSV import screen and can run it unattended. On Load it opens or reuses the database
' connection, gives that connection and the shared gobjCommDB to every lookup object, copies the
' XML start-up settings into globals and reads system values. On Shown it reads the screen
' definition, builds the read, OK and NG file paths, fills the header and function-key panels, and
' insists on a staff number. When gblnAutoRun is set, it reads and runs the CSV and then closes.
' Shown depends on the connection and globals that Load fills, and the key handlers route Shift
' and F1–F24 to the CntFP panel.
Partial Public Class CsvTransferForm
    Inherits System.Windows.Forms.Form

    Private Sub mFrmH0791QFA_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        '******************************************************************************
        '   機能        : フォームロード処理
        '   返り値      : なし
        '   備考１      : 初期設定
        '******************************************************************************

        gstrVER = "Ver " & Me.ProductVersion

        'アプリケーションパス取得処理
        gstrAPL_PATH = Application.StartupPath
        ' The path is placed on the shared object before any call on it.
        gobjCommDB.mstrPATH = gstrAPL_PATH

        'プログラム開始
        If gobjCommDB.pfc共通開始() = False Then
            ' End stops the whole process at once, with no FormClosing and no further code, and
            ' the failed connection branch below does the same.
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End 'アプリケーションの終了
        End If

        'データベースのオープン
        If mcnnMate.State = ConnectionState.Closed Then
            ' A new connection is opened only when the form's own one is closed, and on success
            ' the form adopts the connection that gobjCommDB opened.
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End 'アプリケーションの終了
            Else
                mcnnMate = gobjCommDB.mcnnMate
                ' mblnDBOpen is True only when this form opened the connection, and False when an
                ' already open connection was reused and pushed into gobjCommDB.
                mblnDBOpen = True
            End If
        Else
            'データーベース接続されていればそのコネクションを使う
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If
        '各クラスへコネクションを設定
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        ' Each lookup object and the store-select form get the same connection, so every query
        ' below and later runs over the single connection chosen above.
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSiire.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate
        gobjClass.mcnnMate = gobjCommDB.mcnnMate
        gobjHinban.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjTaxMF.mcnnMate = gobjCommDB.mcnnMate
        gFrm店舗選択.mcnnMate = gobjCommDB.mcnnMate
        gobjTNATZ.mcnnMate = gobjCommDB.mcnnMate
        gobjTNAT配列.mcnnMate = gobjCommDB.mcnnMate


        ' Each lookup object also holds a reference to the same gobjCommDB, and the store-select
        ' form takes it through a field named gobjcommDB instead.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSiire.mobjcommDB = gobjCommDB
        gobjSystm.mobjcommDB = gobjCommDB
        gobjMaker.mobjcommDB = gobjCommDB
        gobjClass.mobjcommDB = gobjCommDB
        gobjHinban.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjTaxMF.mobjcommDB = gobjCommDB

        gFrm店舗選択.gobjcommDB = gobjCommDB
        gobjTNATZ.mobjcommDB = gobjCommDB
        gobjTNAT配列.mobjcommDB = gobjCommDB

        '現在日付の取得
        gobjCommDB.pfcGetSysdate()
        ' pfcGetSysdate fills mintSYSDATE and mintSYSDATE_Time, so these two reads must stay after
        ' that call.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '初期設定を読み込み
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        ' The settings are copied into globals once here, so later changes to Xml初期設定 are not seen
        ' through these globals.
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIni履歴実行 = gobjCommDB.Xml初期設定.Xml履歴実行
        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示
        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        ' mintHasu stays 0 when the system record is not found.
        mintHasu = 0
        With gobjSystm
            ' Slot 0 is cleared and then given the company as its key, and fncシステム_get looks up
            ' the record by that key.
            .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社
            If .fncシステム_get() = True Then
                mintHasu = .mudtSYSTM(0).mintHASU
                gintTADENGYO = .mudtSYSTM(0).mintTADENGYO
                ' A stored 0 is replaced by 100 and any other value is kept, so 0 becomes 100 and
                ' 50 stays 50; if the fetch fails, gintTADENGYO keeps whatever it held before.
                If gintTADENGYO = 0 Then
                    gintTADENGYO = 100
                End If

            End If

        End With
        ' The lock flag defaults to 0 and takes VALUE1 of the name record keyed by company, main
        ' 999 and sub 40 only when that record is found; the decimal is narrowed to Integer with
        ' round-to-even, so 2.5 gives 2.
        gobjSyohn.mintSyohnTenpoLock = 0
        With gobjSname
            'mintSyohnTenpoLock 店舗チェック
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40

            If .fncその他名_get() = True Then
                gobjSyohn.mintSyohnTenpoLock = .mudtSNAME(0).mdecVALUE1

            End If

        End With
        ' This runs last, after the connection and settings are in place.
        Call subMainDataTable_Set()
    End Sub
    Private Sub FrmH0791QFA_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim intIndex As Integer

        ' Flags 0 to 80 are cleared, which is 81 entries, so mbln有効 must have at least that many
        ' elements.
        For intIndex = 0 To 80
            gobjSyohn.mbln有効(intIndex) = False
        Next

        ' Command() returns the command-line arguments as one string, without the program name.
        mstrCommand = Command()

        '画面定義フォームのREADメソッドの呼び出し
        Call subXml_画面定義_Read()
        ' A damaged definition closes the form there; nothing below may touch what FormClosed released.
        If Me.IsDisposed Then Exit Sub

        'ファイル設定
        gstrReadFile = gudt項目Data(201).strDummy & "\" & gudt項目Data(201).strName
        ' Only the OK file gets a date stamp: folder F and name N give F\N_yyyyMMdd.csv, so each
        ' day has its own file. The NG file is F\N.csv every time, and the read file gets no
        ' extension added.
        gstrOKFile = gudt項目Data(202).strDummy & "\" & gudt項目Data(202).strName & "_" & Format(Now, "yyyyMMdd") & ".csv"
        gstrNGFile = gudt項目Data(203).strDummy & "\" & gudt項目Data(203).strName & ".csv"
        ' The header panel is initialised before the function panel is set up.
        With CntHP
            Call .mcntHP_Init()
        End With

        With CntFP

            Call .mcntFP_Init()
            ' The form title becomes a single space.
            Me.Text = " " 'Form

            'ヘッダ作成
            CntHP.mcntHP_NAME(0) = gHeaderTitle
            CntHP.mcntHP_NAME(1) = gstrPGMID
            CntHP.mcntHP_NAME(2) = gstrVER


            CntHP.mcntHP_NAME(3) = "店舗番号:"
            CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")

            CntHP.mcntHP_NAME(5) = "端末番号:"
            CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            CntHP.mcntHP_NAME(7) = "担当者:"
            CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")

            CntHP.mcntHP_Disp()
            'ファンクション項目作成

            .mcntFPintF_FUNC(0) = True
            .mcntFPintF_FUNC(1) = True
            .mcntFPstrL_NAME(1) = "F1"
            .mcntFPstrB_NAME(1) = "終了"
            .mcntFPcolBColor(1) = Color.LightCoral
            .mcntFPcolFColor(1) = Color.Black
            '　追加
            .mcntFPintF_FUNC(3) = True
            .mcntFPstrL_NAME(3) = "F3"
            .mcntFPstrB_NAME(3) = "中止"
            .mcntFPcolBColor(3) = Color.LightPink
            .mcntFPcolFColor(3) = Color.Red

            .mcntFPintF_FUNC(5) = True
            .mcntFPstrL_NAME(5) = "F5"
            .mcntFPstrB_NAME(5) = "ｴﾗｰ表示"
            .mcntFPcolBColor(5) = gcolBフリー
            .mcntFPcolFColor(5) = gcolFフリー
            '追加
            .mcntFPintF_FUNC(6) = True
            .mcntFPstrL_NAME(6) = "F6"

            .mcntFPstrB_NAME(6) = "ｴﾗｰ印字"
            .mcntFPcolBColor(6) = gcolB新規
            .mcntFPcolFColor(6) = gcolF新規

            .mcntFPintF_FUNC(7) = True
            .mcntFPstrL_NAME(7) = "F7"
            .mcntFPstrB_NAME(7) = "ｴﾗｰＰＤＦ"
            .mcntFPcolBColor(7) = gcolB変更
            .mcntFPcolFColor(7) = gcolF変更

            .mcntFPintF_FUNC(8) = True
            .mcntFPstrL_NAME(8) = "F8"
            .mcntFPstrB_NAME(8) = "ｴﾗｰCSV"
            .mcntFPcolBColor(8) = gcolB削除
            .mcntFPcolFColor(8) = gcolF削除

            .mcntFPintF_FUNC(9) = True
            .mcntFPstrL_NAME(9) = "F9"

            .mcntFPstrB_NAME(9) = "定義確認"
            .mcntFPcolBColor(9) = gcolB印字
            .mcntFPcolFColor(9) = gcolF印字
            '追加
            .mcntFPintF_FUNC(10) = True
            .mcntFPstrL_NAME(10) = "F10"
            .mcntFPstrB_NAME(10) = "読込"
            .mcntFPcolBColor(10) = Color.LightGray
            .mcntFPcolFColor(10) = Color.Black




            ' F11 gets a label and colours but stays disabled.
            .mcntFPintF_FUNC(11) = False
            .mcntFPstrL_NAME(11) = "F11"
            .mcntFPstrB_NAME(11) = "検索"
            .mcntFPcolBColor(11) = Color.LightGray
            .mcntFPcolFColor(11) = Color.Black

            .mcntFPintF_FUNC(12) = True
            .mcntFPstrL_NAME(12) = "F12"
            .mcntFPstrB_NAME(12) = "実行"
            .mcntFPcolBColor(12) = Color.WhiteSmoke
            .mcntFPcolFColor(12) = Color.DarkGreen

            .mcntFPintF_FUNC(13) = True
            .mcntFPstrL_NAME(13) = "F1 "
            .mcntFPstrB_NAME(13) = "担当者"
            .mcntFPcolBColor(13) = Color.LightGray
            .mcntFPcolFColor(13) = Color.Black


            ';;;; shift+F9

            .mcntFPintF_FUNC(21) = True
            .mcntFPstrL_NAME(21) = "F9 "
            .mcntFPstrB_NAME(21) = "定義変更"
            .mcntFPcolBColor(21) = Color.LightPink
            .mcntFPcolFColor(21) = Color.Red

            ' Slots above 12 carry the labels F1, F5 and F9 with a trailing space, and their index
            ' is 12 plus the key number; 21 is the Shift+F9 noted above and 17 is Shift+F5.
            .mcntFPintF_FUNC(17) = True
            .mcntFPstrL_NAME(17) = "F5 "
            .mcntFPstrB_NAME(17) = "設定"
            .mcntFPcolBColor(17) = Color.LightGray
            .mcntFPcolFColor(17) = Color.Black


        End With
        ' The enabled flags for 1 to 24 (slot 0 is not included) are saved in Fkey, so
        ' subFkey_Function can put them back later.
        For intIndex = 1 To 24

            Fkey(intIndex) = CntFP.mcntFPintF_FUNC(intIndex)
        Next


        ' Panel 1 is the normal layout, and holding Shift switches to panel 2.
        CntFP.cntsubFP_Disp(1)


        Call sub画面初期化()
        'OKファイルのデリートコード
        Call SubOK_FIle_Delete()

        mblnChk_Cancel = False


        subTANTO_Get(False)
        CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
        ' The loop ends only when subTANTO_Get itself leaves a positive number in header slot 8,
        ' because the loop body does not write that slot. CLng throws if the slot holds text that
        ' is not numeric.
        Do While CLng(CntHP.mcntHP_NAME(8)) <= 0
            subTANTO_Get(False)
        Loop


        CntHP.mcntHP_Disp()

        SubDataTable_set()




        ' In the automatic run, the run step happens only if the read succeeds, each failure is
        ' written to the error log, and the form closes in every case.
        If gblnAutoRun = True Then
            gobjCommDB.psbログ出力("自動実行開始しました。")
            If FncCSV読込処理() Then
                If Fnc実行処理() Then
                Else
                    gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, "実行処理失敗しました。")

                End If
            Else
                gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, "読込処理失敗しました。")

            End If
            gobjCommDB.psbログ出力("自動実行終了しました。")
            ' Because Shown calls this, an automatic run closes the form right after it appears.
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' The flags saved in Fkey during Shown are copied back and panel 1 is redrawn.
    ''' </summary>
    Private Sub subFkey_Function()
        Dim intIndex As Integer
        For intIndex = 1 To 24
            CntFP.mcntFPintF_FUNC(intIndex) = Fkey(intIndex)
        Next


        CntFP.cntsubFP_Disp(1)

    End Sub

    Private Sub subTextBox_Leave(sender As Object, e As EventArgs)

        ' Whatever ActiveControl is when Leave fires is stored in mconCONTROL. With no Handles
        ' clause, this runs only where it is attached with AddHandler.
        mconCONTROL = Me.ActiveControl

    End Sub

    ''' <summary>
    ''' F1 to F24 give the panel index 1 to 24.
    ''' </summary>
    Private Sub FrmH0791QFA_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        '******************************************************************************
        '   機能        : フォームキーダウン処理
        '   返り値      : なし
        '   機能説明    : キーにより処理分け
        '******************************************************************************
        If eventArgs.KeyCode = System.Windows.Forms.Keys.ShiftKey Then
            'SHIFTキーなら、ファンクションキーメニューを出力
            CntFP.cntsubFP_Disp(2)
        ElseIf eventArgs.KeyCode >= Keys.F1 And eventArgs.KeyCode <= Keys.F24 Then
            'F1～F24の押下なら
            'ファンクションキーが押されたことを知らせる。

            'ファンクションキーアクティブ判定
            CntFP.cntFkey_Down_Chk(eventArgs.KeyCode - Keys.F1 + 1)
        ElseIf eventArgs.KeyCode = System.Windows.Forms.Keys.Home Then
            'home
        End If
    End Sub

    ''' <summary>
    ''' The body is empty, so calling it does nothing.
    ''' </summary>
    Private Sub subForcus実行(ByVal intTabIndex As Integer)
    End Sub

    Private Sub FrmH0791QFA_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        '******************************************************************************
        '   機能        : フォームキーアップ処理
        '   返り値      : なし
        '   機能説明    : キーにより処理分け
        '******************************************************************************
        If eventArgs.KeyCode = System.Windows.Forms.Keys.ShiftKey Then
            'SHIFTキーなら、ファンクションキーメニューを出力
            CntFP.cntsubFP_Disp(1)

        End If

        ' Every key-up is marked handled, not only Shift.
        eventArgs.Handled = True

    End Sub

    '-------------------------------------------------------------------------------
    '   FunctionKey Mouse Click
    '-------------------------------------------------------------------------------
    Private Sub CntFP_cntFkey_Mouse(ByVal e As Boolean, ByVal intI As Integer) Handles CntFP.cntFkey_Mouse

    End Sub
End Class
