' A registration dialog that checks a typed key against REGIST_KEY and, on an exact match, stores
' it in the ini file beside the executable and under the current user's registry, then unlocks
' frmMain and restarts the application. Its message boxes show the texts held in the public fm2Msg
' fields.
Imports System.Security.Policy
Imports Microsoft.Win32
Imports System.IO

Public Class Form2
    Dim strPath As String = Path.GetDirectoryName(Application.ExecutablePath)
    ''' <summary>
    ''' The ini path is the executable's folder plus its name with an .ini extension, so
    ''' C:\App\Tool.exe gives C:\App\Tool.ini; strIniPath holds the same string.
    ''' </summary>
    Dim Ini As New ClsIni(strPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath) & ".ini")
    Dim strIniPath As String = strPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath) & ".ini"
    Dim appFolderPath As String = Path.GetDirectoryName(Application.ExecutablePath)

    Public fm2Msg1 As String
    Public fm2Msg2 As String
    Public fm2Msg3 As String
    ' 登録キー（frmMain の起動時チェックも同じ値を使う）
    Public Const REGIST_KEY As String = "138463015868217139"

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Me.Close()
    End Sub

    Private Sub btnRegist_Click(sender As Object, e As EventArgs) Handles btnRegist.Click
        Dim RegSubKey As RegistryKey
        ' CreateSubKey opens the key or creates it if absent, and this runs before any validation,
        ' so the key exists even when the entered text is rejected.
        RegSubKey = Registry.CurrentUser.CreateSubKey("Software\5LogCng")

        If txtRegistKey.Text = "" Then
            MsgBox(fm2Msg1, 0)
            Exit Sub
        Else
            If txtRegistKey.Text <> REGIST_KEY Then
                MsgBox(fm2Msg2, 0)
                Exit Sub
            End If
            ' Reached only on an exact match, since a mismatch has already exited.
            If txtRegistKey.Text = REGIST_KEY Then
                Ini.WriteProfileString("Settings", "RegKey", txtRegistKey.Text)
                txtRegistKey.Enabled = False
                btnRegist.Enabled = False
                frmMain.LockFlg = 0
                frmMain.btnPatrol.BackColor = Color.Chartreuse

                frmMain.Text = "5chLogChanger　【5ch過去ログ整形名人】Plus"
                ' An existing registry value is left unchanged; only a missing one is written.
                If RegSubKey.GetValue("RegKey") Is Nothing Then
                    RegSubKey.SetValue("RegKey", txtRegistKey.Text)
                End If

                MsgBox(fm2Msg3, 0)
                ' Restart ends this process, so the frmMain changes above only last until the new
                ' instance starts.
                Application.Restart()
            End If
        End If
    End Sub

    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call frmMain.JapSet()
    End Sub

End Class
