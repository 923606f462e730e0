Imports Npgsql

''' <summary>
''' 棚卸トラン書込用の列配列。各配列フィールド名から型接頭辞 (mint/mlng/mdec/mstr) を除いた名前が TNATZ の列名。
''' </summary>
Public Class clsTNAT配列
    Inherits clsMasterBase

    ''' <summary>
    ''' Every insert joins this transaction; a failed insert rolls it back here, while committing is
    ''' left to the caller.
    ''' </summary>
    Public mtrnOracle As NpgsqlTransaction
    ''' <summary>
    ''' Number of rows to write: indices 0 to gintMax − 1 are inserted, so it must not exceed the
    ''' array length set by SubTNATZ_配列_ReDim.
    ''' </summary>
    Public gintMax As Integer

    ''' <summary>
    ''' Shadows hides the base class's scalar mintKAISYA; the base field is not an array, so fnc配列
    ''' skips it and only this array becomes a column.
    ''' </summary>
    Public Shadows mintKAISYA() As Integer
    Public mintTENPO(), mintHTNO(), mintDENP(), mintSEQ(), mintKUBN(), mintMKUBN() As Integer
    Public mintGYO(), mintBGYO(), mintSDATE(), mintSTIME(), mintTANA() As Integer
    Public mlngTANTO() As Long
    Public mintSIIRE(), mintMAKER(), mintBUMON() As Integer
    Public mlngJAN() As Long
    Public mintITAK(), mintTAXKUBN() As Integer
    Public mdecKOSU(), mdecDKIN(), mdecDKINS(), mdecUKIN(), mdecUKINS(), mdecDKEI(), mdecDKEIS(), mdecUKEI(), mdecUKEIS() As Decimal
    Public mintSKUBN(), mintTNAERR(), mintSETDATE(), mintHENDATE(), mintDELDATE(), mintKOSDATE(), mintKOSTIME(), mintTNMTNO() As Integer
    Public mstrPGMID(), mstrHINBAN() As String
    Public mintCOLONO(), mintSIZENO(), mintKISETU() As Integer
    Public mstrCOLOR(), mstrSSIZE() As String
    Public mintCLASS(), mintHINBAN_N(), mintCOLOR_N(), mintPR_SEQ(), mintPR_MODE(), mintPR_TYPE() As Integer

    Private Function fnc配列() As IEnumerable(Of Reflection.FieldInfo)
        ' Every public array field, inherited ones included, is treated as a column, so adding an
        ' array field here adds a column to every TNATZ insert; field order does not matter
        ' because names and values are paired by name.
        Return Me.GetType().GetFields().Where(Function(f) f.FieldType.IsArray)
    End Function

    Public Sub SubTNATZ_配列_Clear()
        For Each fld In fnc配列()
            fld.SetValue(Me, Nothing)
        Next
        gintMax = 0
    End Sub

    Public Sub SubTNATZ_配列_ReDim(ByVal intMax As Integer)
        For Each fld In fnc配列()
            ' Each array gets intMax + 1 elements, indices 0 to intMax, and loses its old
            ' contents; gintMax is not changed here.
            fld.SetValue(Me, Array.CreateInstance(fld.FieldType.GetElementType(), intMax + 1))
        Next
    End Sub

    ''' <summary>gintMax 行を TNATZ へ。失敗時はトランザクションを取り消す。</summary>
    Public Function FncTNATZ_Insert配列() As Boolean
        Return fncInsert("tnatz", fnc配列().ToArray(), Function(i) True)
    End Function

    ''' <summary>棚卸リスト履歴 TNAPR: リスト SEQ (PR_SEQ) ごとに先頭行を 1 件。</summary>
    Public Function FncTNAPR_Insert配列() As Boolean
        Dim strCol() As String = {"KAISYA", "PR_SEQ", "TENPO", "DENP", "SEQ", "KUBN", "SDATE", "PR_MODE", "PR_TYPE", "SETDATE", "KOSDATE", "KOSTIME", "TNMTNO", "PGMID"}
        ' Only rows whose PR_SEQ differs from the row before are written: PR_SEQ 5, 5, 6, 6
        ' inserts rows 0 and 2, so rows must be grouped by PR_SEQ.
        Return fncInsert("tnapr", fnc配列().Where(Function(f) strCol.Contains(f.Name.Substring(4))).ToArray(),
                         Function(i) i = 0 OrElse mintPR_SEQ(i) <> mintPR_SEQ(i - 1))
    End Function

    Private Function fncInsert(ByVal strTable As String, ByVal fldCol() As Reflection.FieldInfo, ByVal fncTarget As Func(Of Integer, Boolean)) As Boolean
        Dim strNames As String = String.Join(", ", fldCol.Select(Function(f) f.Name.Substring(4)))
        Dim strValues As String = String.Join(", ", fldCol.Select(Function(f) "@" & f.Name.Substring(4)))
        Try
            ' Column and parameter names are the field names minus their four-character prefix, so
            ' the SQL text is built once and only the parameter values change per row.
            Using cmd As New NpgsqlCommand("INSERT INTO " & strTable & " (" & strNames & ") VALUES (" & strValues & ")", mcnnMate, mtrnOracle)
                For intI As Integer = 0 To gintMax - 1
                    If fncTarget(intI) Then
                        cmd.Parameters.Clear()
                        For Each fld In fldCol
                            cmd.Parameters.AddWithValue(fld.Name.Substring(4), CType(fld.GetValue(Me), Array).GetValue(intI))
                        Next
                        cmd.ExecuteNonQuery()
                    End If
                Next
            End Using
            Return True
        Catch ex As Exception
            mobjcommDB.psbログ出力ERR_LOG(gstrPGMID, strTable & " " & ex.Message)
            ' Any exception, including an index beyond an array's end, rolls back the whole
            ' transaction, so rows inserted earlier in it, by this call or others, are undone too.
            mtrnOracle.Rollback()
            Return False
        End Try
    End Function

End Class
