Imports System.Reflection
Imports System.Text

' WinForms tests share one UI thread's forms and the ini beside the test host: run them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestKit
    Public ReadOnly ExeDir As String = Path.GetDirectoryName(Application.ExecutablePath)
    Public ReadOnly IniPath As String = Path.Combine(ExeDir, Path.GetFileNameWithoutExtension(Application.ExecutablePath) & ".ini")
    Public ReadOnly JsonPath As String = Path.Combine(ExeDir, "bbsInfo.json")

    Public Function NewDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "5chtest_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Public Function Sjis() As Encoding
        Return Encoding.GetEncoding("shift_jis")
    End Function

    ' A dl.thread page in UTF-8: one post per (name, body).
    Public Function DlThreadPage(title As String, ParamArray bodies As String()) As String
        Dim sb As New StringBuilder("<html><head><meta charset=""UTF-8""><title>" & title & " - 5ちゃんねる掲示板</title></head><body><dl class=""thread"">")
        For i As Integer = 0 To bodies.Length - 1
            sb.Append($"<dt>{i + 1} ：名無しさん：2024/01/02(火) 10:0{i}:00.00 ID:id{i}</dt><dd> {bodies(i)} </dd>" & vbLf)
        Next
        Return sb.Append("</dl></body></html>").ToString()
    End Function

    ' Writes a page; the encoding is the one its meta charset names.
    Public Function WritePage(dir As String, name As String, html As String, Optional enc As Encoding = Nothing) As String
        Dim p As String = Path.Combine(dir, name)
        File.WriteAllText(p, html, If(enc, New UTF8Encoding(False)))
        Return p
    End Function

    ' A fresh main form on a clean ini: the default instance, as the start makes it, shown so
    ' that its Load runs.
    Public Function OpenMain(Optional ini As String = Nothing) As _5chLogChanger.frmMain
        File.Delete(IniPath)
        If ini IsNot Nothing Then File.WriteAllText(IniPath, ini)
        File.WriteAllText(JsonPath, "[]")
        Dim f As _5chLogChanger.frmMain = _5chLogChanger.My.MyProject.Forms.frmMain
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>
    ''' Serves pages (path → bytes) over plain HTTP on 127.0.0.1 until disposed; any other path
    ''' answers 404. The User-Agent of the last request lands in lastAgent(0).
    ''' </summary>
    Public Function Serve(pages As Dictionary(Of String, Byte()), ByRef baseUrl As String, Optional lastAgent As String() = Nothing) As IDisposable
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        baseUrl = $"http://127.0.0.1:{CType(listener.LocalEndpoint, Net.IPEndPoint).Port}"
        Dim loopThread As New Threading.Thread(
            Sub()
                Try
                    While True
                        Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                            Dim head As String = ""
                            While Not head.Contains(vbCrLf & vbCrLf)
                                head &= ChrW(stream.ReadByte())
                            End While
                            Dim agent = Text.RegularExpressions.Regex.Match(head, "User-Agent: (.*)\r")
                            If lastAgent IsNot Nothing Then lastAgent(0) = agent.Groups(1).Value
                            Dim body As Byte() = Nothing
                            Dim found As Boolean = pages.TryGetValue(head.Split(" "c)(1), body)
                            body = If(found, body, {})
                            Dim status As Byte() = Text.Encoding.ASCII.GetBytes(
                                $"HTTP/1.1 {If(found, "200 OK", "404 Not Found")}{vbCrLf}Content-Length: {body.Length}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}")
                            stream.Write(status, 0, status.Length)
                            stream.Write(body, 0, body.Length)
                        End Using
                    End While
                Catch
                End Try
            End Sub) With {.IsBackground = True}
        loopThread.Start()
        Return New StopListening(listener)
    End Function

    Private Class StopListening
        Implements IDisposable
        Private ReadOnly listener As Net.Sockets.TcpListener
        Sub New(listener As Net.Sockets.TcpListener)
            Me.listener = listener
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Stop()
        End Sub
    End Class

    ' A private field, or a private WithEvents control, of the form.
    Public Function Field(target As Object, name As String) As Object
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim prop As PropertyInfo = target.GetType().GetProperty(name, flags)
        Return If(prop IsNot Nothing, prop.GetValue(target), target.GetType().GetField(name, flags).GetValue(target))
    End Function

    Public Function Run(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function
End Module

''' <summary>
''' Answers every modal dialog the code opens while it lives: records its text, types answer
''' (when given) into its text box, and accepts it. onModal may drive a dialog itself instead.
''' </summary>
Friend Class DialogAnswerer
    Implements IDisposable
    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly answer As String
    Private ReadOnly onModal As Action(Of Form)
    Private ReadOnly seen As New HashSet(Of Form)
    Private WithEvents tmr As New Timer With {.Interval = 50}

    Public Sub New(Optional answer As String = Nothing, Optional onModal As Action(Of Form) = Nothing)
        Me.answer = answer
        Me.onModal = onModal
        tmr.Start()
    End Sub

    Private Sub tmr_Tick(sender As Object, e As EventArgs) Handles tmr.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal OrElse Not seen.Add(f) Then Continue For
            Dim msg As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Texts.Add(If(msg Is Nothing, f.Text, CStr(msg.GetValue(f))))
            If onModal IsNot Nothing AndAlso msg Is Nothing Then
                ' after this tick returns, so that the timer can answer the dialogs it opens
                f.BeginInvoke(onModal, f)
                Continue For
            End If
            If answer IsNot Nothing Then f.Controls.OfType(Of TextBox)().ToList().ForEach(Sub(b) b.Text = answer)
            If f.AcceptButton IsNot Nothing Then
                f.AcceptButton.PerformClick()
            Else
                f.DialogResult = DialogResult.Yes
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Dispose()
    End Sub
End Class
