Imports Npgsql

''' <summary>棚卸ＣＳＶ取込 (H0791QFA) の共通変数・定数・構造体。</summary>
Public Module modGlobal

    ''' <summary>
    ''' Program id written into error log lines, including those from failed TNATZ and TNAPR
    ''' inserts.
    ''' </summary>
    Public Const gstrPGMID As String = "H0791QFA"

    '項目定義の番号 (gudt項目Data の添字)
    Public Const gintDENP As Integer = 4
    Public Const gintSAGYO As Integer = 6
    Public Const gintGYO As Integer = 8
    Public Const gintSDATE As Integer = 10
    Public Const gintTANTOU As Integer = 13
    Public Const gintMaker As Integer = 15
    Public Const gintBUMON As Integer = 16
    Public Const gintITAKU As Integer = 18
    Public Const gintTAXKUBN As Integer = 19
    Public Const gintHINBAN As Integer = 38
    Public Const gintCOLONO As Integer = 39
    Public Const gintSIZENO As Integer = 40
    Public Const gintKISETU As Integer = 41
    Public Const gintCOLOR As Integer = 42
    Public Const gintSSIZE As Integer = 43

    Public Const KOTEI_BI As Integer = 0            'ファイルから読まない項目 (プログラムまたは商品マスタで設定)
    Public Const KOTEIUMU_NASI As Integer = 0       '固定仕入先なし
    Public Const TAXKUBUN_HIKAZEI As Integer = 2    '税区分 非課税
    Public Const FOOT_GYO As Integer = 999          'フッター行の行番号

    ''' <summary>
    ''' One entry per item definition; gudt項目Data holds 204 of them, and entry 202 describes the OK
    ''' file: strDummy is its folder, strName its file prefix and intFlag the days a file is kept.
    ''' </summary>
    Public Structure 項目Data
        Dim strDummy As String
        Dim strName As String
        Dim intFlag As Integer
        Dim intColam As Integer
        Dim intCheck As Integer
        Dim intNumeric As Integer
        Dim intZero As Integer
        Dim intByte As Integer
        Dim intNull As Integer
    End Structure

    Public Structure TNATZData
        Dim mintERR As Integer
        Dim mstrErr As String
        Dim mintTENPO As Integer
        Dim mintHTNO As Integer
        Dim mintDENP As Integer
        Dim mintSEQ As Integer
        Dim mintKUBN As Integer
        Dim mintMKUBN As Integer
        Dim mintGYO As Integer
        Dim mintBGYO As Integer
        Dim mintSDATE As Integer
        Dim mintSTIME As Integer
        Dim mintTANA As Integer
        Dim mlngTANTO As Long
        Dim mintSIIRE As Integer
        Dim mintMaker As Integer
        Dim mintBUMON As Integer
        Dim mlngJAN As Long
        Dim mintITAK As Integer
        Dim mintTAXKUBN As Integer
        Dim mdecKOSU As Decimal
        Dim mdecDKIN As Decimal
        Dim mdecDKINS As Decimal
        Dim mdecUKIN As Decimal
        Dim mdecUKINS As Decimal
        Dim mdecDKEI As Decimal
        Dim mdecDKEIS As Decimal
        Dim mdecUKEI As Decimal
        Dim mdecUKEIS As Decimal
        Dim mstrHINBAN As String
        Dim mintCOLONO As Integer
        Dim mintSIZENO As Integer
        Dim mintKISETU As Integer
        Dim mstrCOLOR As String
        Dim mstrSSIZE As String
        Dim mintCLASS As Integer
        Dim mintHINBAN_N As Integer
        Dim mintCOLOR_N As Integer
        Dim mintPR_SEQ As Integer
        Dim mintSyoriDate As Integer
        Dim mintSyoriTime As Integer
    End Structure

    Public Structure CommandData
        Dim mstrCommand As String
    End Structure

    Public Structure 帳票ヘッダー項目Data
        Dim mstrHeaderNm1, mstrHeaderNm2, mstrHeaderNm3, mstrHeaderNm4, mstrHeaderNm5 As String
        Dim mstrHeaderNm6, mstrHeaderNm7, mstrHeaderNm8, mstrHeaderNm9, mstrHeaderNm10 As String
        Dim mstrHeaderNm11, mstrHeaderNm12, mstrHeaderNm13, mstrHeaderNm14, mstrHeaderNm15 As String
        Dim mstrHeaderNm16, mstrHeaderNm17, mstrHeaderNm18, mstrHeaderNm19, mstrHeaderNm20 As String
        Dim mstrHeaderNm21, mstrHeaderNm22, mstrHeaderNm23, mstrHeaderNm24, mstrHeaderNm25 As String
        Dim mstrHeaderNm26, mstrHeaderNm27, mstrHeaderNm28, mstrHeaderNm29, mstrHeaderNm30 As String
    End Structure

    Public gudt項目Data(203) As 項目Data
    ''' <summary>
    ''' Declared without bounds, so it is Nothing until it is sized with ReDim.
    ''' </summary>
    Public gudtTNATZ() As TNATZData
    Public gudtCommandData(5) As CommandData
    Public gudt帳票ヘッダー項目Data(0) As 帳票ヘッダー項目Data

    '共通オブジェクト
    Public mcnnMate As New NpgsqlConnection
    ''' <summary>
    ''' A separate field from gobjTNAT配列.mtrnOracle; the insert routines use and roll back only
    ''' their own field, so the two are linked only by assignment.
    ''' </summary>
    Public mtrnOracle As NpgsqlTransaction
    ''' <summary>
    ''' These objects are created when the module is first used, and every caller then shares the
    ''' same instances.
    ''' </summary>
    Public gobjCommDB As New clsCommDB.clsCommDB
    Public gobjTenpo As New clsTenpo
    Public gobjBumon As New clsBumon
    Public gobjTanto As New clsTanto
    Public gobjSiire As New clsSiire
    Public gobjSystm As New clsSystm
    Public gobjMaker As New clsMaker
    Public gobjClass As New clsClass
    Public gobjHinban As New clsHinban
    Public gobjSname As New clsSname
    Public gobjSyohn As New clsSyohn
    Public gobjTaxMF As New clsTaxMF
    Public gobjTNATZ As New clsTNATZ
    Public gobjTNAT配列 As New clsTNAT配列
    ''' <summary>
    ''' Keeps rounding mode, digits and rate between calls, so they must be set before subTAXIN or
    ''' subTAXOut.
    ''' </summary>
    Public gobj共通TAX As New cls共通TAX
    Public gobjPassWord As New frmPassWord
    Public gFrm店舗選択 As New frm店舗選択
    Public gobjJan As Object

    '初期設定
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni履歴実行 As Integer
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer

    'マスタ用データテーブル
    Public gdtbMain As New DataTable
    Public gdtbTenpo As New DataTable
    Public gdtbBumon As New DataTable
    Public gdtbMaker As New DataTable
    Public gdtbClass As New DataTable
    Public gdtbSiire As New DataTable
    Public gdtbHinban As New DataTable
    Public gdtbTanto As New DataTable
    Public gdtbSname As New DataTable

    '画面・処理
    Public gstrVER As String
    Public gstrAPL_PATH As String
    Public gHeaderTitle As String
    Public gstrH0791QFATitle As String
    Public gstr種別 As String
    Public gint1LineFlag As Integer
    Public gint2LineFlag As Integer
    Public gintMax_SITZMcolam As Integer
    Public gintKoteiSiire As Integer
    Public gstrPrinterNm As String
    Public gintPrintType As Integer
    Public gblnAutoRun As Boolean
    Public gintTADENGYO As Integer
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gintERRType As Integer
    Public gintOK_Co As Integer
    Public gintOKNG_Co As Integer
    Public gintNG_Co As Integer
    Public gintWriteLine As Integer
    Public gintWrite_Co As Integer
    Public gintTouroku_Co As Integer

    'ファイル
    Public gstrReadFile As String
    Public gstrOKFile As String
    Public gstrNGFile As String
    Public gstrCSV_File_Name As String
    Public Fs_READ As IO.FileStream
    Public Fs_OK As IO.FileStream
    Public Fs_NG As IO.FileStream
    Public gblnRead_File_Lock As Boolean
    Public gblnOK_File_Lock As Boolean
    Public gblnNG_File_Lock As Boolean

    'ファンクションキーの色
    Public gcolBフリー As Color = Color.LightYellow
    Public gcolFフリー As Color = Color.Black
    Public gcolB新規 As Color = Color.LightSkyBlue
    Public gcolF新規 As Color = Color.Black
    Public gcolB変更 As Color = Color.LightGreen
    Public gcolF変更 As Color = Color.Black
    Public gcolB削除 As Color = Color.LightSalmon
    Public gcolF削除 As Color = Color.Black
    Public gcolB印字 As Color = Color.Khaki
    Public gcolF印字 As Color = Color.Black

    ''' <summary>
    ''' OKファイルのデリート: 正常ファイル定義 (202) の Flag 日数より古い日付付きOKファイルを削除する。
    ''' </summary>
    Public Sub SubOK_FIle_Delete()
        ' Every value comes from item definition 202; an intFlag of 0 or less turns deletion off.
        Dim strDir As String = gudt項目Data(202).strDummy
        Dim strHead As String = gudt項目Data(202).strName & "_"
        ' The cut-off is intFlag days before today: with 7, a file dated eight days ago is deleted
        ' and one dated exactly seven days ago is kept.
        Dim dteLimit As Date = Today.AddDays(-gudt項目Data(202).intFlag)
        Dim dteFile As Date
        If gudt項目Data(202).intFlag <= 0 OrElse Not IO.Directory.Exists(strDir) Then Exit Sub
        ' Only names of the form prefix_*.csv are listed.
        For Each strFile As String In IO.Directory.GetFiles(strDir, strHead & "*.csv")
            ' The part after the prefix must be exactly eight digits in yyyyMMdd form; anything
            ' else fails TryParseExact and the file is kept.
            Dim strDate As String = IO.Path.GetFileNameWithoutExtension(strFile).Substring(strHead.Length)
            If Date.TryParseExact(strDate, "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, dteFile) AndAlso dteFile < dteLimit Then
                ' Deletion errors, such as a file in use, are not caught here and reach the
                ' caller.
                IO.File.Delete(strFile)
            End If
        Next
    End Sub

End Module
