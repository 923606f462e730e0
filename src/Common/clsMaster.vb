Imports Npgsql

''' <summary>マスタクラスの共通部分: 接続、共通オブジェクト、会社。</summary>
Public MustInherit Class clsMasterBase
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As clsCommDB.clsCommDB
    Public mintKAISYA As Integer

    ''' <summary>パラメータ付き SELECT の結果。名前は @p0, @p1 … の順。</summary>
    Protected Function fncSelect(ByVal strSQL As String, ByVal ParamArray objParam() As Object) As DataTable
        Dim dtb As New DataTable
        Using cmd As New NpgsqlCommand(strSQL, mcnnMate)
            ' Parameters are bound by position as p0, p1 …, so the SQL must use @p0, @p1 in the
            ' same order as the arguments; with no arguments none are added.
            For intI As Integer = 0 To objParam.Length - 1
                cmd.Parameters.AddWithValue("p" & intI, objParam(intI))
            Next
            Using dap As New NpgsqlDataAdapter(cmd)
                ' Fill loads every row returned; an empty result gives a table with columns but no
                ' rows.
                dap.Fill(dtb)
            End Using
        End Using
        Return dtb
    End Function

    ''' <summary>会社のキー列を dtb (画面側でキー列だけ持つ表) へ読む。</summary>
    Protected Sub subIndex_Get(ByVal dtb As DataTable, ByVal strSQL As String)
        ' The table is emptied first, so a query that throws leaves it empty rather than holding
        ' the previous keys.
        dtb.Clear()
        For Each drw As DataRow In fncSelect(strSQL, mintKAISYA).Rows
            ' Rows.Add with an object array fills columns by position, so dtb must already have as
            ' many columns as the SELECT returns, in the same order.
            dtb.Rows.Add(drw.ItemArray)
        Next
    End Sub

    ''' <summary>1 行目の列を構造体の同名フィールド (型接頭辞 mint/mlng/mdec/mstr を除く) へ写す。</summary>
    Protected Shared Function fncRow_To(Of T As Structure)(ByVal dtb As DataTable, ByRef udt As T) As Boolean
        ' Zero rows returns False and leaves udt untouched; when there are several rows only the
        ' first is used.
        If dtb.Rows.Count = 0 Then Return False
        Dim objBox As ValueType = udt   ' ValueType, not Object: VB would copy an Object-typed box before SetValue
        For Each fld As Reflection.FieldInfo In GetType(T).GetFields()
            ' Every field name is assumed to carry a four-character prefix: mintSOUGAKU maps to
            ' column sougaku and mdecVALUE1 to value1.
            Dim strCol As String = fld.Name.Substring(4).ToLower()
            ' Columns missing from the result, and NULL values, leave the field as it was, so key
            ' fields set by the caller survive a SELECT that does not return them.
            If dtb.Columns.Contains(strCol) AndAlso Not IsDBNull(dtb.Rows(0)(strCol)) Then
                ' Convert.ChangeType turns the database value into the field's own type, for
                ' example a numeric column into Decimal.
                fld.SetValue(objBox, Convert.ChangeType(dtb.Rows(0)(strCol), fld.FieldType))
            End If
        Next
        ' Unboxing copies the changed box back into the caller's variable; without this line every
        ' SetValue would be lost.
        udt = CType(CType(objBox, Object), T)
        Return True
    End Function
End Class

Public Class clsTenpo
    Inherits clsMasterBase
    Public Sub fncSQL_DataTable_Index_Get(ByVal dtb As DataTable)
        ' The index tables for tenpo, maker, class, siire, tanto and bumon take one cd column;
        ' hinban and sname return two key columns, so their tables need two.
        subIndex_Get(dtb, "SELECT cd FROM tenpo WHERE kaisya = @p0")
    End Sub
End Class

Public Class clsMaker
    Inherits clsMasterBase
    Public Sub fncSQL_DataTable_Index_Get(ByVal dtb As DataTable)
        subIndex_Get(dtb, "SELECT cd FROM maker WHERE kaisya = @p0")
    End Sub
End Class

Public Class clsClass
    Inherits clsMasterBase
    Public Sub fncSQL_DataTable_Index_Get(ByVal dtb As DataTable)
        subIndex_Get(dtb, "SELECT cd FROM class WHERE kaisya = @p0")
    End Sub
End Class

Public Class clsHinban
    Inherits clsMasterBase
    Public Sub fncSQL_DataTable_Index_Get(ByVal dtb As DataTable)
        subIndex_Get(dtb, "SELECT maker, hinban FROM hinban WHERE kaisya = @p0")
    End Sub
End Class

Public Class clsSiire
    Inherits clsMasterBase
    Public Structure SIIREData
        Dim mintSOUGAKU As Integer
    End Structure
    Public mudtSIIRE(0) As SIIREData
    Public Sub fncSQL_DataTable_Index_Get(ByVal dtb As DataTable)
        subIndex_Get(dtb, "SELECT cd FROM siire WHERE kaisya = @p0")
    End Sub
End Class

Public Class clsTanto
    Inherits clsMasterBase
    Public mlngCD As Long
    Public mstrTANTO_Name As String
    Public mintPassWord As Integer
    Public mintLevel As Integer
    Public Sub fncSQL_DataTable_Index_Get(ByVal dtb As DataTable)
        subIndex_Get(dtb, "SELECT cd FROM tanto WHERE kaisya = @p0")
    End Sub
    Public Function fncTANTO_Check() As Boolean
        ' mintKAISYA and mlngCD must be set before the call; the first matching row fills the
        ' name, password and level.
        Dim dtb As DataTable = fncSelect("SELECT name, password, level FROM tanto WHERE kaisya = @p0 AND cd = @p1", mintKAISYA, mlngCD)
        ' No match returns False and leaves the three fields holding whatever an earlier call put
        ' there.
        If dtb.Rows.Count = 0 Then Return False
        mstrTANTO_Name = CStr(dtb.Rows(0)("name"))
        mintPassWord = CInt(dtb.Rows(0)("password"))
        mintLevel = CInt(dtb.Rows(0)("level"))
        Return True
    End Function
End Class

Public Class clsSname
    Inherits clsMasterBase
    Public Structure SNAMEData
        Dim mintKAISYA As Integer
        Dim mintMAIN As Integer
        Dim mlngSUB As Long
        Dim mdecVALUE1 As Decimal
    End Structure
    Public mudtSNAME(0) As SNAMEData
    Public Sub fncSQL_DataTable_Index_Get(ByVal dtb As DataTable)
        subIndex_Get(dtb, "SELECT main, sub FROM sname WHERE kaisya = @p0")
    End Sub
    Public Function fncその他名_get() As Boolean
        ' Key fields are read from mudtSNAME(0) and the row is written back into the same element;
        ' only value1 is selected, so only mdecVALUE1 can change.
        With mudtSNAME(0)
            Return fncRow_To(fncSelect("SELECT value1 FROM sname WHERE kaisya = @p0 AND main = @p1 AND sub = @p2",
                                       .mintKAISYA, .mintMAIN, .mlngSUB), mudtSNAME(0))
        End With
    End Function
End Class

Public Class clsSystm
    Inherits clsMasterBase
    Public Structure SYSTMData
        Dim mintKAISYA As Integer
        Dim mintHASU As Integer
        Dim mintTADENGYO As Integer
    End Structure
    Public mudtSYSTM(0) As SYSTMData
    Public Sub subシステム_Clear_All()
        ' ReDim without Preserve resets the single element to defaults, clearing mintKAISYA too,
        ' so the key must be set again before fncシステム_get.
        ReDim mudtSYSTM(0)
    End Sub
    Public Function fncシステム_get() As Boolean
        ' hasu and tadengyo map to mintHASU and mintTADENGYO; no row returns False.
        Return fncRow_To(fncSelect("SELECT hasu, tadengyo FROM systm WHERE kaisya = @p0", mudtSYSTM(0).mintKAISYA), mudtSYSTM(0))
    End Function
End Class

Public Class clsBumon
    Inherits clsMasterBase
    Public Structure BUMONData
        Dim mintKAISYA As Integer
        Dim mintCD As Integer
        Dim mintTAXNO As Integer
        Dim mintSIRTAX As Integer
    End Structure
    Public mudtBUMON(0) As BUMONData
    Public Sub fncSQL_DataTable_Index_Get(ByVal dtb As DataTable)
        subIndex_Get(dtb, "SELECT cd FROM bumon WHERE kaisya = @p0")
    End Sub
    Public Sub sub部門_Clear_All()
        ' Same reset as the other masters: mintKAISYA and mintCD go back to zero along with the
        ' tax fields.
        ReDim mudtBUMON(0)
    End Sub
    Public Function fnc部門_get() As Boolean
        With mudtBUMON(0)
            ' Looks up by the company and department code held in mudtBUMON(0); the tax fields
            ' change only when the row exists and their values are not NULL.
            Return fncRow_To(fncSelect("SELECT taxno, sirtax FROM bumon WHERE kaisya = @p0 AND cd = @p1", .mintKAISYA, .mintCD), mudtBUMON(0))
        End With
    End Function
End Class

Public Class clsSyohn
    Inherits clsMasterBase
    Public Structure SYOHNData
        Dim mintKAISYA As Integer
        Dim mintTENPO As Integer
        Dim mlngCD As Long
        Dim mintSIIRE As Integer
        Dim mlngTANTO As Long
        Dim mintMAKER As Integer
        Dim mintBUMON As Integer
        Dim mintITAK As Integer
        Dim mstrHINBAN As String
        Dim mintCOLONO As Integer
        Dim mintSIZENO As Integer
        Dim mintKISETU As Integer
        Dim mstrCOLOR As String
        Dim mstrSSIZE As String
        Dim mintURITAX As Integer
        Dim mdecDKIN As Decimal
        Dim mdecDKINS As Decimal
        Dim mdecUKIN As Decimal
        Dim mdecUKINS As Decimal
    End Structure
    Public mudtSYOHN(0) As SYOHNData
    Public mintSyohnTenpoLock As Integer
    Public mbln有効(80) As Boolean
    Public Sub sub商品_Clear_All()
        ReDim mudtSYOHN(0)
    End Sub
    Public Function fnc商品_get() As Boolean
        With mudtSYOHN(0)
            ' SELECT * fills every field whose name minus its prefix matches a column, including
            ' kaisya, tenpo and cd, which come back equal to the keys; columns with no matching
            ' field are ignored.
            Return fncRow_To(fncSelect("SELECT * FROM syohn WHERE kaisya = @p0 AND tenpo = @p1 AND cd = @p2",
                                       .mintKAISYA, .mintTENPO, .mlngCD), mudtSYOHN(0))
        End With
    End Function
End Class

Public Class clsTaxMF
    Inherits clsMasterBase
    Public mintCD As Integer
    Public mintZDATE As Integer
    Public mdecRITU1 As Decimal
    Public mdecRITU2 As Decimal
    Public Function fncTAXMF_Check() As Boolean
        ' Keyed on mintKAISYA and mintCD set beforehand; no match returns False and keeps the
        ' previous date and rate fields.
        Dim dtb As DataTable = fncSelect("SELECT zdate, ritu1, ritu2 FROM taxmf WHERE kaisya = @p0 AND cd = @p1", mintKAISYA, mintCD)
        If dtb.Rows.Count = 0 Then Return False
        mintZDATE = CInt(dtb.Rows(0)("zdate"))
        mdecRITU1 = CDec(dtb.Rows(0)("ritu1"))
        mdecRITU2 = CDec(dtb.Rows(0)("ritu2"))
        Return True
    End Function
End Class

''' <summary>棚卸トラン (TNATZ) の接続の受け皿。</summary>
Public Class clsTNATZ
    Inherits clsMasterBase
End Class

''' <summary>消費税計算: 税抜 (mdecTAXOutData) ⇄ 税込 (mdecTAXInData)。</summary>
Public Class cls共通TAX
    Public mintInKeta As Integer        '小数桁
    Public mintInType As Integer        '端数 0:切捨て 1:四捨五入 2:切上げ (SYSTM.HASU)
    Public mintTAX As Integer           '税率 %
    Public mdecTAXOutData As Decimal
    Public mdecTAXInData As Decimal

    Public Sub subTAXIN()
        ' Decimal arithmetic throughout; with a rate of 10, 1000 becomes 1000 × 110 / 100 = 1100
        ' before rounding.
        mdecTAXInData = fnc端数(mdecTAXOutData * (100 + mintTAX) / 100)
    End Sub

    Public Sub subTAXOut()
        ' With a rate of 10, 1000 gives 909.0909…; with no decimals this ends as 909 for
        ' truncation and half-up, and 910 for ceiling.
        mdecTAXOutData = fnc端数(mdecTAXInData * 100 / (100 + mintTAX))
    End Sub

    Private Function fnc端数(ByVal decData As Decimal) As Decimal
        ' Scale factor: 0 decimals gives 1 and 2 gives 100, so 909.0909 truncated at 2 decimals is
        ' 90909 / 100 = 909.09.
        Dim decKeta As Decimal = CDec(10 ^ mintInKeta)
        Select Case mintInType
            Case 1
                ' AwayFromZero sends .5 away from zero, where the default banker's rounding would
                ' go to the even digit.
                Return Math.Round(decData, mintInKeta, MidpointRounding.AwayFromZero)
            Case 2
                ' Ceiling moves toward positive infinity, so in this mode a negative amount is
                ' moved toward zero.
                Return Math.Ceiling(decData * decKeta) / decKeta
            Case Else
                ' Any type other than 1 or 2, including 0, truncates toward zero.
                Return Math.Truncate(decData * decKeta) / decKeta
        End Select
    End Function
End Class
