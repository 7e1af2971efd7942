' Builds the outline of a rectangle whose chosen corners are rounded. The flags of h pick the
' corners, and RoundedRectangle holds the position, size, radius and flags. ToGraphicsPath turns
' those values into one closed GraphicsPath, and ToRectangle gives the plain bounds of the same
' values.
Imports System.Drawing.Drawing2D

Namespace Communs
    ''' <summary>
    ''' Rectangle whose chosen corners are rounded, for painting the background of a control.
    ''' </summary>
    Public Class RoundedCorner

        ''' <summary>
        ''' Corners that may be rounded; values combine with Or.
        ''' </summary>
        <Flags()> _
        Public Enum h
            None = 0
            TopLeft = 1
            TopRight = 2
            BottomLeft = 4
            BottomRight = 8
            All = TopLeft Or TopRight Or BottomLeft Or BottomRight
        End Enum

        Public Class RoundedRectangle
            Public X As Integer
            Public Y As Integer
            Public Width As Integer
            Public Height As Integer
            Public Radius As Integer
            Public RoundedCorners As h

            Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal corners As h, ByVal radius As Integer)
                Me.X = x
                Me.Y = y
                Me.Width = width
                Me.Height = height
                Me.RoundedCorners = corners
                Me.Radius = radius
            End Sub

            Public Function ToRectangle() As Rectangle
                Return New Rectangle(X, Y, Width, Height)
            End Function

            ''' <summary>
            ''' Outline running clockwise from the top-left corner; a rounded corner is a quarter
            ''' circle of Radius, the others stay square.
            ''' </summary>
            Public Function ToGraphicsPath() As GraphicsPath
                Dim path As New GraphicsPath()
                ' Each arc is drawn inside a square of side d, so its quarter circle has the
                ' radius Radius. For example, with Radius 5 at (0,0), the top-left arc sits in the
                ' box (0,0,10,10): it starts at 180 degrees and sweeps 90, running from (0,5) to
                ' (5,0).
                Dim d As Integer = Radius * 2
                If (RoundedCorners And h.TopLeft) = h.TopLeft Then
                    path.AddArc(X, Y, d, d, 180, 90)
                Else
                    ' A square corner is a zero-length line on the corner point. GraphicsPath
                    ' joins each new segment to the end of the previous one, so the straight edges
                    ' come from those joins.
                    path.AddLine(X, Y, X, Y)
                End If
                If (RoundedCorners And h.TopRight) = h.TopRight Then
                    path.AddArc(X + Width - d, Y, d, d, 270, 90)
                Else
                    path.AddLine(X + Width, Y, X + Width, Y)
                End If
                If (RoundedCorners And h.BottomRight) = h.BottomRight Then
                    path.AddArc(X + Width - d, Y + Height - d, d, d, 0, 90)
                Else
                    path.AddLine(X + Width, Y + Height, X + Width, Y + Height)
                End If
                If (RoundedCorners And h.BottomLeft) = h.BottomLeft Then
                    path.AddArc(X, Y + Height - d, d, d, 90, 90)
                Else
                    path.AddLine(X, Y + Height, X, Y + Height)
                End If
                ' Closing the figure draws the left edge, from the end of the bottom-left corner
                ' back to the start.
                path.CloseFigure()
                Return path
            End Function
        End Class
    End Class
End Namespace
