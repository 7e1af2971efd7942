''' <summary>
''' Caption banner whose appearance is fixed once, in the constructor, by the eTypeInfo passed in;
''' only the LibelleBlanc style paints its own background.
''' </summary>
Public Class ucInfo
    ''' <summary>
    ''' Text is forwarded to Label2 rather than kept on the UserControl itself; an exception while
    ''' reading yields an empty string and one while writing is ignored.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Try
                Return Label2.Text
            Catch ex As Exception
                Return ""
            End Try

        End Get
        Set(value As String)
            Try
                Label2.Text = value
            Catch ex As Exception

            End Try

        End Set
    End Property
    ''' <summary>
    ''' Kept after construction only so the Paint handler can tell whether to draw the rounded
    ''' background.
    ''' </summary>
    Private Property Type As eTypeInfo
    Enum eTypeInfo
        Libelle = 1
        LibelleBlanc = 2
        Libelle3D = 3
    End Enum
    Public Sub New()
        MyClass.New(eTypeInfo.Libelle)
    End Sub
    Public Sub New(type As eTypeInfo)
        ' Type is stored before InitializeComponent, and the style switch must come after it
        ' because it reworks Label2 and Panel1, which are created there.
        Me.Type = type
        InitializeComponent()

        Select Case type
            Case eTypeInfo.LibelleBlanc

                ' The label leaves the panel for the control itself and the panel is hidden, so
                ' the transparent label sits directly over the gradient drawn by DesignBlanc.
                MyBase.Controls.Add(Label2)
                Panel1.BackColor = Color.White
                Label2.ForeColor = Communs.GraphiquesHelper.Gris
                Panel1.Visible = False
                MyBase.BackColor = Color.Transparent
                Label2.BackColor = Color.Transparent
            Case eTypeInfo.Libelle3D

                Panel1.Controls.Add(Label2)
                Label2.BackColor = Color.Transparent
                Panel1.BackColor = Color.Transparent
                Panel1.BackgroundImage = My.Resources.bt_fondBouton3D
                Panel1.BackgroundImageLayout = ImageLayout.Stretch
                Label2.ForeColor = Communs.GraphiquesHelper.Gris

            Case eTypeInfo.Libelle

                Panel1.Controls.Add(Label2)
                Panel1.BackColor = Communs.GraphiquesHelper.Vertclair
                Label2.BackColor = Communs.GraphiquesHelper.Vertclair
                Label2.ForeColor = Communs.GraphiquesHelper.Gris

        End Select
    End Sub
    Private Sub DesignBlanc(e As PaintEventArgs)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        Const rad As Integer = 16
        ' The path covers the whole control with a 16-pixel radius, but only the top-left and
        ' bottom-right corners stay rounded; the brush fades diagonally from light grey to white.
        Dim f As New Communs.RoundedCorner.RoundedRectangle(0, 0, MyBase.Width, MyBase.Height, Communs.RoundedCorner.h.All, rad)
        f.RoundedCorners = Communs.RoundedCorner.h.TopLeft Or Communs.RoundedCorner.h.BottomRight
        Using brush As New System.Drawing.Drawing2D.LinearGradientBrush(f.ToRectangle(), Color.LightGray, Color.White, Drawing2D.LinearGradientMode.ForwardDiagonal), path As System.Drawing.Drawing2D.GraphicsPath = f.ToGraphicsPath()
            e.Graphics.FillPath(brush, path)
        End Using
    End Sub
    Private Sub ucInfo_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        If Type = eTypeInfo.LibelleBlanc Then
            DesignBlanc(e)
        End If
    End Sub
End Class
