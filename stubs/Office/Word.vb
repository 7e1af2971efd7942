' Stand-in for Microsoft Word, the host program reached by CreateObject("Word.Application") or
' New Word.Application. It keeps the text, bookmarks, shapes and links it is given; SaveAs writes
' the document as .docx (text, bookmarks, header, footer, links) through DocumentFormat.OpenXml, and
' Documents.Open/Add read a .docx back.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml.Packaging
Imports X = DocumentFormat.OpenXml
Imports W = DocumentFormat.OpenXml.Wordprocessing

Namespace Microsoft.Office.Interop.Word

    ''' <summary>
    ''' The members keep Word's names but not its numbers (in Word, wdFormatText is 2, wdFormatRTF
    ''' 6, wdFormatHTML 8, wdFormatXMLDocument 12 and wdFormatPDF 17), so a caller that passes a raw
    ''' number instead of a member gets another format here.
    ''' </summary>
    Public Enum WdSaveFormat
        wdFormatDocument
        wdFormatText
        wdFormatRTF
        wdFormatHTML
        wdFormatXMLDocument
        wdFormatPDF
    End Enum
    Public Enum WdGoToItem
        wdGoToBookmark
    End Enum
    Public Enum WdUnits
        wdCharacter
        wdStory
    End Enum
    ''' <summary>
    ''' The numbers are the reverse of Word's, where wdCollapseEnd is 0 and wdCollapseStart is 1;
    ''' Collapse here compares against these members.
    ''' </summary>
    Public Enum WdCollapseDirection
        wdCollapseStart
        wdCollapseEnd
    End Enum
    Public Enum WdFindWrap
        wdFindStop
        wdFindContinue
    End Enum
    Public Enum WdReplace
        wdReplaceNone
        wdReplaceOne
        wdReplaceAll
    End Enum
    Public Enum WdProtectionType
        wdNoProtection
        wdAllowOnlyFormFields
    End Enum
    Public Enum WdSaveOptions
        wdDoNotSaveChanges
    End Enum
    Public Enum WdHeaderFooterIndex
        wdHeaderFooterPrimary = 1
    End Enum
    Public Enum WdLineStyle
        wdLineStyleNone
        wdLineStyleSingle
    End Enum
    Public Enum WdBorderType
        wdBorderTop
        wdBorderLeft
        wdBorderBottom
        wdBorderRight
    End Enum
    Public Enum WdColor
        wdColorAutomatic
        wdColorGold
    End Enum
    Public Enum WdTextureIndex
        wdTextureNone
    End Enum
    Public Enum WdLineWidth
        wdLineWidth050pt
    End Enum
    Public Enum WdWrapSideType
        wdWrapBoth
        wdWrapLargest
    End Enum
    Public Enum WdWrapType
        wdWrapTight
    End Enum
    Public Enum WdViewType
        wdPrintView
    End Enum
    Public Enum WdSeekView
        wdSeekMainDocument
    End Enum
    Public Enum WdRecoveryType
        wdPasteDefault
    End Enum
    Public Enum WdPasteDataType
        wdPasteRTF
    End Enum
    Public Enum WdParagraphAlignment
        wdAlignParagraphLeft
    End Enum
    Public Enum WdPageNumberStyle
        wdPageNumberStyleArabic
        wdPageNumberStyleArabicLetter1
    End Enum
    Public Enum WdPageNumberAlignment
        wdAlignPageNumberRight
    End Enum
    Public Enum WdUnderline
        wdUnderlineNone
        wdUnderlineSingle
        wdUnderlineDash
    End Enum
    Public Enum WdSpecialPane
        wdPaneNone
    End Enum
    Public Enum WdBreakType
        wdPageBreak
    End Enum

    ''' <summary>A text flow (body, header or footer) with the shapes placed in it.</summary>
    Public Class Story
        Friend ReadOnly Texte As New StringBuilder()
        Friend ReadOnly Document As _Document
        Friend ReadOnly Formes As New List(Of Shape)
        Friend ReadOnly FormesEnLigne As New List(Of InlineShape)

        Friend Sub New(doc As _Document)
            Document = doc
        End Sub

        ''' <summary>Replaces [debut, fin) by nouveau and moves the story's bookmarks that follow.</summary>
        Friend Sub Remplacer(debut As Integer, fin As Integer, nouveau As String)
            debut = Math.Max(0, Math.Min(debut, Texte.Length))
            fin = Math.Max(debut, Math.Min(fin, Texte.Length))
            Texte.Remove(debut, fin - debut)
            Texte.Insert(debut, nouveau)
            Dim delta As Integer = nouveau.Length - (fin - debut)
            If Document Is Nothing Then Return
            For Each b As Bookmark In Document.Bookmarks.Liste
                If b.Story IsNot Me Then Continue For
                b.PosDebut = Decaler(b.PosDebut, debut, fin, delta, False)
                b.PosFin = Decaler(b.PosFin, debut, fin, delta, True)
            Next
        End Sub

        Private Shared Function Decaler(pos As Integer, debut As Integer, fin As Integer, delta As Integer, estFin As Boolean) As Integer
            ' Text typed at a point goes after the bookmarks that end or stand there.
            If fin = debut Then Return If(pos > debut, pos + delta, pos)
            If pos >= fin Then Return pos + delta
            If pos > debut Then Return If(estFin, fin + delta, debut)
            Return pos
        End Function
    End Class

    Public Class Range
        Friend Story As Story
        Private _debut As Integer
        Private _fin As Integer

        Friend Sub New(story As Story, debut As Integer, fin As Integer)
            Me.Story = story
            _debut = debut
            _fin = fin
        End Sub

        Public Property Start As Integer
            Get
                Return Math.Min(_debut, Story.Texte.Length)
            End Get
            Set(value As Integer)
                _debut = value
            End Set
        End Property

        Public Property [End] As Integer
            Get
                Return Math.Min(Math.Max(_fin, _debut), Story.Texte.Length)
            End Get
            Set(value As Integer)
                _fin = value
            End Set
        End Property

        Public Overridable Property Text As String
            Get
                Return Story.Texte.ToString(Start, [End] - Start)
            End Get
            Set(value As String)
                Dim d As Integer = Start
                Story.Remplacer(d, [End], If(value, ""))
                _debut = d
                _fin = d + If(value, "").Length
            End Set
        End Property

        ''' <summary>
        ''' Each Range object gets its own Font and ParagraphFormat, which are not tied to the text,
        ''' and nothing set on them reaches the saved file, while in Word they format the range's
        ''' text.
        ''' </summary>
        Public ReadOnly Property Font As New Font()
        Public ReadOnly Property ParagraphFormat As New ParagraphFormat()
        ''' <summary>Name of the style given to the range.</summary>
        Public Property Style As Object

        ''' <summary>Puts the text of a file (plain text; the tags of an HTML file are dropped) in place of the range.</summary>
        Public Sub InsertFile(FileName As String, Optional Range As Object = Nothing, Optional ConfirmConversions As Object = Nothing, Optional Link As Object = Nothing, Optional Attachment As Object = Nothing)
            If Not File.Exists(FileName) Then Throw New FileNotFoundException(FileName)
            Dim contenu As String = File.ReadAllText(FileName)
            If FileName.EndsWith(".htm", StringComparison.OrdinalIgnoreCase) OrElse FileName.EndsWith(".html", StringComparison.OrdinalIgnoreCase) Then
                contenu = Net.WebUtility.HtmlDecode(Regex.Replace(contenu, "<[^>]*>", ""))
            End If
            Text = contenu.Replace(vbCrLf, vbCr)
        End Sub

        Public ReadOnly Property Bookmarks As Bookmarks
            Get
                Return New Bookmarks(Story.Document, Me)
            End Get
        End Property

        Public ReadOnly Property Find As Find
            Get
                If _find Is Nothing Then _find = New Find(Me)
                Return _find
            End Get
        End Property
        Private _find As Find

        Public ReadOnly Property InlineShapes As InlineShapes
            Get
                Return New InlineShapes(Me)
            End Get
        End Property

        Public ReadOnly Property Sections As Sections
            Get
                Return Story.Document.Sections
            End Get
        End Property

        ''' <summary>
        ''' This is a zero-based List, unlike Word's Words collection, which is indexed from 1; each
        ''' item is one word with its trailing spaces.
        ''' </summary>
        Public ReadOnly Property Words As List(Of Range)
            Get
                Dim liste As New List(Of Range)
                For Each m As Match In Regex.Matches(Text, "\S+\s*")
                    liste.Add(New Range(Story, Start + m.Index, Start + m.Index + m.Length))
                Next
                Return liste
            End Get
        End Property

        ''' <summary>The next header or footer story after this one, or Nothing.</summary>
        Public ReadOnly Property NextStoryRange As Range
            Get
                ' This goes to the next story of any kind, in the order body, headers, footers,
                ' text boxes, while Word's NextStoryRange goes to the next story of the same kind.
                ' Because StoryRanges holds only the body, a loop over both still visits each
                ' story once.
                Dim stories As List(Of Story) = Story.Document.ToutesLesStories()
                Dim i As Integer = stories.IndexOf(Story)
                If i < 0 OrElse i + 1 >= stories.Count Then Return Nothing
                Return New Range(stories(i + 1), 0, stories(i + 1).Texte.Length)
            End Get
        End Property

        Public Sub [Select]()
            Dim sel As Selection = Story.Document.Application.Selection
            sel.Story = Story
            sel.Start = Start
            sel.End = [End]
        End Sub

        Public Sub Delete()
            Text = ""
        End Sub

        Public Sub InsertAfter(texte As String)
            Dim d As Integer = Start
            Story.Remplacer([End], [End], texte)
            _debut = d
            _fin = [End] + texte.Length
        End Sub

        Public Sub Collapse(Optional Direction As Object = Nothing)
            If Direction IsNot Nothing AndAlso CInt(Direction) = WdCollapseDirection.wdCollapseEnd Then
                _debut = [End]
            Else
                _fin = Start
            End If
        End Sub

        ''' <summary>Puts the text of the range on the clipboard.</summary>
        Public Sub Copy()
            Story.Document.Application.PressePapiers = Text
            Try
                System.Windows.Forms.Clipboard.SetText(If(Text = "", " ", Text))
            Catch ex As Exception
            End Try
        End Sub
    End Class

    Public Class Selection
        Inherits Range

        Friend Sub New(story As Story)
            MyBase.New(story, 0, 0)
        End Sub

        Public Sub TypeText(Text As String)
            Dim d As Integer = Start
            Story.Remplacer(d, [End], Text)
            Start = d + Text.Length
            [End] = Start
        End Sub

        Public Sub TypeParagraph()
            TypeText(vbCr)
        End Sub

        ''' <summary>
        ''' Type is ignored and a page break character is always typed, even where Word would insert
        ''' a section or column break.
        ''' </summary>
        Public Sub InsertBreak(Optional Type As Object = Nothing)
            TypeText(ChrW(12))
        End Sub

        Public Function [GoTo](Optional What As Object = Nothing, Optional Which As Object = Nothing, Optional Count As Object = Nothing, Optional Name As Object = Nothing) As Range
            ' Only bookmarks are handled; for any other What the selection stays where it is,
            ' while Word moves to the page, line or other item asked.
            If What IsNot Nothing AndAlso CInt(What) = WdGoToItem.wdGoToBookmark Then
                Dim b As Bookmark = Story.Document.Bookmarks.Trouver(CStr(Name))
                If b Is Nothing Then Throw New ArgumentException("Signet introuvable : " & CStr(Name))
                Story = b.Story
                Start = b.Range.Start
                [End] = b.Range.End
            End If
            Return New Range(Story, Start, [End])
        End Function

        ''' <summary>
        ''' In MoveLeft and MoveRight, Unit is ignored and the count is always in characters. The
        ''' count asked is returned even when the move stops at an end of the story, while Word
        ''' returns the units actually moved.
        ''' </summary>
        Public Function MoveLeft(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer
            Dim n As Integer = If(Count Is Nothing, 1, CInt(Count))
            Dim p As Integer = Math.Max(0, Start - n)
            Start = p
            If Extend Is Nothing OrElse Not CBool(Extend) Then [End] = p
            Return n
        End Function

        Public Function MoveRight(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer
            Dim n As Integer = If(Count Is Nothing, 1, CInt(Count))
            Dim p As Integer = Math.Min(Story.Texte.Length, [End] + n)
            [End] = p
            If Extend Is Nothing OrElse Not CBool(Extend) Then Start = p
            Return n
        End Function

        ''' <summary>
        ''' Unit is ignored, so this always goes to the start of the story; Word's default unit,
        ''' wdLine, goes to the start of the line.
        ''' </summary>
        Public Function HomeKey(Optional Unit As Object = Nothing, Optional Extend As Object = Nothing) As Integer
            Start = 0
            If Extend Is Nothing OrElse Not CBool(Extend) Then [End] = 0
            Return 0
        End Function

        Public Sub WholeStory()
            Start = 0
            [End] = Story.Texte.Length
        End Sub

        Public Sub Paste()
            Dim texte As String = Story.Document.Application.PressePapiers
            Try
                If System.Windows.Forms.Clipboard.ContainsText(System.Windows.Forms.TextDataFormat.Rtf) Then
                    Using rtf As New System.Windows.Forms.RichTextBox With {.Rtf = System.Windows.Forms.Clipboard.GetText(System.Windows.Forms.TextDataFormat.Rtf)}
                        texte = rtf.Text.Replace(vbLf, vbCr)
                    End Using
                ElseIf System.Windows.Forms.Clipboard.ContainsText() Then
                    texte = System.Windows.Forms.Clipboard.GetText()
                ElseIf System.Windows.Forms.Clipboard.ContainsImage() Then
                    texte = Nothing
                End If
            Catch ex As Exception
            End Try
            If texte Is Nothing Then
                ' A picture: one placeholder character that the inline shape stands on.
                Dim d As Integer = Start
                TypeText(ChrW(1))
                Story.FormesEnLigne.Add(New InlineShape(Story, d))
            Else
                TypeText(texte)
            End If
        End Sub

        Public Sub PasteAndFormat(Type As Object)
            Paste()
        End Sub

        ''' <summary>
        ''' All arguments are ignored and Paste runs as is, so Link and DisplayAsIcon make no linked
        ''' or iconic object as they would in Word.
        ''' </summary>
        Public Sub PasteSpecial(Optional IconIndex As Object = Nothing, Optional Link As Object = Nothing, Optional Placement As Object = Nothing, Optional DisplayAsIcon As Object = Nothing, Optional DataType As Object = Nothing, Optional IconFileName As Object = Nothing, Optional IconLabel As Object = Nothing)
            Paste()
        End Sub
    End Class

    Public Class Font
        Public Property Name As String
        Public Property Size As Single
        Public Property Bold As Object
        Public Property Italic As Object
        Public Property Color As Object
        Public Property Shadow As Object
        Public Property SmallCaps As Object
        Public Property Spacing As Single
        Public Property Underline As Object
    End Class

    Public Class Shading
        Public Property Texture As Object
        Public Property ForegroundPatternColor As Object
        Public Property BackgroundPatternColor As Object
    End Class

    Public Class Border
        Public Property LineStyle As Object
    End Class

    Public Class Borders
        Private ReadOnly _bords As New Dictionary(Of Integer, Border)
        Default Public ReadOnly Property Item(Index As Object) As Border
            Get
                If Not _bords.ContainsKey(CInt(Index)) Then _bords(CInt(Index)) = New Border()
                Return _bords(CInt(Index))
            End Get
        End Property
        Public Property DistanceFromTop As Single
        Public Property DistanceFromLeft As Single
        Public Property DistanceFromBottom As Single
        Public Property DistanceFromRight As Single
        Public Property Shadow As Boolean
    End Class

    Public Class ParagraphFormat
        Public Property LeftIndent As Single
        Public Property RightIndent As Single
        Public Property FirstLineIndent As Single
        Public Property SpaceBefore As Single
        Public Property SpaceAfter As Single
        Public Property SpaceBeforeAuto As Object
        Public Property SpaceAfterAuto As Object
        Public Property Alignment As Object
        Public Property Shading As New Shading()
        Public Property Borders As New Borders()
        Public Sub Reset()
            LeftIndent = 0 : RightIndent = 0 : FirstLineIndent = 0 : SpaceBefore = 0 : SpaceAfter = 0
            Shading = New Shading() : Borders = New Borders()
        End Sub
    End Class

    Public Class Replacement
        Public Property Text As String = ""
        Public Sub ClearFormatting()
        End Sub
    End Class

    ''' <summary>Search in the range (or selection) it belongs to; Word wildcards * and ? when MatchWildcards.</summary>
    Public Class Find
        Private ReadOnly _range As Range
        Public Property Text As String = ""
        Public ReadOnly Property Replacement As New Replacement()
        Public Property Forward As Boolean = True
        Public Property Wrap As Object = WdFindWrap.wdFindStop
        Public Property Format As Boolean
        Public Property MatchCase As Boolean
        Public Property MatchWholeWord As Boolean
        Public Property MatchKashida As Boolean
        Public Property MatchDiacritics As Boolean
        Public Property MatchAlefHamza As Boolean
        Public Property MatchControl As Boolean
        Public Property MatchWildcards As Boolean
        Public Property MatchSoundsLike As Boolean
        Public Property MatchAllWordForms As Boolean
        Public Property Found As Boolean

        Friend Sub New(r As Range)
            _range = r
        End Sub

        Public Sub ClearFormatting()
        End Sub

        ''' <summary>
        ''' Only * and ? are translated. Word's other wildcard signs, such as [], &lt;, &gt; and @,
        ''' are matched as plain characters, and without wildcards a code such as ^p in Text is
        ''' searched literally, where Word finds a paragraph mark.
        ''' </summary>
        Private Function Motif() As Regex
            Dim p As String
            If MatchWildcards Then
                Dim sb As New StringBuilder()
                For Each c As Char In Text
                    Select Case c
                        Case "*"c : sb.Append(".*?")
                        Case "?"c : sb.Append(".")
                        Case Else : sb.Append(Regex.Escape(c.ToString()))
                    End Select
                Next
                p = sb.ToString()
            Else
                p = Regex.Escape(Text)
                If MatchWholeWord Then p = "\b" & p & "\b"
            End If
            Return New Regex(p, If(MatchCase, RegexOptions.Singleline, RegexOptions.Singleline Or RegexOptions.IgnoreCase))
        End Function

        Private Function TexteRemplacement() As String
            If Replacement.Text = "^c" Then
                Dim t As String = _range.Story.Document.Application.PressePapiers
                Try
                    If System.Windows.Forms.Clipboard.ContainsText() Then t = System.Windows.Forms.Clipboard.GetText()
                Catch ex As Exception
                End Try
                Return If(t, "")
            End If
            ' ^c and ^p are the only replacement codes read; others, such as ^t, stay as typed,
            ' while Word turns ^t into a tab.
            Return Replacement.Text.Replace("^p", vbCr)
        End Function

        ''' <summary>
        ''' Forward, MatchSoundsLike, MatchAllWordForms and Format are ignored, so the search always
        ''' runs forward, while Word searches backward when Forward is False.
        ''' </summary>
        Public Function Execute(Optional FindText As Object = Nothing, Optional MatchCase As Object = Nothing, Optional MatchWholeWord As Object = Nothing, Optional MatchWildcards As Object = Nothing, Optional MatchSoundsLike As Object = Nothing, Optional MatchAllWordForms As Object = Nothing, Optional Forward As Object = Nothing, Optional Wrap As Object = Nothing, Optional Format As Object = Nothing, Optional ReplaceWith As Object = Nothing, Optional Replace As Object = Nothing) As Boolean
            If FindText IsNot Nothing AndAlso Not TypeOf FindText Is System.Reflection.Missing Then Text = CStr(FindText)
            If MatchCase IsNot Nothing AndAlso Not TypeOf MatchCase Is System.Reflection.Missing Then Me.MatchCase = CBool(MatchCase)
            If MatchWholeWord IsNot Nothing AndAlso Not TypeOf MatchWholeWord Is System.Reflection.Missing Then Me.MatchWholeWord = CBool(MatchWholeWord)
            If MatchWildcards IsNot Nothing AndAlso Not TypeOf MatchWildcards Is System.Reflection.Missing Then Me.MatchWildcards = CBool(MatchWildcards)
            If ReplaceWith IsNot Nothing AndAlso Not TypeOf ReplaceWith Is System.Reflection.Missing Then Replacement.Text = CStr(ReplaceWith)
            Dim mode As Integer = WdReplace.wdReplaceNone
            If Replace IsNot Nothing AndAlso Not TypeOf Replace Is System.Reflection.Missing Then mode = CInt(Replace)

            Dim story As Story = _range.Story
            Dim estSelection As Boolean = TypeOf _range Is Selection
            Dim regex As Regex = Motif()

            If mode = WdReplace.wdReplaceAll Then
                Dim debut As Integer = If(estSelection, 0, _range.Start)
                Dim fin As Integer = If(estSelection, story.Texte.Length, _range.End)
                Dim nb As Integer = 0
                Dim m As Match = regex.Match(story.Texte.ToString(), debut)
                While m.Success AndAlso m.Index + m.Length <= fin AndAlso m.Length > 0
                    Dim r As String = TexteRemplacement()
                    story.Remplacer(m.Index, m.Index + m.Length, r)
                    fin += r.Length - m.Length
                    nb += 1
                    m = regex.Match(story.Texte.ToString(), m.Index + r.Length)
                End While
                Found = nb > 0
                Return Found
            End If

            If mode = WdReplace.wdReplaceOne Then
                ' Replaces the match found by the previous Execute when it is still selected.
                Dim courant As String = _range.Text
                If courant.Length > 0 AndAlso regex.Match(courant).Success AndAlso regex.Match(courant).Length = courant.Length Then
                    _range.Text = TexteRemplacement()
                    Found = True
                    Return True
                End If
            End If

            Dim depart As Integer = If(estSelection AndAlso _range.End > _range.Start, _range.End, _range.Start)
            Dim mm As Match = regex.Match(story.Texte.ToString(), depart)
            If Not mm.Success AndAlso Wrap IsNot Nothing AndAlso CInt(Wrap) = WdFindWrap.wdFindContinue Then mm = regex.Match(story.Texte.ToString(), 0)
            If Not mm.Success AndAlso Me.Wrap IsNot Nothing AndAlso CInt(Me.Wrap) = WdFindWrap.wdFindContinue Then mm = regex.Match(story.Texte.ToString(), 0)
            Found = mm.Success AndAlso mm.Length > 0 AndAlso (estSelection OrElse mm.Index + mm.Length <= _range.End)
            If Found Then
                _range.Start = mm.Index
                _range.End = mm.Index + mm.Length
                If mode = WdReplace.wdReplaceOne Then _range.Text = TexteRemplacement()
            End If
            Return Found
        End Function

        Public Function Execute2007(Optional FindText As Object = Nothing, Optional MatchCase As Object = Nothing, Optional MatchWholeWord As Object = Nothing, Optional MatchWildcards As Object = Nothing, Optional MatchSoundsLike As Object = Nothing, Optional MatchAllWordForms As Object = Nothing, Optional Forward As Object = Nothing, Optional Wrap As Object = Nothing, Optional Format As Object = Nothing, Optional ReplaceWith As Object = Nothing, Optional Replace As Object = Nothing) As Boolean
            Return Execute(FindText, MatchCase, MatchWholeWord, MatchWildcards, MatchSoundsLike, MatchAllWordForms, Forward, Wrap, Format, ReplaceWith, Replace)
        End Function
    End Class

    Public Class Bookmark
        Friend Story As Story
        Friend PosDebut As Integer
        Friend PosFin As Integer
        Public ReadOnly Property Name As String

        Friend Sub New(nom As String, story As Story, debut As Integer, fin As Integer)
            Name = nom
            Me.Story = story
            PosDebut = debut
            PosFin = fin
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(Story, PosDebut, PosFin)
            End Get
        End Property

        Public Sub Delete()
            Story.Document.Bookmarks.Liste.Remove(Me)
        End Sub

        Public Sub [Select]()
            Range.Select()
        End Sub
    End Class

    Public Class Bookmarks
        Inherits ListeOffice(Of Bookmark)
        Private ReadOnly _doc As _Document
        Private ReadOnly _range As Range

        Friend Sub New(doc As _Document, Optional range As Range = Nothing)
            ' A Bookmarks taken from a Range shares the document's whole list, so Count and the
            ' index cover every bookmark, while Word's Range.Bookmarks holds only those inside the
            ' range.
            MyBase.New(doc?.ListeSignets)
            _doc = doc
            _range = range
        End Sub

        Friend Function Trouver(nom As String) As Bookmark
            Return Liste.FirstOrDefault(Function(b) String.Equals(b.Name, nom, StringComparison.OrdinalIgnoreCase))
        End Function

        Default Public Overrides ReadOnly Property Item(Index As Object) As Bookmark
            Get
                ' A name that is not found gives Nothing here, where Word raises an error.
                If TypeOf Index Is String Then Return Trouver(CStr(Index))
                Return MyBase.Item(Index)
            End Get
        End Property

        Public Function Exists(Name As String) As Boolean
            Return Trouver(Name) IsNot Nothing
        End Function

        Public Function Add(Name As String, Optional Range As Object = Nothing) As Bookmark
            Dim r As Range = If(TryCast(Range, Range), If(_range, _doc.Application.Selection))
            Dim ancien As Bookmark = Trouver(Name)
            If ancien IsNot Nothing Then Liste.Remove(ancien)
            Dim b As New Bookmark(Name, r.Story, r.Start, r.End)
            Liste.Add(b)
            Return b
        End Function
    End Class

    Public Class InlineShape
        Friend ReadOnly Story As Story
        Friend ReadOnly Position As Integer
        ''' <summary>
        ''' The size is a fixed 100 by 100 whatever the picture, while Word sizes an inline picture
        ''' from its image.
        ''' </summary>
        Public Property Width As Single = 100
        Public Property Height As Single = 100
        Public Property LockAspectRatio As Object
        Friend Sub New(story As Story, position As Integer)
            Me.Story = story
            Me.Position = position
        End Sub
        Public Sub Delete()
            ' Only the shape is removed; its placeholder character stays in the text. Position is
            ' never shifted when text before it changes, because Remplacer moves only bookmarks,
            ' while in Word a picture moves with its text.
            Story.FormesEnLigne.Remove(Me)
        End Sub
    End Class

    Public Class InlineShapes
        Implements IEnumerable
        Private ReadOnly _range As Range
        Friend Sub New(r As Range)
            _range = r
        End Sub
        Private Function Liste() As List(Of InlineShape)
            Return _range.Story.FormesEnLigne.Where(Function(s) s.Position >= _range.Start AndAlso s.Position < Math.Max(_range.End, _range.Start + 1)).ToList()
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return Liste().Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Integer) As InlineShape
            Get
                Return Liste()(Index - 1)
            End Get
        End Property
        ''' <summary>
        ''' LinkToFile, SaveWithDocument and Range are ignored, and the file is neither checked nor
        ''' read, while Word fails on a missing picture file.
        ''' </summary>
        Public Function AddPicture(FileName As String, Optional LinkToFile As Object = Nothing, Optional SaveWithDocument As Object = Nothing, Optional Range As Object = Nothing) As InlineShape
            Dim s As New InlineShape(_range.Story, _range.Start)
            _range.Story.Remplacer(_range.Start, _range.Start, ChrW(1))
            _range.Story.FormesEnLigne.Add(s)
            Return s
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Liste().GetEnumerator()
        End Function
    End Class

    Public Class WrapFormat
        Public Property Side As Object
        Public Property Type As Object
    End Class

    Public Class TextFrame
        Friend ReadOnly Story As Story
        Friend Sub New(doc As _Document)
            Story = New Story(doc)
        End Sub
        Public ReadOnly Property TextRange As Range
            Get
                Return New Range(Story, 0, Story.Texte.Length)
            End Get
        End Property
    End Class

    Public Class Shape
        Friend Conteneur As List(Of Shape)
        Friend Doc As _Document
        Public Property Name As String = ""
        Public Property Height As Single
        Public Property Width As Single
        Public Property Left As Single
        Public Property Top As Single
        Public Property LockAspectRatio As Object
        Public Property ShapeStyle As Object
        Public ReadOnly Property WrapFormat As New WrapFormat()
        Public ReadOnly Property TextFrame As TextFrame
        Public Property HasTextFrame As Object

        Friend Sub New(doc As _Document, conteneur As List(Of Shape), avecTexte As Boolean)
            Me.Doc = doc
            Me.Conteneur = conteneur
            If avecTexte Then TextFrame = New TextFrame(doc)
            HasTextFrame = avecTexte
        End Sub

        Public Sub Delete()
            Conteneur.Remove(Me)
        End Sub

        ''' <summary>
        ''' The body is empty, so the stacking order never changes, while Word brings the shape
        ''' forward or sends it back.
        ''' </summary>
        Public Sub ZOrder(ZOrderCmd As Object)
        End Sub

        ''' <summary>
        ''' Scale and RelativeToOriginalSize are ignored: the current height or width is multiplied
        ''' and the shape does not move.
        ''' </summary>
        Public Sub ScaleHeight(Factor As Single, RelativeToOriginalSize As Object, Optional Scale As Object = Nothing)
            Height *= Factor
        End Sub

        Public Sub ScaleWidth(Factor As Single, RelativeToOriginalSize As Object, Optional Scale As Object = Nothing)
            Width *= Factor
        End Sub

        ''' <summary>Selects the text of the text box.</summary>
        Public Sub [Select](Optional Replace As Object = Nothing)
            ' This sets an empty selection at the start of the text box, and a shape with no text
            ' box leaves the selection unchanged, while Word selects the shape itself.
            If TextFrame IsNot Nothing Then
                TextFrame.Story.Document.Application.Selection.Story = TextFrame.Story
                TextFrame.Story.Document.Application.Selection.Start = 0
                TextFrame.Story.Document.Application.Selection.End = 0
            End If
        End Sub
    End Class

    Public Class Shapes
        Inherits ListeOffice(Of Shape)
        Private ReadOnly _doc As _Document
        Friend Sub New(doc As _Document, liste As List(Of Shape))
            MyBase.New(liste)
            _doc = doc
        End Sub
        Default Public Overrides ReadOnly Property Item(Index As Object) As Shape
            Get
                ' A name that is not found gives Nothing here, where Word raises an error.
                If TypeOf Index Is String Then Return Liste.FirstOrDefault(Function(s) s.Name = CStr(Index))
                Return MyBase.Item(Index)
            End Get
        End Property
        ''' <summary>
        ''' Left, Top, Width, Height and Anchor are ignored: the shape sits at 0, 0, sized to the
        ''' image's pixels times 0.75, while Word uses the place and size given.
        ''' </summary>
        Public Function AddPicture(FileName As String, Optional LinkToFile As Object = Nothing, Optional SaveWithDocument As Object = Nothing, Optional Left As Object = Nothing, Optional Top As Object = Nothing, Optional Width As Object = Nothing, Optional Height As Object = Nothing, Optional Anchor As Object = Nothing) As Shape
            If Not File.Exists(FileName) Then Throw New FileNotFoundException(FileName)
            Dim s As New Shape(_doc, Liste, False) With {.Name = "Picture " & (Liste.Count + 1)}
            Using img As System.Drawing.Image = System.Drawing.Image.FromFile(FileName)
                s.Width = img.Width * 0.75F
                s.Height = img.Height * 0.75F
            End Using
            Liste.Add(s)
            Return s
        End Function
        Public Function AddTextbox(Orientation As Object, Left As Single, Top As Single, Width As Single, Height As Single, Optional Anchor As Object = Nothing) As Shape
            Dim s As New Shape(_doc, Liste, True) With {.Left = Left, .Top = Top, .Width = Width, .Height = Height, .Name = "Text Box " & (Liste.Count + 1)}
            Liste.Add(s)
            Return s
        End Function
    End Class

    Public Class PageNumbers
        Public Property NumberStyle As Object
        Public Property Alignment As Object
        Public ReadOnly Property Count As Integer
            Get
                Return If(Alignment Is Nothing, 0, 1)
            End Get
        End Property
        ''' <summary>
        ''' Only the alignment is kept; no page number field is placed in the header or footer or
        ''' written to the file, unlike Word.
        ''' </summary>
        Public Function Add(Optional PageNumberAlignment As Object = Nothing, Optional FirstPage As Object = Nothing) As Object
            Alignment = If(PageNumberAlignment, WdPageNumberAlignment.wdAlignPageNumberRight)
            Return Me
        End Function
    End Class

    Public Class HeaderFooter
        Friend ReadOnly Story As Story
        Private ReadOnly _formes As Shapes
        Public ReadOnly Property IsHeader As Boolean
        Public ReadOnly Property PageNumbers As New PageNumbers()

        Friend Sub New(doc As _Document, estEntete As Boolean)
            Story = New Story(doc)
            IsHeader = estEntete
            _formes = New Shapes(doc, Story.Formes)
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(Story, 0, Story.Texte.Length)
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                Return _formes
            End Get
        End Property
    End Class

    Public Class HeadersFooters
        Private ReadOnly _elements As New Dictionary(Of Integer, HeaderFooter)
        Private ReadOnly _doc As _Document
        Private ReadOnly _entete As Boolean
        Friend Sub New(doc As _Document, entete As Boolean)
            _doc = doc
            _entete = entete
        End Sub
        ''' <summary>
        ''' Any index creates a new header or footer on first use, while Word has a fixed set per
        ''' section.
        ''' </summary>
        Default Public ReadOnly Property Item(Index As Object) As HeaderFooter
            Get
                Dim i As Integer = CInt(Index)
                If Not _elements.ContainsKey(i) Then _elements(i) = New HeaderFooter(_doc, _entete)
                Return _elements(i)
            End Get
        End Property
        Friend ReadOnly Property Elements As IEnumerable(Of HeaderFooter)
            Get
                Return _elements.Values
            End Get
        End Property
    End Class

    Public Class Section
        Private ReadOnly _doc As _Document
        Public ReadOnly Property Headers As HeadersFooters
        Public ReadOnly Property Footers As HeadersFooters
        Public Property ProtectedForForms As Boolean
        Friend Sub New(doc As _Document)
            _doc = doc
            Headers = New HeadersFooters(doc, True)
            Footers = New HeadersFooters(doc, False)
        End Sub
        Public ReadOnly Property Range As Range
            Get
                Return New Range(_doc.Corps, 0, _doc.Corps.Texte.Length)
            End Get
        End Property
    End Class

    Public Class Sections
        Inherits ListeOffice(Of Section)
    End Class

    Public Class Hyperlink
        Public Property Address As String
        Public Property TextToDisplay As String
    End Class

    Public Class Hyperlinks
        Inherits ListeOffice(Of Hyperlink)
        ''' <summary>
        ''' Anchor and SubAddress are ignored, so the link is not put on the anchor's text as in
        ''' Word; it is only listed, and SaveAs writes it in a paragraph after the text.
        ''' </summary>
        Public Function Add(Anchor As Object, Optional Address As Object = Nothing, Optional SubAddress As Object = Nothing, Optional ScreenTip As Object = Nothing, Optional TextToDisplay As Object = Nothing) As Hyperlink
            Dim h As New Hyperlink With {.Address = CStr(Address), .TextToDisplay = CStr(TextToDisplay)}
            Liste.Add(h)
            Return h
        End Function
    End Class

    Public Class TablesOfContents
        Public ReadOnly Property Count As Integer
        ''' <summary>
        ''' This only counts calls; no table of contents is added to the text, unlike Word.
        ''' </summary>
        Public Sub Add(Range As Object)
            _Count += 1
        End Sub
    End Class

    Public Class Style
        Public ReadOnly Property Font As New Font()
        Public ReadOnly Property ParagraphFormat As New ParagraphFormat()
    End Class

    ''' <summary>The document's styles; a name not met before makes a new style.</summary>
    Public Class Styles
        Private ReadOnly _styles As New Dictionary(Of String, Style)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(Index As Object) As Style
            Get
                Dim nom As String = CStr(Index)
                If Not _styles.ContainsKey(nom) Then _styles(nom) = New Style()
                Return _styles(nom)
            End Get
        End Property
    End Class

    Public Class Template
        Public Property Saved As Boolean
        Public Property FullName As String = ""
    End Class

    Public Class _Document
        Friend ListeSignets As New List(Of Bookmark)
        Friend ReadOnly Corps As Story
        Private _app As Application
        Private _formes As Shapes
        Public ReadOnly Property Sections As New Sections()
        Public ReadOnly Property Hyperlinks As New Hyperlinks()
        Public ReadOnly Property TablesOfContents As New TablesOfContents()
        Public ReadOnly Property Styles As New Styles()
        Public ReadOnly Property AttachedTemplate As New Template()
        Public Property ProtectionType As WdProtectionType = WdProtectionType.wdNoProtection
        Public Property FullName As String = ""
        Public Property Saved As Boolean
        Private _motDePasse As String

        Friend Sub New(app As Application)
            _app = app
            Corps = New Story(Me)
            _formes = New Shapes(Me, Corps.Formes)
            Sections.Liste.Add(New Section(Me))
        End Sub

        Public ReadOnly Property Application As Application
            Get
                If _app Is Nothing Then _app = New Application()
                Return _app
            End Get
        End Property

        Public ReadOnly Property Bookmarks As Bookmarks
            Get
                Return New Bookmarks(Me)
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                Return _formes
            End Get
        End Property

        Public ReadOnly Property Content As Range
            Get
                Return New Range(Corps, 0, Corps.Texte.Length)
            End Get
        End Property

        Public Function Range(Optional Start As Object = Nothing, Optional [End] As Object = Nothing) As Range
            Dim d As Integer = If(Start Is Nothing, 0, CInt(Start))
            Dim f As Integer = If([End] Is Nothing, Corps.Texte.Length, CInt([End]))
            Return New Range(Corps, d, f)
        End Function

        Friend Function ToutesLesStories() As List(Of Story)
            Dim liste As New List(Of Story) From {Corps}
            For Each s As Section In Sections.Liste
                liste.AddRange(s.Headers.Elements.Select(Function(h) h.Story))
                liste.AddRange(s.Footers.Elements.Select(Function(h) h.Story))
            Next
            liste.AddRange(Corps.Formes.Where(Function(f) f.TextFrame IsNot Nothing).Select(Function(f) f.TextFrame.Story))
            Return liste
        End Function

        Public ReadOnly Property StoryRanges As List(Of Range)
            Get
                ' Only the body story is listed, while Word gives one range for each kind of story
                ' present.
                Return ToutesLesStories().Take(1).Select(Function(s) New Range(s, 0, s.Texte.Length)).ToList()
            End Get
        End Property

        Public Sub [Select]()
            Content.Select()
        End Sub

        Public Sub Activate()
        End Sub

        ''' <summary>
        ''' Only the type and password are stored, so any Range can still change the text, unlike a
        ''' protected Word document.
        ''' </summary>
        Public Sub Protect(Type As Object, Optional NoReset As Object = Nothing, Optional Password As Object = Nothing, Optional UseIRM As Object = Nothing, Optional EnforceStyleLock As Object = Nothing)
            ProtectionType = CType(CInt(Type), WdProtectionType)
            _motDePasse = If(Password Is Nothing OrElse TypeOf Password Is System.Reflection.Missing, Nothing, CStr(Password))
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing)
            Dim mdp As String = If(Password Is Nothing OrElse TypeOf Password Is System.Reflection.Missing, Nothing, CStr(Password))
            If _motDePasse IsNot Nothing AndAlso mdp <> _motDePasse Then Throw New UnauthorizedAccessException("Le mot de passe est incorrect.")
            ProtectionType = WdProtectionType.wdNoProtection
        End Sub

        ''' <summary>Writes the document: .docx, or plain text for text, HTML and PDF outputs.</summary>
        Public Sub SaveAs(Optional FileName As Object = Nothing, Optional FileFormat As Object = Nothing, Optional LockComments As Object = Nothing, Optional Password As Object = Nothing, Optional AddToRecentFiles As Object = Nothing, Optional WritePassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional EmbedTrueTypeFonts As Object = Nothing, Optional SaveNativePictureFormat As Object = Nothing, Optional SaveFormsData As Object = Nothing, Optional SaveAsAOCELetter As Object = Nothing)
            Dim nom As String = If(FileName Is Nothing OrElse TypeOf FileName Is System.Reflection.Missing, FullName, CStr(FileName))
            Dim format As Integer = WdSaveFormat.wdFormatDocument
            If FileFormat IsNot Nothing AndAlso Not TypeOf FileFormat Is System.Reflection.Missing Then format = CInt(FileFormat)
            Select Case format
                Case WdSaveFormat.wdFormatText, WdSaveFormat.wdFormatPDF
                    File.WriteAllText(nom, Corps.Texte.ToString().Replace(vbCr, vbCrLf))
                Case WdSaveFormat.wdFormatHTML
                    File.WriteAllText(nom, "<html><body><p>" & Net.WebUtility.HtmlEncode(Corps.Texte.ToString()).Replace(vbCr, "</p><p>") & "</p></body></html>")
                Case WdSaveFormat.wdFormatRTF
                    File.WriteAllText(nom, "{\rtf1\ansi " & Corps.Texte.ToString().Replace("\", "\\").Replace("{", "\{").Replace("}", "\}").Replace(vbCr, "\par ") & "}")
                Case Else
                    Enregistrer(nom)
            End Select
            FullName = nom
            Saved = True
        End Sub

        Public Sub Save()
            SaveAs(FullName)
        End Sub

        ''' <summary>Writes the document as .docx: each story's text in paragraphs with its bookmarks, the header and
        ''' footer in their parts, the links in a last paragraph.</summary>
        Private Sub Enregistrer(nom As String)
            Using paquet As WordprocessingDocument = WordprocessingDocument.Create(nom, X.WordprocessingDocumentType.Document)
                Dim principal As MainDocumentPart = paquet.AddMainDocumentPart()
                Dim corpsXml As New W.Body()
                EcrireStory(Corps, corpsXml)
                Dim liens As New W.Paragraph()
                For Each h As Hyperlink In Hyperlinks.Liste
                    Dim id As String = principal.AddHyperlinkRelationship(New Uri(If(h.Address, ""), UriKind.RelativeOrAbsolute), True).Id
                    liens.Append(New W.Hyperlink(New W.Run(New W.Text(If(h.TextToDisplay, "")) With {.Space = X.SpaceProcessingModeValues.Preserve})) With {.Id = id})
                Next
                If liens.HasChildren Then corpsXml.Append(liens)
                Dim section As New W.SectionProperties()
                For Each s As Section In Sections.Liste
                    For Each h As HeaderFooter In s.Headers.Elements.Concat(s.Footers.Elements)
                        If h.IsHeader Then
                            Dim partie As HeaderPart = principal.AddNewPart(Of HeaderPart)()
                            partie.Header = New W.Header()
                            EcrireStory(h.Story, partie.Header)
                            section.Append(New W.HeaderReference With {.Type = W.HeaderFooterValues.Default, .Id = principal.GetIdOfPart(partie)})
                        Else
                            Dim partie As FooterPart = principal.AddNewPart(Of FooterPart)()
                            partie.Footer = New W.Footer()
                            EcrireStory(h.Story, partie.Footer)
                            section.Append(New W.FooterReference With {.Type = W.HeaderFooterValues.Default, .Id = principal.GetIdOfPart(partie)})
                        End If
                    Next
                Next
                corpsXml.Append(section)
                principal.Document = New W.Document(corpsXml)
            End Using
        End Sub

        ''' <summary>One paragraph per CR; tabs, page and line breaks as Word writes them; bookmarks where they start and end.</summary>
        Private Sub EcrireStory(story As Story, cible As X.OpenXmlCompositeElement)
            Dim texte As String = story.Texte.ToString()
            Dim signets As List(Of Bookmark) = ListeSignets.Where(Function(b) b.Story Is story).ToList()
            Dim paragraphe As New W.Paragraph()
            cible.Append(paragraphe)
            Dim enCours As New StringBuilder()
            Dim vider As Action = Sub()
                                      If enCours.Length = 0 Then Return
                                      paragraphe.Append(New W.Run(New W.Text(enCours.ToString()) With {.Space = X.SpaceProcessingModeValues.Preserve}))
                                      enCours.Clear()
                                  End Sub
            For i As Integer = 0 To texte.Length
                For Each b As Bookmark In signets.Where(Function(x) x.PosDebut = i)
                    vider()
                    paragraphe.Append(New W.BookmarkStart With {.Id = ListeSignets.IndexOf(b).ToString(), .Name = b.Name})
                Next
                For Each b As Bookmark In signets.Where(Function(x) x.PosFin = i)
                    vider()
                    paragraphe.Append(New W.BookmarkEnd With {.Id = ListeSignets.IndexOf(b).ToString()})
                Next
                If i = texte.Length Then Exit For
                Dim c As Char = texte(i)
                If c >= " "c Then
                    enCours.Append(c)
                    Continue For
                End If
                vider()
                ' Any other control character is dropped, including the placeholder an inline
                ' picture stands on, so pictures and shapes are not saved, unlike Word.
                Select Case c
                    Case ControlChars.Cr
                        paragraphe = New W.Paragraph()
                        cible.Append(paragraphe)
                    Case ControlChars.Tab
                        paragraphe.Append(New W.Run(New W.TabChar()))
                    Case ChrW(12)
                        paragraphe.Append(New W.Run(New W.Break With {.Type = W.BreakValues.Page}))
                    Case ChrW(11), ControlChars.Lf
                        paragraphe.Append(New W.Run(New W.Break()))
                End Select
            Next
            vider()
        End Sub

        ''' <summary>Reads a .docx (a template or a file written by SaveAs); any other file is taken as plain text.</summary>
        Friend Sub Charger(nom As String)
            Dim paquet As WordprocessingDocument
            Try
                paquet = WordprocessingDocument.Open(nom, False)
            Catch ex As Exception
                Corps.Texte.Append(File.ReadAllText(nom).Replace(vbCrLf, vbCr))
                Return
            End Try
            Using paquet
                Dim principal As MainDocumentPart = paquet.MainDocumentPart
                LireStory(principal.Document.Body, Corps)
                For Each lien As W.Hyperlink In principal.Document.Body.Descendants(Of W.Hyperlink)()
                    Dim relation As HyperlinkRelationship = principal.HyperlinkRelationships.FirstOrDefault(Function(r) r.Id = lien.Id?.Value)
                    Hyperlinks.Liste.Add(New Hyperlink With {.Address = If(relation Is Nothing, lien.Anchor?.Value, relation.Uri.OriginalString), .TextToDisplay = lien.InnerText})
                Next
                For Each ref As W.HeaderReference In principal.Document.Body.Descendants(Of W.HeaderReference)().Where(Function(r) r.Type Is Nothing OrElse r.Type.Value = W.HeaderFooterValues.Default)
                    LireStory(CType(principal.GetPartById(ref.Id.Value), HeaderPart).Header, Sections(1).Headers(WdHeaderFooterIndex.wdHeaderFooterPrimary).Story)
                Next
                For Each ref As W.FooterReference In principal.Document.Body.Descendants(Of W.FooterReference)().Where(Function(r) r.Type Is Nothing OrElse r.Type.Value = W.HeaderFooterValues.Default)
                    LireStory(CType(principal.GetPartById(ref.Id.Value), FooterPart).Footer, Sections(1).Footers(WdHeaderFooterIndex.wdHeaderFooterPrimary).Story)
                Next
            End Using
        End Sub

        ''' <summary>The text of the paragraphs (links apart), joined by CR, and the bookmarks at their places in it.</summary>
        Private Sub LireStory(source As X.OpenXmlElement, story As Story)
            Dim noms As New Dictionary(Of String, String)
            Dim debuts As New Dictionary(Of String, Integer)
            Dim premier As Boolean = True
            For Each e As X.OpenXmlElement In source.Descendants()
                If TypeOf e Is W.Paragraph Then
                    ' The paragraph of links that SaveAs adds holds no text of the story.
                    If e.HasChildren AndAlso e.ChildElements.All(Function(c) TypeOf c Is W.Hyperlink) Then Continue For
                    If Not premier Then story.Texte.Append(vbCr)
                    premier = False
                ElseIf TypeOf e Is W.BookmarkStart Then
                    Dim debut As W.BookmarkStart = CType(e, W.BookmarkStart)
                    noms(debut.Id.Value) = debut.Name.Value
                    debuts(debut.Id.Value) = story.Texte.Length
                ElseIf TypeOf e Is W.BookmarkEnd AndAlso noms.ContainsKey(CType(e, W.BookmarkEnd).Id.Value) Then
                    Dim id As String = CType(e, W.BookmarkEnd).Id.Value
                    ListeSignets.Add(New Bookmark(noms(id), story, debuts(id), story.Texte.Length))
                ElseIf e.Ancestors(Of W.Hyperlink)().Any() Then
                    Continue For
                ElseIf TypeOf e Is W.Text Then
                    story.Texte.Append(CType(e, W.Text).Text)
                ElseIf TypeOf e Is W.TabChar Then
                    story.Texte.Append(vbTab)
                ElseIf TypeOf e Is W.Break Then
                    Dim saut As W.Break = CType(e, W.Break)
                    story.Texte.Append(If(saut.Type IsNot Nothing AndAlso saut.Type.Value = W.BreakValues.Page, ChrW(12), ChrW(11)))
                End If
            Next
        End Sub

        ''' <summary>
        ''' SaveChanges is ignored and closing never saves, while Word saves when it is asked to.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
            If _app IsNot Nothing Then _app.Documents.Liste.Remove(Me)
        End Sub

        ''' <summary>There is no printer: the call is accepted and nothing is printed.</summary>
        Public Sub PrintOut(ParamArray arguments As Object())
        End Sub
    End Class

    Public Class Documents
        Inherits ListeOffice(Of Document)
        Private ReadOnly _app As Application
        Friend Sub New(app As Application)
            _app = app
        End Sub

        ''' <summary>A new document, holding a copy of the template file when one is given.</summary>
        Public Function Add(Optional Template As Object = Nothing, Optional NewTemplate As Object = Nothing, Optional DocumentType As Object = Nothing, Optional Visible As Object = Nothing) As Document
            Dim doc As New Document(_app)
            If Template IsNot Nothing AndAlso Not TypeOf Template Is System.Reflection.Missing Then
                doc.Charger(CStr(Template))
                doc.AttachedTemplate.FullName = CStr(Template)
            End If
            Liste.Add(doc)
            _app.Selection.Story = doc.Corps
            _app.Selection.Start = 0
            _app.Selection.End = 0
            Return doc
        End Function

        Public Function Open(FileName As Object, ParamArray autres As Object()) As Document
            Dim doc As Document = Add(FileName)
            doc.FullName = CStr(FileName)
            Return doc
        End Function
    End Class

    Public Class Options
        Public Property DefaultBorderLineStyle As Object
        Public Property DefaultBorderLineWidth As Object
        Public Property DefaultBorderColor As Object
    End Class

    Public Class View
        Public Property Type As Object
        Public Property SeekView As Object
        Public Property SplitSpecial As Object
    End Class

    Public Class Pane
        Public ReadOnly Property View As New View()
    End Class

    Public Class Window
        Public ReadOnly Property View As New View()
        Public ReadOnly Property ActivePane As New Pane()
    End Class

    ''' <summary>The old WordBasic macro object; UpdateTableOfContents has nothing to lay out here.</summary>
    Public Class WordBasic
        Public Sub UpdateTableOfContents()
        End Sub
    End Class

    <System.Runtime.InteropServices.ProgId("Word.Application")>
    Public Class Application
        Public ReadOnly Property Documents As Documents
        Public ReadOnly Property Selection As Selection
        Public ReadOnly Property Options As New Options()
        Public ReadOnly Property ActiveWindow As New Window()
        Public ReadOnly Property WordBasic As New WordBasic()
        Public Property Visible As Boolean
        ''' <summary>Text copied when the system clipboard cannot be used.</summary>
        Friend PressePapiers As String

        Public Sub New()
            Documents = New Documents(Me)
            Selection = New Selection(New Story(Nothing))
        End Sub

        Public Function CentimetersToPoints(Centimeters As Single) As Single
            Return Centimeters * 72.0F / 2.54F
        End Function

        Public Sub ShowMe()
            Visible = True
        End Sub

        Public Sub Activate()
        End Sub

        Public Sub Quit(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
            Documents.Liste.Clear()
        End Sub
    End Class

    ''' <summary>A document of the Documents collection.</summary>
    Public Class Document
        Inherits _Document
        Public Sub New()
            MyBase.New(Nothing)
        End Sub
        Friend Sub New(app As Application)
            MyBase.New(app)
        End Sub
    End Class

End Namespace
