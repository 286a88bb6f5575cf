Imports System.Net.Http

''' <summary>
''' HTTP access for the patrol.
''' </summary>
Public Class cHttpCom
    Private Shared ReadOnly client As New HttpClient()

    ''' <summary>
    ''' Downloads url and writes the body's bytes unchanged to destPath. The User-Agent is sent
    ''' when it is not empty. A network error or a non-success status throws.
    ''' </summary>
    Public Async Function DownloadHtmlAsync(ByVal url As String, ByVal destPath As String, ByVal userAgent As String) As Task
        Using request As New HttpRequestMessage(HttpMethod.Get, url)
            If Not String.IsNullOrEmpty(userAgent) Then
                request.Headers.TryAddWithoutValidation("User-Agent", userAgent)
            End If
            Using response As HttpResponseMessage = Await client.SendAsync(request)
                response.EnsureSuccessStatusCode()
                IO.File.WriteAllBytes(destPath, Await response.Content.ReadAsByteArrayAsync())
            End Using
        End Using
    End Function
End Class
