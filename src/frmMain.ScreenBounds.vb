' Fits a form rectangle onto a monitor. Bounds that overlap no working area are centered on the
' primary screen at their own size. Overlapping bounds are shrunk and shifted into the working
' area of the screen that Screen.FromRectangle picks.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Function NormalizeToVisible(b As Rectangle) As Rectangle
        ' モニタのいずれかと交差しているか確認
        Dim isVisible As Boolean = False
        For Each scr In Screen.AllScreens
            ' workingArea内にあるフォームの範囲を取得する
            Dim intersection = Rectangle.Intersect(scr.WorkingArea, b)
            ' Only a positive-area overlap counts; a rectangle just touching a working-area edge
            ' is treated as off screen.
            If intersection.Width > 0 AndAlso intersection.Height > 0 Then
                isVisible = True
                Exit For
            End If
        Next

        If Not isVisible Then
            ' 万一見えなくなっていたら適当に中央に表示
            Dim workingArea = Screen.PrimaryScreen.WorkingArea
            ' Size is kept, so a 1200-wide form in a 1000-wide area starting at 0 gets left -100.
            Dim newLeft = workingArea.Left + (workingArea.Width - b.Width) \ 2
            Dim newTop = workingArea.Top + (workingArea.Height - b.Height) \ 2
            Return New Rectangle(newLeft, newTop, b.Width, b.Height)
        End If

        ' モニタのいずれかと交差している
        ' => 最も近いモニタ内に収める
        Dim scr2 = Screen.FromRectangle(b)
        Dim dispRect = scr2.WorkingArea
        Dim tw = b.Width
        Dim th = b.Height

        ' Size is clamped first so the right/bottom shift below cannot push the left/top edge back
        ' outside.
        If tw > dispRect.Width Then
            tw = dispRect.Width
        End If
        If th > dispRect.Height Then
            th = dispRect.Height
        End If

        Dim tx = b.Left
        Dim ty = b.Top

        If tx < dispRect.Left Then
            tx = dispRect.Left
        End If
        If ty < dispRect.Top Then
            ty = dispRect.Top
        End If
        ' For example, with an area of 0..1920, tx 1800 and tw 400, tx becomes 1520.
        If tx + tw > dispRect.Right Then
            tx = dispRect.Right - tw
        End If
        If ty + th > dispRect.Bottom Then
            ty = dispRect.Bottom - th
        End If

        Return New Rectangle(tx, ty, tw, th)
    End Function

End Class
