' Declares the controls and form-level state of a Windows Forms form, along with an XML serializer
' and a Shift_JIS encoding held for later use. The constructor only calls InitializeComponent, and
' Dispose releases the designer's component container before the base form's cleanup.
Imports System.Xml.Serialization
Imports System.Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class CsvTransferForm
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtNG_File As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRead_File As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbnERROn As System.Windows.Forms.RadioButton
    Friend WithEvents rbnERROff As System.Windows.Forms.RadioButton
    Friend WithEvents lblヘッド As System.Windows.Forms.Label
    Friend WithEvents lbl種別 As System.Windows.Forms.Label
    Friend WithEvents lblNG_Co As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label

    '------------------------------------------------------------------------------------------
    '   モジュール変数宣言
    '------------------------------------------------------------------------------------------
    '***  機能  :  自モジュール内で定義する変数宣言を行う
    '-----------------------------------------------------------------------------
    Private mblnDBOpen As Boolean                                               'DB Open フラグ
    Private mstrCommand As String                                               'SQL文ワーク

    ''' <summary>
    ''' In VB the bound is the upper index, so this array has 25 flags, indexed 0 to 24.
    ''' </summary>
    Private Fkey(24) As Boolean                             '機能キー配列
    Private mblnChk_Cancel As Boolean
    Private mblnERR_On As Boolean

    Private mblnFButton_On As Boolean

    Private mconCONTROL As New Control
    Private mlbl処理区分 As New Label


    Private mintBumon As Integer
    Private mintHasu As Integer

    '   画面一覧
    Public mXml画面定義 As XmlData = New XmlData
    Public mstr画面定義_File As String = "\INI\H0791QFA_棚卸CSV取込.xml"
    Public mstrXml画面定義_File As String
    Public Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")        'Shift-JIS用

    ''' <summary>
    ''' Field initializers run before the constructor body, so each form instance builds this
    ''' serializer once and reuses it for every read or write of XmlData.
    ''' </summary>
    Public serializer As New XmlSerializer(GetType(XmlData))

    Public Sub New()
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is Nothing when no designer component needed a container. disposing is False
        ' on the finalizer path, where managed objects must not be touched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs in every case, so the base Form still releases its handle and child controls.
        MyBase.Dispose(disposing)
    End Sub

End Class
