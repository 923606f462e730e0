' Defines the table that imported rows go into, loads or first creates the XML screen definition,
' and checks and locks the files used by this CSV import form. subXml_画面定義_Read locates and
' deserializes the definition, or calls subXML_NoFile to write defaults first. Both paths end in
' subXml_to_項目Data, which splits each comma-separated definition into numbered field slots and
' sets the header-line flags and auto-run mode. FncFile_Check uses those header-line flags to
' count data lines. It uses gblnAutoRun to choose between a message box plus log and log-only
' reporting. Files it opens stay open in Fs_READ, Fs_OK and Fs_NG, with a Boolean lock flag
' recording each one held.
Imports System.IO
Imports System.Xml.Serialization

Partial Public Class CsvTransferForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the column layout of gdtbMain. Every numeric column defaults to 0 and every string
    ''' column to a single space, so a row made with NewRow has no DBNull in any column set here.
    ''' </summary>
    Private Sub subMainDataTable_Set()
        ' Sized for exactly the eight key columns filled below; each slot must be assigned before
        ' PrimaryKey is set.
        Dim objColumns(7) As DataColumn
        ' Clear removes rows only, not columns, so the Columns.Add calls below expect a table that
        ' has none of these names yet; adding a name that already exists raises a
        ' DuplicateNameException.
        gdtbMain.Clear()
        objColumns(0) = gdtbMain.Columns.Add("TENPO", GetType(System.Int32))
        gdtbMain.Columns("TENPO").DefaultValue = 0
        objColumns(1) = gdtbMain.Columns.Add("HTNO", GetType(System.Int32))
        gdtbMain.Columns("HTNO").DefaultValue = 0
        objColumns(2) = gdtbMain.Columns.Add("DENP", GetType(System.Int32))
        gdtbMain.Columns("DENP").DefaultValue = 0
        objColumns(3) = gdtbMain.Columns.Add("SEQ", GetType(System.Int32))
        gdtbMain.Columns("SEQ").DefaultValue = 0
        objColumns(4) = gdtbMain.Columns.Add("KUBN", GetType(System.Int32))
        gdtbMain.Columns("KUBN").DefaultValue = 0
        objColumns(5) = gdtbMain.Columns.Add("MKUBN", GetType(System.Int32))
        gdtbMain.Columns("MKUBN").DefaultValue = 0
        objColumns(6) = gdtbMain.Columns.Add("GYO", GetType(System.Int32))
        gdtbMain.Columns("GYO").DefaultValue = 0
        objColumns(7) = gdtbMain.Columns.Add("BGYO", GetType(System.Int32))
        gdtbMain.Columns("BGYO").DefaultValue = 0
        ' The composite key is the eight columns TENPO through BGYO. Adding a row whose eight
        ' values all match an existing row raises a ConstraintException, so each combination can
        ' appear only once.
        gdtbMain.PrimaryKey = objColumns
        gdtbMain.Columns.Add("SDATE", GetType(System.Int32))
        gdtbMain.Columns("SDATE").DefaultValue = 0
        gdtbMain.Columns.Add("STIME", GetType(System.Int32))
        gdtbMain.Columns("STIME").DefaultValue = 0
        gdtbMain.Columns.Add("TANA", GetType(System.Int32))
        gdtbMain.Columns("TANA").DefaultValue = 0
        gdtbMain.Columns.Add("TANTO", GetType(System.Int32))
        gdtbMain.Columns("TANTO").DefaultValue = 0
        gdtbMain.Columns.Add("SIIRE", GetType(System.Int32))
        gdtbMain.Columns("SIIRE").DefaultValue = 0
        gdtbMain.Columns.Add("MAKER", GetType(System.Int32))
        gdtbMain.Columns("MAKER").DefaultValue = 0
        gdtbMain.Columns.Add("BUMON", GetType(System.Int32))
        gdtbMain.Columns("BUMON").DefaultValue = 0
        ' JAN is Int64 so values above 2,147,483,647, such as a 13-digit number, still fit.
        gdtbMain.Columns.Add("JAN", GetType(System.Int64))
        gdtbMain.Columns("JAN").DefaultValue = 0
        gdtbMain.Columns.Add("ITAK", GetType(System.Int32))
        gdtbMain.Columns("ITAK").DefaultValue = 0
        gdtbMain.Columns.Add("TAXKUBN", GetType(System.Int32))
        gdtbMain.Columns("TAXKUBN").DefaultValue = 0
        gdtbMain.Columns.Add("KOSU", GetType(System.Decimal))
        gdtbMain.Columns("KOSU").DefaultValue = 0
        gdtbMain.Columns.Add("DKIN", GetType(System.Decimal))
        gdtbMain.Columns("DKIN").DefaultValue = 0
        gdtbMain.Columns.Add("DKINS", GetType(System.Decimal))
        gdtbMain.Columns("DKINS").DefaultValue = 0
        gdtbMain.Columns.Add("UKIN", GetType(System.Decimal))
        gdtbMain.Columns("UKIN").DefaultValue = 0
        gdtbMain.Columns.Add("UKINS", GetType(System.Decimal))
        gdtbMain.Columns("UKINS").DefaultValue = 0
        gdtbMain.Columns.Add("DKEI", GetType(System.Decimal))
        gdtbMain.Columns("DKEI").DefaultValue = 0
        gdtbMain.Columns.Add("DKEIS", GetType(System.Decimal))
        gdtbMain.Columns("DKEIS").DefaultValue = 0
        gdtbMain.Columns.Add("UKEI", GetType(System.Decimal))
        gdtbMain.Columns("UKEI").DefaultValue = 0
        gdtbMain.Columns.Add("UKEIS", GetType(System.Decimal))
        gdtbMain.Columns("UKEIS").DefaultValue = 0
        gdtbMain.Columns.Add("SKUBN", GetType(System.Int32))
        gdtbMain.Columns("SKUBN").DefaultValue = 0
        gdtbMain.Columns.Add("TNAERR", GetType(System.Int32))
        gdtbMain.Columns("TNAERR").DefaultValue = 0
        ' String columns default to a single space rather than an empty string.
        gdtbMain.Columns.Add("HINBAN", GetType(System.String))
        gdtbMain.Columns("HINBAN").DefaultValue = " "
        gdtbMain.Columns.Add("COLONO", GetType(System.Int32))
        gdtbMain.Columns("COLONO").DefaultValue = 0
        gdtbMain.Columns.Add("SIZENO", GetType(System.Int32))
        gdtbMain.Columns("SIZENO").DefaultValue = 0
        gdtbMain.Columns.Add("KISETU", GetType(System.Int32))
        gdtbMain.Columns("KISETU").DefaultValue = 0
        gdtbMain.Columns.Add("COLOR", GetType(System.String))
        gdtbMain.Columns("COLOR").DefaultValue = " "
        gdtbMain.Columns.Add("SSIZE", GetType(System.String))
        gdtbMain.Columns("SSIZE").DefaultValue = " "
        gdtbMain.Columns.Add("CLASS", GetType(System.Int32))
        gdtbMain.Columns("CLASS").DefaultValue = 0
        gdtbMain.Columns.Add("HINBAN_N", GetType(System.Int32))
        gdtbMain.Columns("HINBAN_N").DefaultValue = 0
        gdtbMain.Columns.Add("COLOR_N", GetType(System.Int32))
        gdtbMain.Columns("COLOR_N").DefaultValue = 0
        gdtbMain.Columns.Add("SEQ_PR", GetType(System.Int32))
        gdtbMain.Columns("SEQ_PR").DefaultValue = 0
    End Sub

    ''' <summary>
    ''' Returns True only when the input file exists and can be opened for read/write, and the OK
    ''' and error files, where they already exist, can be opened too. Checks stop at the first
    ''' failure, but files opened before that failure stay open with their flags set. A failure is
    ''' shown in a message box and logged, or only logged when gblnAutoRun is True.
    ''' </summary>
    Private Function FncFile_Check() As Boolean

        FncFile_Check = True

        If System.IO.File.Exists(gstrReadFile) = True Then
            Try
                ' File.Open with an access mode but no share argument allows no other opener, so
                ' this call doubles as an in-use test; it is closed at once so the lines can be
                ' counted.
                Fs_READ = System.IO.File.Open(gstrReadFile, FileMode.Open, FileAccess.ReadWrite)
                Fs_READ.Close()
                Dim sr As System.IO.StreamReader
                Dim intLine_Co As Integer
                ' Counts every line using Encoding.Default; the count is only used for the label
                ' below.
                sr = New System.IO.StreamReader(gstrReadFile, System.Text.Encoding.Default)
                intLine_Co = 0
                Do While sr.Peek() <> -1
                    intLine_Co = intLine_Co + 1
                    sr.ReadLine()
                Loop
                ' Each header-line flag removes one line from the count. With the defaults from
                ' subXML_NoFile, gint1LineFlag is 0 and gint2LineFlag is 1, so a 101-line file
                ' shows 100.
                If gint1LineFlag > 0 Then
                    intLine_Co = intLine_Co - 1
                End If
                If gint2LineFlag > 0 Then
                    intLine_Co = intLine_Co - 1
                End If
                sr.Close()
                ' Reopened and kept in Fs_READ so the file stays held for the rest of the run;
                ' gblnRead_File_Lock records that it is held.
                Fs_READ = System.IO.File.Open(gstrReadFile, FileMode.Open, FileAccess.ReadWrite)
                gblnRead_File_Lock = True
                ' The format adds thousands separators, e.g. 12345 shows as 12,345.
                lblRead_Co.Text = Format(intLine_Co, "#,##0")
                lblRead_Co.Refresh()
            Catch ex As System.Exception
                If gblnAutoRun = False Then
                    MsgBox("読込ファイルは使用中です。")
                    gobjCommDB.psbログ出力("読込ファイルは使用中です。")
                Else
                    gobjCommDB.psbログ出力("読込ファイルは使用中です。")
                End If
                FncFile_Check = False
            End Try
        Else
            ' A missing input file is reported as having nothing to process, and the result is
            ' False.
            If gblnAutoRun = False Then
                MsgBox("処理対象はありませんでした。")
                gobjCommDB.psbログ出力("処理対象はありませんでした。")
            Else
                gobjCommDB.psbログ出力("処理対象はありませんでした。")
            End If
            FncFile_Check = False
        End If
        If FncFile_Check = True Then
            ' The OK file is optional: when it does not exist nothing is opened and the result
            ' stays True.
            If System.IO.File.Exists(gstrOKFile) = True Then
                Try
                    Fs_OK = System.IO.File.Open(gstrOKFile, FileMode.Open, FileAccess.ReadWrite)
                    gblnOK_File_Lock = True
                Catch ex As System.Exception
                    If gblnAutoRun = False Then
                        MsgBox("正常読込ファイルは使用中です。")
                        gobjCommDB.psbログ出力("正常読込ファイルは使用中です。")
                    Else
                        gobjCommDB.psbログ出力("正常読込ファイルは使用中です。")
                    End If
                    FncFile_Check = False
                End Try
            End If
        End If
        If FncFile_Check = True Then
            ' Like the OK file, the error file is locked only if it already exists. Its failure
            ' goes through the error log with gstrPGMID rather than the plain log.
            If System.IO.File.Exists(gstrNGFile) = True Then
                Try
                    Fs_NG = System.IO.File.Open(gstrNGFile, FileMode.Open, FileAccess.ReadWrite)
                    gblnNG_File_Lock = True
                Catch ex As System.Exception
                    If gblnAutoRun = False Then
                        MsgBox("エラーファイルは使用中です。")
                        gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, "エラーファイルは使用中です。", Nothing)
                    Else
                        gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, "エラーファイルは使用中です。", Nothing)
                    End If
                    FncFile_Check = False
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Finds the XML screen definition, loads it and converts it into the field tables. When
    ''' gintSYS_TYPE is 1, the system directory is tried first and the application path is the
    ''' fallback. Any other type uses only the application path.
    ''' </summary>
    Private Sub subXml_画面定義_Read()
        Dim srXml画面定義 As StreamReader
        With gobjCommDB
            If .gintSYS_TYPE = 1 Then
                mstrXml画面定義_File = .mstrSYSTEM_DIR + mstr画面定義_File
                If System.IO.File.Exists(Me.mstrXml画面定義_File) = False Then
                    mstrXml画面定義_File = gstrAPL_PATH + mstr画面定義_File
                End If
            Else
                mstrXml画面定義_File = gstrAPL_PATH + mstr画面定義_File
            End If
        End With
        ' Re-checked against the final path. With SYS_TYPE 1 and the file in neither place, the
        ' defaults are written to the application path.
        If System.IO.File.Exists(Me.mstrXml画面定義_File) = True Then
            srXml画面定義 = New StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                ' Deserialize and subXml_to_項目Data share this Try. A malformed XML and a
                ' definition field CInt cannot convert both end in the message and Me.Close.
                Me.mXml画面定義 = CType(serializer.Deserialize(srXml画面定義), XmlData)
                srXml画面定義.Close()
                subXml_to_項目Data()
            Catch ex As Exception
                With gobjCommDB
                    ' The message text comes from FncGET_MSG and is shown only when that call
                    ' returns True, but the form closes either way.
                    If .FncGET_MSG(90, 90) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                srXml画面定義.Close()
                Me.Close()
            End Try
        Else
            ' Without a file, the defaults are saved to disk and then parsed from memory, so the
            ' next run reads the same values from the file.
            subXML_NoFile()
            subXml_to_項目Data()
        End If
    End Sub
    ''' <summary>
    ''' Fills each definition property with its default string and saves the whole object to
    ''' mstrXml画面定義_File, replacing any file there. Each string is comma separated: a placeholder, a
    ''' padded label, then the numeric fields named in Xml名称 (Flag, col, Check, Num, Zero, Byte,
    ''' NULL), which subXml_to_項目Data reads by position.
    ''' </summary>
    Private Sub subXML_NoFile()

        mXml画面定義.Xml名称 = "Dummy,                           ,Flag,col,Check,Num,Zero,Byte,NULL,"
        mXml画面定義.Xmlタイトル = "Dummy,     棚卸ＣＳＶ取込処理,0000,014,00000,000,0000,0000,0,"
        mXml画面定義.Xml種別 = "Dummy,                 棚卸データ,0000,000,00000,000,0000,0000,0,"
        mXml画面定義.Xmlヘダー = "Dummy,                         ,0001,000,00000,000,0000,0000,0,"
        mXml画面定義.Xml店舗 = "Dummy,              　　　　 店舗,0001,001,00001,001,0001,0005,1,"
        mXml画面定義.Xml端末 = "Dummy,              　   端末番号,0000,000,00000,001,0000,0004,0,"
        mXml画面定義.Xml伝票番号 = "Dummy,               伝票番号,0000,000,00000,001,0000,0008,0,"
        mXml画面定義.Xml区分 = "Dummy,              　　　　 区分,0000,000,00000,001,0000,0002,0,"
        mXml画面定義.Xml行番号 = "Dummy,              　　 行番号,0000,000,00000,001,0000,0003,0,"
        mXml画面定義.Xml棚卸日付 = "Dummy,            　 棚卸日付,0001,002,00001,001,0001,0008,1,"
        mXml画面定義.Xml棚卸時間 = "Dummy,            　 棚卸時間,0000,000,00000,001,0000,0008,0,"
        mXml画面定義.Xml棚番号 = "Dummy,            　     棚番号,0001,003,00000,001,0000,0008,0,"
        mXml画面定義.Xml担当者 = "Dummy,              　　 担当者,0000,000,00000,001,0001,0013,1,"
        mXml画面定義.Xml仕入先 = "Dummy,                   仕入先,0000,000,00000,001,0001,0006,1,"
        mXml画面定義.Xmlメーカー = "Dummy,               メーカー,0000,000,00000,001,0001,0009,1,"
        mXml画面定義.Xml部門 = "Dummy,              　　　　 部門,0000,000,00001,001,0001,0004,1,"
        mXml画面定義.Xml商品 = "Dummy,              　　　　 商品,0001,004,00001,001,0000,0013,0,"
        mXml画面定義.Xml委託 = "Dummy,              　　　　 委託,0000,000,00000,001,0000,0001,0,"
        mXml画面定義.Xml税区分 = "Dummy,          　　　　 税区分,0000,000,00000,000,0000,0010,0,"
        mXml画面定義.Xml数量 = "Dummy,              　　　　 数量,0001,005,00000,001,0001,0010,1,"
        mXml画面定義.Xml原価 = "Dummy,              　　 原価税抜,0000,000,00000,001,0000,0010,0,"
        mXml画面定義.Xml原価S = "Dummy,              　  原価税込,0000,000,00000,001,0000,0010,0,"
        mXml画面定義.Xml売価 = "Dummy,              　　 売価税抜,0000,000,00000,001,0000,0010,0,"
        mXml画面定義.Xml売価S = "Dummy,              　  売価税込,0000,000,00000,001,0000,0010,0,"
        mXml画面定義.Xml原価合計 = "Dummy,           原価合計税抜,0000,000,00001,001,0000,0009,0,"
        mXml画面定義.Xml原価合計S = "Dummy,          原価合計税込,0000,000,00001,001,0000,0009,0,"
        mXml画面定義.Xml売価合計 = "Dummy,           売価合計税抜,0000,000,00001,001,0000,0009,0,"
        mXml画面定義.Xml売価合計S = "Dummy,          売価合計税込,0000,000,00001,001,0000,0009,0,"
        mXml画面定義.Xml品番 = "Dummy,              　　　　 品番,0000,000,00000,000,0000,0015,0,"
        mXml画面定義.Xmlカラー = "Dummy,              　　 カラー,0000,000,00000,001,0001,0004,1,"
        mXml画面定義.Xmlサイズ = "Dummy,               　　サイズ,0000,000,00000,001,0001,0004,1,"
        mXml画面定義.Xml季節 = "Dummy,              　　　　 季節,0000,000,00000,001,0001,0004,1,"
        mXml画面定義.Xmlカラー名称 = "Dummy,           カラー名称,0000,000,00000,000,0000,0010,0,"
        mXml画面定義.Xmlサイズ名称 = "Dummy,           サイズ名称,0000,000,00000,000,0000,0010,0,"

        ' The three file entries hold a folder in the first position and a file name in the
        ' second, where the field entries hold the placeholder and label.
        mXml画面定義.Xml読込ファイル = "c:\Mate\READ_FILE,TANA.CSV,0000,000,00000,000,0000,0000,0000,"
        mXml画面定義.Xml正常ファイル = "c:\Mate\READ_OK_FILE,OK_棚卸File,0030,000,00000,000,0000,0000,0000,"
        mXml画面定義.Xmlエラーファイル = "c:\Mate\READ_NG_FILE,NG_棚卸File,0000,000,00000,000,0000,0000,0000,"

        ' Split on commas, this gives the report column captions, which are passed together to
        ' sub帳票ヘッダー項目定義変換処理.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,ライン,処理日,店舗,仕入先,伝票番号,行,商品,エラータイプ,エラー内容 (Nu)=NULL(N)=Numeric(Z)=Zero(B)=Byte(??)=MFCheck,,,,,,,,,,,,,,,,,,,,,,,,,,"

        mXml画面定義.Xmlプリンター = ""


        Dim swXml画面定義 As StreamWriter
        ' False overwrites rather than appends; Shift_JIS matches the encoding used when the file
        ' is read back.
        swXml画面定義 = New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(swXml画面定義, mXml画面定義)
        swXml画面定義.Close()

    End Sub

    ''' <summary>
    ''' Splits each definition string on commas and passes the parts to sub各項目定義変換処理 with a slot
    ''' index, so the index decides where each field lands. Slots 1, 5, 7, 9 and 29 to 37 are not
    ''' filled here. It also sets the title strings, the two header-line flags that FncFile_Check
    ''' subtracts, the printer name and, from mstrCommand, auto-run.
    ''' </summary>
    Public Sub subXml_to_項目Data()
        Dim strArryData() As String
        'カラム数のデフォルト設定
        gudt項目Data(0).intColam = 14
        'システム題名セット
        strArryData = Split(mXml画面定義.Xml名称, ",")
        ' Position 1 is the label; Trim drops the padding spaces at either end.
        gstrH0791QFATitle = Trim(strArryData(1))
        'ヘッダータイトル
        strArryData = Split(mXml画面定義.Xmlタイトル, ",")
        gHeaderTitle = Trim(strArryData(1))
        '種別行
        strArryData = Split(mXml画面定義.Xml種別, ",")
        ' Position 2 (Flag) must be numeric text, so "0001" becomes 1. Non-numeric text makes CInt
        ' throw, which on the Read path closes the form.
        gint1LineFlag = CInt(strArryData(2))
        gstr種別 = Trim(strArryData(1))
        'ヘッダー
        strArryData = Split(mXml画面定義.Xmlヘダー, ",")
        gint2LineFlag = CInt(strArryData(2))

        ' The title row is also converted at slot 0, after intColam for that slot was preset to 14
        ' above.
        strArryData = Split(mXml画面定義.Xmlタイトル, ",")
        sub各項目定義変換処理(strArryData, 0)

        ' Reset before the field rows are converted so a reload does not start from an earlier
        ' value.
        gintMax_SITZMcolam = 0
        strArryData = Split(mXml画面定義.Xml店舗, ",")
        sub各項目定義変換処理(strArryData, 2)

        strArryData = Split(mXml画面定義.Xml端末, ",")
        sub各項目定義変換処理(strArryData, 3)

        strArryData = Split(mXml画面定義.Xml伝票番号, ",")
        sub各項目定義変換処理(strArryData, 4)

        strArryData = Split(mXml画面定義.Xml区分, ",")
        sub各項目定義変換処理(strArryData, 6)

        strArryData = Split(mXml画面定義.Xml行番号, ",")
        sub各項目定義変換処理(strArryData, 8)

        strArryData = Split(mXml画面定義.Xml棚卸日付, ",")
        sub各項目定義変換処理(strArryData, 10)

        strArryData = Split(mXml画面定義.Xml棚卸時間, ",")
        sub各項目定義変換処理(strArryData, 11)

        strArryData = Split(mXml画面定義.Xml棚番号, ",")
        sub各項目定義変換処理(strArryData, 12)

        strArryData = Split(mXml画面定義.Xml担当者, ",")
        sub各項目定義変換処理(strArryData, 13)

        strArryData = Split(mXml画面定義.Xml仕入先, ",")
        sub各項目定義変換処理(strArryData, 14)

        strArryData = Split(mXml画面定義.Xmlメーカー, ",")
        sub各項目定義変換処理(strArryData, 15)

        strArryData = Split(mXml画面定義.Xml部門, ",")
        sub各項目定義変換処理(strArryData, 16)

        strArryData = Split(mXml画面定義.Xml商品, ",")
        sub各項目定義変換処理(strArryData, 17)

        strArryData = Split(mXml画面定義.Xml委託, ",")
        sub各項目定義変換処理(strArryData, 18)

        strArryData = Split(mXml画面定義.Xml税区分, ",")
        sub各項目定義変換処理(strArryData, 19)

        strArryData = Split(mXml画面定義.Xml数量, ",")
        sub各項目定義変換処理(strArryData, 20)

        strArryData = Split(mXml画面定義.Xml原価, ",")
        sub各項目定義変換処理(strArryData, 21)

        strArryData = Split(mXml画面定義.Xml原価S, ",")
        sub各項目定義変換処理(strArryData, 22)

        strArryData = Split(mXml画面定義.Xml売価, ",")
        sub各項目定義変換処理(strArryData, 23)

        strArryData = Split(mXml画面定義.Xml売価S, ",")
        sub各項目定義変換処理(strArryData, 24)

        strArryData = Split(mXml画面定義.Xml原価合計, ",")
        sub各項目定義変換処理(strArryData, 25)

        strArryData = Split(mXml画面定義.Xml原価合計S, ",")
        sub各項目定義変換処理(strArryData, 26)

        strArryData = Split(mXml画面定義.Xml売価合計, ",")
        sub各項目定義変換処理(strArryData, 27)

        strArryData = Split(mXml画面定義.Xml売価合計S, ",")
        sub各項目定義変換処理(strArryData, 28)

        strArryData = Split(mXml画面定義.Xml品番, ",")
        sub各項目定義変換処理(strArryData, 38)

        strArryData = Split(mXml画面定義.Xmlカラー, ",")
        sub各項目定義変換処理(strArryData, 39)

        strArryData = Split(mXml画面定義.Xmlサイズ, ",")
        sub各項目定義変換処理(strArryData, 40)

        strArryData = Split(mXml画面定義.Xml季節, ",")
        sub各項目定義変換処理(strArryData, 41)

        strArryData = Split(mXml画面定義.Xmlカラー名称, ",")
        sub各項目定義変換処理(strArryData, 42)

        strArryData = Split(mXml画面定義.Xmlサイズ名称, ",")
        sub各項目定義変換処理(strArryData, 43)

        ' Slots 201 to 203 keep the input, OK and error file definitions apart from the field
        ' slots.
        strArryData = Split(mXml画面定義.Xml読込ファイル, ",")
        sub各項目定義変換処理(strArryData, 201)

        strArryData = Split(mXml画面定義.Xml正常ファイル, ",")
        sub各項目定義変換処理(strArryData, 202)

        strArryData = Split(mXml画面定義.Xmlエラーファイル, ",")
        sub各項目定義変換処理(strArryData, 203)

        strArryData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        sub帳票ヘッダー項目定義変換処理(strArryData, 0)

        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' mstrCommand is split the same way, and element 1 of the result decides auto-run.
        strArryData = Split(mstrCommand, ",")
        subＣｏｍｍａｎｄ項目定義変換処理(strArryData)

        ' Only the value "1" turns auto-run on, and nothing here turns it off again. With it on,
        ' FncFile_Check logs problems without showing message boxes.
        If gudtCommandData(1).mstrCommand = "1" Then
            gblnAutoRun = True
        End If
    End Sub

End Class
