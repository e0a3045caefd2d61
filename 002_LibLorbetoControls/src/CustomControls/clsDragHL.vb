' Draws a translucent dotted highlight straight onto a control's surface and erases the previous
' one by invalidating its rectangle, so that the control's own paint covers it again. Highlight
' holds the last rectangle drawn, and DrawHighlight compares against it so the same bounds are
' never redrawn.
Imports System.Drawing.Drawing2D

Namespace CustomControls
Public Class clsDragHL
    Public Highlight As Rectangle = Rectangle.Empty
    Private mvarHLBG As Color = SystemColors.HighlightText
    Private mvarHLFG As Color = SystemColors.Highlight

    Public Sub ClearHighlight(C As Control)
        ' An empty rectangle means nothing has been drawn yet, so there is nothing to erase.
        If Highlight <> Rectangle.Empty Then
            C.Invalidate(Highlight)
        End If
    End Sub

    Public Sub DrawHighlight(C As Control, Bounds As Rectangle)
        Try
            If Highlight <> Bounds Then
                Dim pen As New Pen(Color.FromArgb(64, mvarHLFG), 2)
                pen.DashStyle = DashStyle.Dot
                ClearHighlight(C)
                Highlight = Bounds
                Using G As Graphics = C.CreateGraphics(), HLBrush As New SolidBrush(Color.FromArgb(64, mvarHLFG))
                    G.FillRectangle(HLBrush, Highlight)
                    G.DrawRectangle(pen, Highlight)
                End Using
                pen.Dispose()
                Application.DoEvents()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub New()

    End Sub


End Class
End Namespace
