' Stand-in for Microsoft PowerPoint, the host program reached by New PowerPoint.Application. It
' keeps the slides, shapes, texts and links it is given; SaveAs writes them to a file (XML) that
' Presentations.Open reads back. Any other file opens as one empty slide.
Imports System.IO
Imports System.Xml.Linq
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.PowerPoint

    Public Enum PpColorSchemeIndex
        ppBackground
        ppAccent1
    End Enum

    Public Class ColorFormat
        Public Property RGB As Integer
        Public Property SchemeColor As PpColorSchemeIndex
    End Class

    Public Class FillFormat
        Public Property Visible As MsoTriState
        Public ReadOnly Property ForeColor As New ColorFormat()
        Public ReadOnly Property BackColor As New ColorFormat()
        Public Property Transparency As Single
        Public Property Image As String
        Public Sub UserPicture(PictureFile As String)
            If Not File.Exists(PictureFile) Then Throw New FileNotFoundException(PictureFile)
            Image = PictureFile
        End Sub
        Public Sub Solid()
            Image = Nothing
        End Sub
    End Class

    Public Class ShapeRange
        Public ReadOnly Property Fill As New FillFormat()
        ''' <summary>
        ''' Here Delete only clears the picture from this range's own fill, while PowerPoint's
        ''' ShapeRange.Delete removes the shapes in the range.
        ''' </summary>
        Public Sub Delete()
            Fill.Solid()
        End Sub
    End Class

    Public Class Master
        Public ReadOnly Property Background As New ShapeRange()
    End Class

    Public Class Font
        Public Property Name As String
        Public Property Size As Single
    End Class

    Public Class TextRange
        Public Property Text As String = ""
        Public ReadOnly Property Font As New Font()
    End Class

    Public Class TextFrame
        Public ReadOnly Property TextRange As New TextRange()
    End Class

    Public Class Shape
        Public Property Name As String = ""
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single
        Public Property LockAspectRatio As MsoTriState
        Public Property ShapeStyle As MsoShapeStyleIndex
        Public Property Fichier As String
        Public ReadOnly Property TextFrame As TextFrame
        Public ReadOnly Property HasTextFrame As MsoTriState

        Friend Sub New(avecTexte As Boolean)
            If avecTexte Then TextFrame = New TextFrame()
            HasTextFrame = If(avecTexte, MsoTriState.msoTrue, MsoTriState.msoFalse)
        End Sub

        ''' <summary>
        ''' RelativeToOriginalSize is ignored, so the factor always applies to the current size;
        ''' PowerPoint scales from the original size when it is msoTrue.
        ''' </summary>
        Public Sub ScaleHeight(Factor As Single, RelativeToOriginalSize As MsoTriState, Optional fScale As MsoScaleFrom = MsoScaleFrom.msoScaleFromTopLeft)
            Dim ancien As Single = Height
            Height *= Factor
            If fScale = MsoScaleFrom.msoScaleFromBottomRight Then Top -= Height - ancien
            If fScale = MsoScaleFrom.msoScaleFromMiddle Then Top -= (Height - ancien) / 2
        End Sub

        Public Sub ScaleWidth(Factor As Single, RelativeToOriginalSize As MsoTriState, Optional fScale As MsoScaleFrom = MsoScaleFrom.msoScaleFromTopLeft)
            Dim ancien As Single = Width
            Width *= Factor
            If fScale = MsoScaleFrom.msoScaleFromBottomRight Then Left -= Width - ancien
            If fScale = MsoScaleFrom.msoScaleFromMiddle Then Left -= (Width - ancien) / 2
        End Sub

        ''' <summary>
        ''' The body is empty, so the shape stays in its slide's Shapes and is still saved, while
        ''' PowerPoint's Delete removes it.
        ''' </summary>
        Public Sub Delete()
        End Sub
    End Class

    Public Class Shapes
        Inherits ListeOffice(Of Shape)

        Default Public Overrides ReadOnly Property Item(Index As Object) As Shape
            Get
                If TypeOf Index Is String Then Return Liste.First(Function(s) s.Name = CStr(Index))
                Return MyBase.Item(Index)
            End Get
        End Property

        Private Function Ajouter(s As Shape) As Shape
            If s.Name = "" Then s.Name = "Shape " & (Liste.Count + 1)
            Liste.Add(s)
            Return s
        End Function

        Public Function AddTextbox(Orientation As MsoTextOrientation, Left As Single, Top As Single, Width As Single, Height As Single) As Shape
            Return Ajouter(New Shape(True) With {.Left = Left, .Top = Top, .Width = Width, .Height = Height})
        End Function

        Public Function AddPicture(FileName As String, LinkToFile As MsoTriState, SaveWithDocument As MsoTriState, Left As Single, Top As Single, Optional Width As Single = -1, Optional Height As Single = -1) As Shape
            If Not File.Exists(FileName) Then Throw New FileNotFoundException(FileName)
            Dim s As New Shape(False) With {.Fichier = FileName, .Left = Left, .Top = Top}
            If Width < 0 OrElse Height < 0 Then
                Using img As System.Drawing.Image = System.Drawing.Image.FromFile(FileName)
                    s.Width = If(Width < 0, img.Width * 0.75F, Width)
                    s.Height = If(Height < 0, img.Height * 0.75F, Height)
                End Using
            Else
                s.Width = Width
                s.Height = Height
            End If
            Return Ajouter(s)
        End Function

        ''' <summary>
        ''' ClassName, the icon arguments and Link are ignored. Only the file, place and size are
        ''' kept, with 480 by 320 when no size is given.
        ''' </summary>
        Public Function AddOLEObject(Optional Left As Single = 0, Optional Top As Single = 0, Optional Width As Single = -1, Optional Height As Single = -1, Optional ClassName As String = "", Optional FileName As String = "", Optional DisplayAsIcon As MsoTriState = MsoTriState.msoFalse, Optional IconFileName As String = "", Optional IconIndex As Integer = 0, Optional IconLabel As String = "", Optional Link As MsoTriState = MsoTriState.msoFalse) As Shape
            If FileName <> "" AndAlso Not File.Exists(FileName) Then Throw New FileNotFoundException(FileName)
            Return Ajouter(New Shape(False) With {.Fichier = FileName, .Left = Left, .Top = Top, .Width = If(Width < 0, 480, Width), .Height = If(Height < 0, 320, Height)})
        End Function

        ''' <summary>Adds the clipboard content: a text box for text, a picture otherwise.</summary>
        Public Function Paste() As ShapeRange
            Dim texte As String = Nothing
            Try
                If System.Windows.Forms.Clipboard.ContainsText() Then texte = System.Windows.Forms.Clipboard.GetText()
            Catch ex As Exception
            End Try
            Dim s As New Shape(texte IsNot Nothing) With {.Width = 320, .Height = 240}
            If texte IsNot Nothing Then s.TextFrame.TextRange.Text = texte
            Ajouter(s)
            ' The returned ShapeRange is new and tied to no shape, so setting its Fill changes
            ' nothing, while PowerPoint returns the pasted shapes.
            Return New ShapeRange()
        End Function
    End Class

    Public Class Hyperlink
        Public Property Address As String
        Public Property TextToDisplay As String
    End Class

    Public Class Hyperlinks
        Inherits ListeOffice(Of Hyperlink)
    End Class

    Public Class Slide
        Friend Conteneur As Slides
        Public ReadOnly Property Shapes As New Shapes()
        Public ReadOnly Property Hyperlinks As New Hyperlinks()
        Public Property FollowMasterBackground As MsoTriState = MsoTriState.msoTrue
        Public Property DisplayMasterShapes As MsoTriState = MsoTriState.msoTrue

        Public Sub Delete()
            Conteneur.Liste.Remove(Me)
        End Sub
    End Class

    ''' <summary>Several slides set at once.</summary>
    Public Class SlideRange
        Private ReadOnly _slides As List(Of Slide)
        Friend Sub New(slides As List(Of Slide))
            _slides = slides
        End Sub
        Public Property FollowMasterBackground As MsoTriState
            Get
                ' Slides that differ give msoFalse here, where PowerPoint gives msoTriStateMixed.
                Return If(_slides.All(Function(s) s.FollowMasterBackground = MsoTriState.msoTrue), MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
            Set(value As MsoTriState)
                _slides.ForEach(Sub(s) s.FollowMasterBackground = value)
            End Set
        End Property
        Public Property DisplayMasterShapes As MsoTriState
            Get
                Return If(_slides.All(Function(s) s.DisplayMasterShapes = MsoTriState.msoTrue), MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
            Set(value As MsoTriState)
                _slides.ForEach(Sub(s) s.DisplayMasterShapes = value)
            End Set
        End Property
    End Class

    Public Class Slides
        Inherits ListeOffice(Of Slide)

        Public Function Range(Optional Index As Object = Nothing) As SlideRange
            If Index Is Nothing Then Return New SlideRange(Liste.ToList())
            Return New SlideRange(New List(Of Slide) From {Item(Index)})
        End Function

        Friend Function Ajouter() As Slide
            Dim s As New Slide With {.Conteneur = Me}
            Liste.Add(s)
            Return s
        End Function
    End Class

    Public Class Presentation
        Private ReadOnly _app As Application
        Public ReadOnly Property Slides As New Slides()
        Public ReadOnly Property SlideMaster As New Master()
        Public ReadOnly Property TitleMaster As Master
        Public ReadOnly Property HasTitleMaster As MsoTriState

        Friend Sub New(app As Application, fichier As String)
            _app = app
            Dim racine As XElement = Nothing
            Try
                racine = XElement.Load(fichier)
            Catch ex As Exception
            End Try
            If racine Is Nothing OrElse racine.Name <> "presentation" Then
                Slides.Ajouter()
            Else
                For Each es As XElement In racine.Elements("diapositive")
                    Dim s As Slide = Slides.Ajouter()
                    For Each ef As XElement In es.Elements("forme")
                        Dim f As New Shape(ef.Attribute("texte") IsNot Nothing) With {.Name = ef.@nom, .Left = CSng(ef.@gauche), .Top = CSng(ef.@haut), .Width = CSng(ef.@largeur), .Height = CSng(ef.@hauteur), .Fichier = ef.@fichier}
                        If f.TextFrame IsNot Nothing Then f.TextFrame.TextRange.Text = ef.@texte
                        s.Shapes.Liste.Add(f)
                    Next
                    For Each el As XElement In es.Elements("lien")
                        s.Hyperlinks.Liste.Add(New Hyperlink With {.Address = el.@adresse, .TextToDisplay = el.@texte})
                    Next
                Next
                If racine.Element("masqueTitre") IsNot Nothing Then
                    TitleMaster = New Master()
                    HasTitleMaster = MsoTriState.msoTrue
                End If
            End If
            If TitleMaster Is Nothing Then HasTitleMaster = MsoTriState.msoFalse
        End Sub

        ''' <summary>
        ''' FileFormat is ignored: the XML below is always written, while PowerPoint writes the
        ''' format asked.
        ''' </summary>
        Public Sub SaveAs(FileName As String, Optional FileFormat As Object = Nothing, Optional EmbedTrueTypeFonts As Object = Nothing)
            Dim racine As New XElement("presentation")
            If TitleMaster IsNot Nothing Then racine.Add(New XElement("masqueTitre"))
            For Each s As Slide In Slides.Liste
                Dim es As New XElement("diapositive")
                For Each f As Shape In s.Shapes.Liste
                    Dim ef As New XElement("forme", New XAttribute("nom", f.Name), New XAttribute("gauche", f.Left), New XAttribute("haut", f.Top), New XAttribute("largeur", f.Width), New XAttribute("hauteur", f.Height))
                    If f.Fichier IsNot Nothing Then ef.Add(New XAttribute("fichier", f.Fichier))
                    If f.TextFrame IsNot Nothing Then ef.Add(New XAttribute("texte", f.TextFrame.TextRange.Text))
                    es.Add(ef)
                Next
                For Each h As Hyperlink In s.Hyperlinks.Liste
                    es.Add(New XElement("lien", New XAttribute("adresse", If(h.Address, "")), New XAttribute("texte", If(h.TextToDisplay, ""))))
                Next
                racine.Add(es)
            Next
            racine.Save(FileName)
        End Sub

        Public Sub Close()
            _app.Presentations.Liste.Remove(Me)
        End Sub
    End Class

    Public Class Presentations
        Inherits ListeOffice(Of Presentation)
        Private ReadOnly _app As Application

        Friend Sub New(app As Application)
            _app = app
        End Sub

        Public Function Open(FileName As String, Optional [ReadOnly] As MsoTriState = MsoTriState.msoFalse, Optional Untitled As MsoTriState = MsoTriState.msoFalse, Optional WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            If Not File.Exists(FileName) Then Throw New FileNotFoundException(FileName)
            Dim p As New Presentation(_app, FileName)
            Liste.Add(p)
            Return p
        End Function
    End Class

    Public Class DocumentWindow
    End Class

    <System.Runtime.InteropServices.ProgId("PowerPoint.Application")>
    Public Class Application
        Public ReadOnly Property Presentations As Presentations
        Public Property Visible As MsoTriState

        Public Sub New()
            Presentations = New Presentations(Me)
        End Sub

        Public Sub Quit()
            Presentations.Liste.Clear()
        End Sub
    End Class

End Namespace
