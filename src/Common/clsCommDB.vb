Imports System.IO
Imports System.Xml.Serialization
Imports Npgsql

Namespace clsCommDB

    ''' <summary>初期設定ファイル (INI フォルダ) の内容。</summary>
    Public Structure 初期設定Data
        Dim Xml会社, Xml店舗, Xml名称, Xml端末, Xml端末名称, Xml担当者, Xml複数起動, Xmlオラクル As String
        Dim XmlCSV_READ_PATH, XmlCSV_READ_PATHLast, XmlCSV_READ_Last As String
        Dim XmlCSV_WRITE_PATH, XmlCSV_WRITE_PATHLast, XmlCSV_WRITE_Last As String
        Dim XmlEXCEL_PATH, XmlPDF_PATH, XmlLOG_PATH, XmlLOG As String
        Dim Xml端末Level, Xml担当Level, XmlメンテMode, Xml実行チェック, XmlSuperPassWord, XmlPrintNo As String
        Dim Xml検索, Xml処理店舗, Xmlプリンター, Xml週開始曜日, Xml履歴実行, Xml下代表示, XmlTotalPage As String
    End Structure

    ''' <summary>共通サービス: 設定、データベース、メッセージ、ログ、ファイル選択と書出し。</summary>
    Public Class clsCommDB

        ''' <summary>
        ''' Appended straight onto mstrPATH with no separator added, so mstrPATH must not end in a
        ''' backslash; pfc共通開始 reads this same path and psb共通終了 rewrites it.
        ''' </summary>
        Public Const INI_FILE As String = "\INI\MATE_INI.xml"

        ''' <summary>
        ''' Application base folder; it prefixes INI_FILE and anchors every relative path resolved
        ''' by fncPath, so it must be set before any other member is used.
        ''' </summary>
        Public mstrPATH As String
        Public Xml初期設定 As 初期設定Data
        Public gintSYS_TYPE As Integer
        Public mstrSYSTEM_DIR As String
        ''' <summary>
        ''' Opened by pfcDBOpen and then used by fncScalar and FncGET_MSG, which need it to be open.
        ''' </summary>
        Public mcnnMate As NpgsqlConnection

        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer
        Public mintTnatzSEQ_999 As Integer
        Public mintTnatzSEQ_888 As Integer
        ''' <summary>
        ''' Holds the text found by FncGET_MSG, or an empty string after a lookup that found
        ''' nothing.
        ''' </summary>
        Public mstrMsg_1 As String

        Public mstrCSV_Read_Title, mstrCSV_Read_Path, mstrCSV_Read_File_Name, mstrCSV_Read_Name As String
        Public mintCSV_Read_Status As Integer
        Public mstrCSV_Write_Title, mstrCSV_Write_Path, mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter, mstrCSV_Write_Filter_Chk, mstrCSV_Write_File_Name As String
        Public mintCSV_Write_Status As Integer

        Private ReadOnly mobjSerializer As New XmlSerializer(GetType(初期設定Data))
        ''' <summary>
        ''' Shift_JIS is used for the settings XML, the log file and every CSV line written, so all
        ''' of them share one encoding.
        ''' </summary>
        Private ReadOnly mencSJIS As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")

        '---------------------------------------------------------------- 設定
        Public Function pfc共通開始() As Boolean
            ' Any failure, such as a missing file or XML that does not fit 初期設定Data, returns False
            ' and leaves Xml初期設定 as it was.
            Try
                Using sr As New StreamReader(mstrPATH & INI_FILE, mencSJIS)
                    Xml初期設定 = CType(mobjSerializer.Deserialize(sr), 初期設定Data)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub psb共通終了()
            ' Overwrites the whole file (append is False) with the current Xml初期設定; unlike the
            ' load there is no Try, so a write error reaches the caller.
            Using sw As New StreamWriter(mstrPATH & INI_FILE, False, mencSJIS)
                mobjSerializer.Serialize(sw, Xml初期設定)
            End Using
        End Sub

        '---------------------------------------------------------------- データベース
        Public Function pfcDBOpen() As Boolean
            Try
                ' The connection string comes from the Xmlオラクル setting, so pfc共通開始 must have
                ' succeeded first; a failure is logged under the id DBOPEN.
                mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                psbログ出力ERR_LOG("DBOPEN", ex.Message)
                Return False
            End Try
        End Function

        Private Function fncScalar(ByVal strSQL As String) As Object
            ' Runs on mcnnMate with no transaction or parameters, so the SQL text is executed
            ' exactly as passed.
            Using cmd As New NpgsqlCommand(strSQL, mcnnMate)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Sub pfcGetSysdate()
            ' Date and time come from two separate queries; to_char yields digit strings, so a
            ' time of 09:30:05 arrives as "093005" and is stored as 93005 with the leading zero
            ' gone.
            mintSYSDATE = CInt(fncScalar("SELECT to_char(now(), 'YYYYMMDD')"))
            mintSYSDATE_Time = CInt(fncScalar("SELECT to_char(now(), 'HH24MISS')"))
        End Sub

        Public Sub pfcGetTnatzSEQ_999()
            ' nextval returns a bigint; CInt throws OverflowException once the sequence passes the
            ' Integer range.
            mintTnatzSEQ_999 = CInt(fncScalar("SELECT nextval('tnatz_seq_999')"))
        End Sub

        Public Sub pfcGetTnatzSEQ_888()
            mintTnatzSEQ_888 = CInt(fncScalar("SELECT nextval('tnatz_seq_888')"))
        End Sub

        '---------------------------------------------------------------- メッセージ
        Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
            mstrMsg_1 = ""
            ' ExecuteScalar reads only the first column of the first row, so with ORDER BY no only
            ' the lowest-numbered message in the range is kept; no rows gives Nothing and the
            ' False return.
            Using cmd As New NpgsqlCommand("SELECT msg FROM msgmf WHERE no BETWEEN @f AND @t ORDER BY no", mcnnMate)
                cmd.Parameters.AddWithValue("f", intFrom)
                cmd.Parameters.AddWithValue("t", intTo)
                Dim objMsg As Object = cmd.ExecuteScalar()
                If objMsg Is Nothing Then Return False
                mstrMsg_1 = CStr(objMsg)
            End Using
            Return True
        End Function

        '---------------------------------------------------------------- ログ
        Public Function fncPath(ByVal strPath As String) As String
            ' Rooted paths pass through; others are combined with mstrPATH, so "LOG" under a base
            ' of C:\APL becomes C:\APL\LOG, and an empty string yields mstrPATH itself.
            If Path.IsPathRooted(strPath) Then Return strPath
            Return Path.Combine(mstrPATH, strPath)
        End Function

        Public Sub psbログ出力(ByVal strText As String)
            ' Logging is off only for the exact value "0"; any other value, including an unset
            ' one, writes.
            If Xml初期設定.XmlLOG = "0" Then Exit Sub
            ' Appending an empty string turns an unset path into "", which fncPath maps to
            ' mstrPATH instead of handing Nothing to Path.Combine.
            Dim strDir As String = fncPath(Xml初期設定.XmlLOG_PATH & "")
            Directory.CreateDirectory(strDir)
            ' One file per day named yyyyMMdd.log; each line is a timestamp, a comma and the text,
            ' and the file is opened and closed on every call.
            File.AppendAllText(Path.Combine(strDir, Format(Now, "yyyyMMdd") & ".log"),
                               Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strText & vbCrLf, mencSJIS)
        End Sub

        Public Sub psbログ出力ERR_LOG(ByVal strPGMID As String, ByVal strText As String, Optional ByVal objEx As Object = Nothing)
            ' Lines read ERR,<program id>,<text> and, when an exception object is given, its
            ' ToString after another comma.
            psbログ出力("ERR," & strPGMID & "," & strText & If(objEx Is Nothing, "", "," & objEx.ToString()))
        End Sub

        '---------------------------------------------------------------- ファイル
        ''' <summary>0:選択 1:ファイルなし 2:処理対象のファイル名でない 3:中止</summary>
        Public Sub pfcCSV_READ_Main()
            Using dlg As New OpenFileDialog
                dlg.Title = mstrCSV_Read_Title
                dlg.InitialDirectory = fncPath(mstrCSV_Read_Path & "")
                dlg.Filter = "CSVファイル(" & mstrCSV_Read_Name & ")|" & mstrCSV_Read_Name
                ' Existence is checked below instead, so a typed name that does not exist gives
                ' status 1 rather than a dialog warning.
                dlg.CheckFileExists = False
                If dlg.ShowDialog() <> DialogResult.OK Then
                    mintCSV_Read_Status = 3
                ElseIf Not File.Exists(dlg.FileName) Then
                    mintCSV_Read_Status = 1
                ElseIf Not UCase(Path.GetFileName(dlg.FileName)) Like UCase(mstrCSV_Read_Name) Then
                    mintCSV_Read_Status = 2
                Else
                    mintCSV_Read_Status = 0
                    mstrCSV_Read_File_Name = dlg.FileName
                End If
            End Using
        End Sub

        ''' <summary>0:選択 1:選択なし 2:拡張子違い</summary>
        Public Sub pfcCSV_Write_Main()
            Using dlg As New SaveFileDialog
                dlg.Title = mstrCSV_Write_Title
                dlg.InitialDirectory = fncPath(mstrCSV_Write_Path & "")
                dlg.FileName = mstrCSV_Write_Name
                dlg.Filter = mstrCSV_Write_Filter
                ' Cancel and an empty name both give status 1.
                If dlg.ShowDialog() <> DialogResult.OK OrElse dlg.FileName = "" Then
                    mintCSV_Write_Status = 1
                ElseIf UCase(Path.GetExtension(dlg.FileName)) <> UCase(mstrCSV_Write_Filter_Chk) Then
                    mintCSV_Write_Status = 2
                Else
                    mintCSV_Write_Status = 0
                    mstrCSV_Write_File_Name = dlg.FileName
                    ' Remembering the chosen folder makes the next call open the dialog there.
                    mstrCSV_Write_Path = Path.GetDirectoryName(dlg.FileName)
                End If
            End Using
        End Sub

        ''' <summary>mstrCSV_Write_File_Name へ 1 行 (Shift_JIS) 書く。</summary>
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strLine As String) As Boolean
            Try
                ' Creates the target folder if needed; GetFullPath resolves a relative name
                ' against the current directory.
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(mstrCSV_Write_File_Name)))
                ' blnAppend False truncates the file, so an export writes its first line with
                ' False and later lines with True; the file is opened and closed for every line.
                Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, mencSJIS)
                    sw.WriteLine(strLine)
                End Using
                Return True
            Catch ex As Exception
                ' Failures are logged under the caller's program id and reported as False; nothing
                ' is thrown.
                psbログ出力ERR_LOG(strPGMID, ex.Message)
                Return False
            End Try
        End Function

    End Class

End Namespace
