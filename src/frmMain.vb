' Declares the state, native imports and disposal of the main window form, whose
' designer-generated partial class holds menu items, buttons, a tab page with a grid and text
' boxes for board name, file name, web URL and user agent. Field initializers run when an instance
' is constructed, before the constructor body calls InitializeComponent. That means the paths to
' the JSON list file and the INI settings file beside the executable, and an HTTP helper object,
' already exist from the start. Patrol and stop flags, a public board list and layout constants
' for two side-by-side panels are kept here as form-level state.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Devices
Imports Newtonsoft.Json

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base disposal run even if disposing the component container
        ' throws; the container is disposed only on an explicit Dispose (disposing True) and only
        ' when it was created.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers attach through Handles clauses; each control field stays Nothing
    ''' until assigned, and assigning a new object moves those handler hookups to it.
    ''' </summary>
    Friend WithEvents 起動時のツリーToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 展開するToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 展開しないToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents ハイライト色ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents btnBottom As Button
    Friend WithEvents btnTop As Button
    Friend WithEvents tbpg3 As TabPage
    Friend WithEvents dgvwWeb As DataGridView
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents txtBbsName As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents txtWebUrl As TextBox
    Friend WithEvents txtFileName As TextBox
    Friend WithEvents btnJsonUpd As Button
    Friend WithEvents Label8 As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents btnJsonAllin As Button
    Friend WithEvents txtWebUrls As TextBox
    Friend WithEvents btnJsonDel As Button
    Friend WithEvents txtUserAgent As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents btnPatrol As Button
    Friend WithEvents bbsName As DataGridViewTextBoxColumn
    Friend WithEvents fileName As DataGridViewTextBoxColumn
    Friend WithEvents numberOfPosts As DataGridViewTextBoxColumn
    Friend WithEvents numberOfPostsAdd As DataGridViewTextBoxColumn
    Friend WithEvents status As DataGridViewTextBoxColumn
    Friend WithEvents webUrl As DataGridViewTextBoxColumn
    Friend WithEvents LicenseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents registKey As ToolStripMenuItem


    Private _isPatrolWorking As Boolean = False   ' UIスレッドだけが書く

    Private gRegistKey As String
    Private dtCreate As Date

    Public LockFlg As Integer = 0
    Dim SetupScreenMsg As String      'セットアップ画面起動メッセージ
    Dim ExitMsg As String           'アプリ終了メッセージ
    Dim RegistrationMsg As String        '書庫名称登録メッセージ
    Dim DeletionMsg As String        '書庫名称削除メッセージ
    Dim DesktopSwitchoverMsg As String  'デスクトップ切替
    Dim ExpirationOfaTerm As String         '有効期限

    ''' <summary>
    ''' These are Public, so code outside the form can read and set them; gBBSList has no
    ''' initializer and stays Nothing until something assigns a list.
    ''' </summary>
    Public IsWorking As Boolean          ' 処理中
    Public gStopRequested As Boolean     ' 停止要求
    Public gBBSList As List(Of clsJson.bbsInfo)  ' グローバルリスト
    Public outDirFullPath As String       '保存するファイルの出力先 


    Dim sourcePath As String = String.Empty


    ' Panel1で確保する固定幅（設定・復元する）
    Private _panel1FixedWidth As Integer = -1           ' -1 は未設定
    ' 最大化→通常復帰で「左を再度広げる」必要があるとき True
    Private _needRelayoutAfterRestore As Boolean = False
    ' リサイズ後に一度だけレイアウト計算を行う
    Private _relayoutQueued As Boolean = False

    Private Const MARGIN_OUTER As Integer = 8     ' 外側の左右余白
    Private Const GAP_PANELS As Integer = 8       ' Panel1⇔Panel2間隔（等幅）
    Private Const GAP_BOTTOM As Integer = 8       ' 下マージン（固定）


    '↓最後尾まで行ったあと移動先に何もない？フワッと一瞬フリーズするのを回避
    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Private Shared Function SendMessage(
                            ByVal hWnd As IntPtr, ByVal Msg As Integer,
                            ByVal wParam As IntPtr, ByVal lParam As IntPtr) _
                               As IntPtr
    End Function

    '**************************************************************
    Const EM_SETSCROLLPOS As Integer = 1246
    Const WM_VSCROLL As Integer = 277
    Const SB_VERT As Integer = 1
    Const SB_THUMBPOSITION As Integer = 4

    'ディスプレイ番号
    Const SM_CXSCREEN As Integer = 0
    ''' <summary>
    ''' Index values for GetSystemMetrics: 0 and 1 return the primary display's width and height in
    ''' pixels.
    ''' </summary>
    Const SM_CYSCREEN As Integer = 1

    ' 左右パネルの最小幅（必要に応じて調整）
    Private Const MIN_PANEL1_W As Integer = 335   '左
    Private Const MIN_PANEL2_W As Integer = 1375   '右

    ' 再入防止（Moving/Moved の再代入ループを防ぐ）
    Private _clampingSplitter As Boolean = False


    ''' <summary>
    ''' SetLastError True keeps the Win32 error code so Marshal.GetLastWin32Error can read it right
    ''' after a failed call.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetSystemMetrics", SetLastError:=True)>
    Private Shared Function GetSystemMetrics(ByVal nIndex As Integer) As Integer
    End Function

    Dim strFolder As String        'ファイル対象のフォルダ名
    Dim strFileName As String      'ファイル対象のファイル名
    Dim stroFileName As String     'オリジナルのファイル名
    Dim strFileFullpath As String  'ファイル対象のフルパス


    Dim AutoSaveFlg As Integer

    'フォント関連
    Dim selectedFont As System.Drawing.Font
    Dim selectFontColor As System.Drawing.Color '発言テキスト
    Dim selectBackColor As System.Drawing.Color
    Dim wd As Integer
    Dim hd As Integer

    Dim gMovetoTrashFlg As Integer
    Dim folderHierarchyOffset As Integer = 0

    '起動時のツリー展開
    Dim gTreeVwExpFlg As Integer = 0

    'ハイライト色
    Dim gHighlightColor As Color = Color.Red

    ''' <summary>
    ''' VB runs field initializers in declaration order, so this name must stay above jsonFilePath,
    ''' which reads it; declared below, it would still be Nothing there and the joined path would
    ''' end in a bare backslash.
    ''' </summary>
    Dim gJsonFileName As String = "bbsInfo.json"

    Dim gOldBackColor As Color  'もとに戻す色

    Dim gEnabledTrueColor As Color = Color.FromArgb(255, 224, 192)
    Dim gEnabledFalseColor As Color = Color.FromArgb(224, 224, 224)

    ''' <summary>
    ''' One HTTP helper instance is created per form at construction and lives as long as the form.
    ''' </summary>
    Dim downloader As New cHttpCom()
    ''' <summary>
    ''' GetDirectoryName drops the file name and leaves no trailing separator, which is why each
    ''' path built from strPath adds a backslash.
    ''' </summary>
    Dim strPath As String = IO.Path.GetDirectoryName(Application.ExecutablePath)
    ''' <summary>
    ''' For an executable in folder D this yields D\bbsInfo.json; the settings path below is built
    ''' the same way from the executable's own name, so app.exe gets D\app.ini.
    ''' </summary>
    Dim jsonFilePath As String = strPath & "\" & gJsonFileName
    Dim gUserAgent As String = ""

    Dim baseBackColor As Color

    '設定ファイル
    Dim Ini As New ClsIni(strPath & "\" & IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath) & ".ini")
    Dim strIniPath As String

    Private Const POST_SEP As String = "---------------------------------------------------------------------------------------------------------------------------------------"

    Private _clamping As Boolean = False
    Private _layoutQueued As Boolean = False
    Private _baseBackColor As Color
    Private _patrolWorking As Boolean = False

    ''' <summary>
    ''' The field initializers above have already run when this body starts, so none of them can use
    ''' a control, since the controls are still Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
