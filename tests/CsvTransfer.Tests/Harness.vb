Imports System.Reflection
Imports System.Text
Imports Npgsql

''' <summary>
''' Runs the program's main form as its user would: a fresh settings file and column definition in
''' the test folder, shared objects made anew, and keys pressed through the form's own handlers.
''' Steps run on a timer against the topmost open window, so they can answer the program's dialogs.
''' </summary>
Friend Module Harness
    Public ReadOnly AppDir As String = Application.StartupPath
    Public ReadOnly WorkDir As String = Path.Combine(AppDir, "work")
    Public ReadOnly SJIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Private ReadOnly IniFile As String = AppDir & "/INI/MATE_INI.xml"
    Private ReadOnly DefFile As String = AppDir & "/INI/H0791QFA_棚卸CSV取込.xml"
    Private IniPristine As Byte()

    ''' <summary>Settings as shipped, no definition file, empty work folders, TNATZ/TNAPR emptied, shared objects new.</summary>
    Public Sub Reset()
        If IniPristine Is Nothing Then IniPristine = File.ReadAllBytes(IniFile)
        File.WriteAllBytes(IniFile, IniPristine)
        File.Delete(DefFile)
        If Directory.Exists(WorkDir) Then Directory.Delete(WorkDir, True)
        For Each strDir In {"READ", "OK", "NG"}
            Directory.CreateDirectory(Path.Combine(WorkDir, strDir))
        Next
        Sql("DELETE FROM tnatz; DELETE FROM tnapr")
        NewSharedObjects()
    End Sub

    ''' <summary>The shared objects made anew, as a fresh start of the program has them.</summary>
    Public Sub NewSharedObjects()
        For Each fld In GetType(modGlobal).GetFields(BindingFlags.Public Or BindingFlags.Static)
            If fld.IsLiteral OrElse fld.IsInitOnly Then Continue For
            If fld.FieldType.IsClass AndAlso Not fld.FieldType.IsArray AndAlso fld.FieldType IsNot GetType(String) AndAlso fld.FieldType.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                fld.SetValue(Nothing, Activator.CreateInstance(fld.FieldType))
            End If
        Next
        gblnAutoRun = False
        ReDim gudtCommandData(5)
        ReDim gudt項目Data(203)
    End Sub

    Public Sub SetStaff(ByVal strStaff As String)
        File.WriteAllText(IniFile, File.ReadAllText(IniFile, SJIS).Replace("<Xml担当者>00001<", "<Xml担当者>" & strStaff & "<"), SJIS)
    End Sub

    ''' <summary>Writes the first-run definition with the three files in the work folder, then applies edit.</summary>
    Public Sub WriteDefinition(Optional ByVal edit As Func(Of CsvTransferForm.XmlData, CsvTransferForm.XmlData) = Nothing)
        Dim frm As New CsvTransferForm
        frm.mstrXml画面定義_File = DefFile
        Call frm.GetType().GetMethod("subXML_NoFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
        Dim def As CsvTransferForm.XmlData = frm.mXml画面定義
        def.Xml読込ファイル = WorkDir & "/READ,TANA.CSV,0000,000,00000,000,0000,0000,0000,"
        def.Xml正常ファイル = WorkDir & "/OK,OK_棚卸File,0030,000,00000,000,0000,0000,0000,"
        def.Xmlエラーファイル = WorkDir & "/NG,NG_棚卸File,0000,000,00000,000,0000,0000,0000,"
        If edit IsNot Nothing Then def = edit(def)
        Using sw As New StreamWriter(DefFile, False, SJIS)
            frm.serializer.Serialize(sw, def)
        End Using
        frm.Dispose()
    End Sub

    Public Function Entry(ByVal strName As String, ByVal strFlag As String, ByVal strCol As String, ByVal strCheck As String,
                          ByVal strNum As String, ByVal strZero As String, ByVal strByte As String, ByVal strNull As String) As String
        Return String.Join(",", {"Dummy", strName, strFlag, strCol, strCheck, strNum, strZero, strByte, strNull, ""})
    End Function

    Public ReadOnly Property InputFile As String
        Get
            Return Path.Combine(WorkDir, "READ", "TANA.CSV")
        End Get
    End Property

    Public Sub WriteInput(ByVal ParamArray strLines() As String)
        File.WriteAllLines(InputFile, strLines)
    End Sub

    ''' <summary>A step: when isReady holds for the topmost window, act on it (posted, so a dialog it opens does not hold the timer).</summary>
    Public Function Stp(ByVal isReady As Func(Of Form, Boolean), ByVal act As Action(Of Form)) As Tuple(Of Func(Of Form, Boolean), Action(Of Form))
        Return Tuple.Create(isReady, act)
    End Function

    Public Function Main(ByVal f As Form) As Boolean
        Return TypeOf f Is CsvTransferForm
    End Function

    Public Function Dialog(Of T)(ByVal f As Form) As Boolean
        Return TypeOf f Is T
    End Function

    ''' <summary>A message box is up; its text is passed to the check.</summary>
    Public Function MsgStep(ByVal check As Action(Of String)) As Tuple(Of Func(Of Form, Boolean), Action(Of Form))
        Return Stp(Function(f) f.GetType().Name = "MessageBoxForm",
                   Sub(f)
                       check(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                       f.Close()
                   End Sub)
    End Function

    ''' <summary>Shows the form and runs the steps; the form stays open unless a step closes it.</summary>
    Public Sub Drive(ByVal frm As CsvTransferForm, ByVal ParamArray steps() As Tuple(Of Func(Of Form, Boolean), Action(Of Form)))
        Dim intStep As Integer = 0
        Dim errFirst As Exception = Nothing
        Dim tmr As New Timer With {.Interval = 150}
        AddHandler tmr.Tick, Sub()
                                 If intStep >= steps.Length OrElse Application.OpenForms.Count = 0 Then Exit Sub
                                 Dim top As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                 If Not steps(intStep).Item1(top) Then Exit Sub
                                 Dim act = steps(intStep).Item2
                                 intStep += 1
                                 top.BeginInvoke(Sub()
                                                     Try
                                                         act(top)
                                                     Catch ex As Exception
                                                         If errFirst Is Nothing Then errFirst = ex
                                                     End Try
                                                 End Sub)
                             End Sub
        tmr.Start()
        frm.Show()
        Dim dteLimit As Date = Now.AddSeconds(60)
        While (intStep < steps.Length OrElse Application.OpenForms.Count > 1) AndAlso Now < dteLimit AndAlso errFirst Is Nothing
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        For intI As Integer = 1 To 20
            Application.DoEvents()
        Next
        tmr.Stop()
        If errFirst IsNot Nothing Then Throw New Exception("step " & intStep & " failed", errFirst)
        Assert.That(intStep, Iz.EqualTo(steps.Length), "steps done (top window: " & If(Application.OpenForms.Count > 0, Application.OpenForms(Application.OpenForms.Count - 1).Text, "none") & ")")
    End Sub

    ''' <summary>A function key through the form's own key handler (Shift held: the Shift layer).</summary>
    Public Sub Press(ByVal frm As CsvTransferForm, ByVal key As Keys)
        Dim hdl = GetType(CsvTransferForm).GetMethod("FrmH0791QFA_KeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
        If (key And Keys.Shift) = Keys.Shift Then hdl.Invoke(frm, {frm, New KeyEventArgs(Keys.ShiftKey Or Keys.Shift)})
        hdl.Invoke(frm, {frm, New KeyEventArgs(key)})
        If (key And Keys.Shift) = Keys.Shift Then
            GetType(CsvTransferForm).GetMethod("FrmH0791QFA_KeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {frm, New KeyEventArgs(Keys.ShiftKey)})
        End If
    End Sub

    Public Function Sql(ByVal strSQL As String) As DataTable
        Dim dtb As New DataTable
        Using cnn As New NpgsqlConnection("Host=localhost;Port=55432;Database=mate;Username=mate;Password=mate")
            cnn.Open()
            Using dap As New NpgsqlDataAdapter(strSQL, cnn)
                dap.Fill(dtb)
            End Using
        End Using
        Return dtb
    End Function
End Module

Friend Module FileDialogs
    ''' <summary>The open or save dialog is up: type the path into its file-name box and confirm (Nothing: cancel).</summary>
    Public Function FileStep(ByVal strPath As String) As Tuple(Of Func(Of Form, Boolean), Action(Of Form))
        Return Stp(Function(f) f.GetType().Name = "DialogForm",
                   Sub(f)
                       Dim ctl = Flatten(f)
                       If strPath Is Nothing Then
                           ctl.OfType(Of Button)().First(Function(b) b.Text = "Cancel").PerformClick()
                           Exit Sub
                       End If
                       ctl.OfType(Of ComboBox)().Where(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("(*.")).First().Text = strPath
                       ctl.OfType(Of Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                   End Sub)
    End Function

    Private Function Flatten(ByVal ctl As Control) As List(Of Control)
        Dim lst As New List(Of Control) From {ctl}
        For Each chd As Control In ctl.Controls
            lst.AddRange(Flatten(chd))
        Next
        Return lst
    End Function
End Module
