' During a drag, highlights the list row under the mouse by painting a translucent fill over it,
' and keeps the caller's rectangle in step so the old highlight can be erased through
' invalidation. When the mouse leaves every row, the old area is invalidated but the rectangle is
' left unchanged.
Imports System.Drawing.Drawing2D

Namespace CustomControls
Public Class clsRowHighlight

    Sub HighlightTarget(e As DragEventArgs, TargetList As SJList, ByRef HighlightRect As Rectangle)
        Dim targetPoint As Point = TargetList.PointToClient(New Point(e.X, e.Y))
        Dim R As clsRow = TargetList.GetItemAt(targetPoint.X, targetPoint.Y)
        If R IsNot Nothing Then
            If HighlightRect <> R.Bounds Then
                If HighlightRect <> Rectangle.Empty Then
                    TargetList.Invalidate(HighlightRect)
                End If

                HighlightRect = R.Bounds
                Using G As Graphics = TargetList.CreateGraphics(), HLBrush As New SolidBrush(Color.FromArgb(64, Color.FromKnownColor(KnownColor.Highlight)))
                    G.FillRectangle(HLBrush, HighlightRect)
                End Using
            End If
        Else
            If HighlightRect <> Rectangle.Empty Then
                TargetList.Invalidate(HighlightRect)
            End If
        End If
    End Sub

    Public Sub New()

    End Sub


End Class
End Namespace
