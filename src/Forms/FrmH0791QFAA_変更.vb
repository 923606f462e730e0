''' <summary>
''' 画面定義の確認 (F9, gblnRead_only) と変更 (Shift+F9)。各定義をカンマで区切った欄で表示し、
''' 変更時は定義ファイルへ保存して実行中の定義にする (gblnSetFlag)。
''' </summary>
Public Class FrmH0791QFAA_変更
    Inherits Form

    ''' <summary>
    ''' The definition the grid shows and edits. In read-only mode Load replaces it with the main
    ''' form's live definition. Otherwise it is shown as it stands when Load runs.
    ''' </summary>
    Public mXml画面定義 As CsvTransferForm.XmlData = New CsvTransferForm.XmlData
    Public gblnRead_only As Boolean
    ''' <summary>
    ''' Load resets this to False on each showing, and only a completed save sets it to True.
    ''' </summary>
    Public gblnSetFlag As Boolean

    Friend WithEvents dgvDef As New DataGridView With {.AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}
    Friend WithEvents btnSave As New Button With {.Text = "保存", .Size = New Size(96, 28)}
    Private ReadOnly btnClose As New Button With {.Text = "閉じる", .Size = New Size(96, 28), .DialogResult = DialogResult.Cancel}
    ''' <summary>
    ''' The XmlData fields in reflection order. Load adds one row per field in this order, and save
    ''' looks fields up by row index, so row i always belongs to mfldDef(i).
    ''' </summary>
    Private ReadOnly mfldDef() As Reflection.FieldInfo = GetType(CsvTransferForm.XmlData).GetFields()
    Private mfrmMain As CsvTransferForm

    Public Sub New()
        Me.ClientSize = New Size(1000, 640)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.AddRange({dgvDef, btnSave, btnClose})
        Me.CancelButton = btnClose
    End Sub

    Private Sub Frm変更_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' First throws if no CsvTransferForm is open, so this dialog must be shown while the main
        ' form is open.
        mfrmMain = Application.OpenForms.OfType(Of CsvTransferForm)().First()
        If gblnRead_only Then mXml画面定義 = mfrmMain.mXml画面定義
        Me.Text = If(gblnRead_only, "定義確認", "定義変更")
        btnSave.Enabled = Not gblnRead_only
        dgvDef.ReadOnly = gblnRead_only
        gblnSetFlag = False

        ' Column headings are the comma-separated parts of the Xml名称 entry; any data column beyond
        ' its part count gets a blank heading.
        Dim strHead() As String = Split(mXml画面定義.Xml名称, ",")
        Dim objBox As Object = mXml画面定義
        ' The grid has as many data columns as the longest entry has parts. For example, entries
        ' of 10 and 8 parts give 10 data columns after the name column.
        Dim intCols As Integer = mfldDef.Max(Function(f) Split(CStr(f.GetValue(objBox)), ",").Length)
        dgvDef.Columns.Add("Entry", "定義")
        dgvDef.Columns(0).ReadOnly = True
        For intI As Integer = 0 To intCols - 1
            dgvDef.Columns.Add("C" & intI, If(intI < strHead.Length, strHead(intI).Trim, ""))
        Next
        For Each fld In mfldDef
            Dim strPart() As String = Split(CStr(fld.GetValue(objBox)), ",")
            ' The row has intCols + 1 slots: slot 0 holds the field name and the rest hold parts,
            ' so a shorter entry leaves its trailing cells empty.
            Dim objRow(intCols) As Object
            objRow(0) = fld.Name
            Array.Copy(strPart, 0, objRow, 1, strPart.Length)
            dgvDef.Rows.Add(objRow)
        Next
    End Sub

    Private Sub Frm変更_Layout(sender As Object, e As LayoutEventArgs) Handles Me.Layout
        dgvDef.SetBounds(8, 8, ClientSize.Width - 16, ClientSize.Height - 52)
        btnSave.Location = New Point(8, ClientSize.Height - 36)
        btnClose.Location = New Point(ClientSize.Width - 104, ClientSize.Height - 36)
    End Sub

    ''' <summary>欄をカンマで繋ぎ直して定義ファイル (Shift_JIS) へ書き、実行中の定義にする。</summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Commits a cell still being edited so its value is in the row before the cells are read.
        dgvDef.EndEdit()
        Dim objBox As ValueType = mXml画面定義     ' ValueType, not Object: VB would copy an Object-typed box before SetValue
        For Each drw As DataGridViewRow In dgvDef.Rows
            ' The part count comes from the field's current value, so each entry keeps its length
            ' and anything typed past it is ignored.
            Dim intLen As Integer = Split(CStr(mfldDef(drw.Index).GetValue(objBox)), ",").Length
            Dim strPart = Enumerable.Range(1, intLen).Select(Function(i) CStr(drw.Cells(i).Value))
            mfldDef(drw.Index).SetValue(objBox, String.Join(",", strPart))
        Next
        mXml画面定義 = CType(objBox, CsvTransferForm.XmlData)
        ' The file is overwritten before the main form adopts the definition, so if writing
        ' throws, the main form keeps its old definition.
        Using sw As New IO.StreamWriter(mfrmMain.mstrXml画面定義_File, False, mfrmMain.Shift_JIS)
            mfrmMain.serializer.Serialize(sw, mXml画面定義)
        End Using
        mfrmMain.mXml画面定義 = mXml画面定義
        ' Rebuilds the main form's item data from the definition it has just been given.
        mfrmMain.subXml_to_項目Data()
        gblnSetFlag = True
        Me.Close()
    End Sub
End Class
