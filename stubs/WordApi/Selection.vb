' Stand-in for Microsoft Word as NetOffice drives it: the selection, its Find and Replace, its
' bookmarks and its pictures, over DocumentFormat.OpenXml. A text is found where it lies within one
' run of text.
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports NetOffice.WordApi.Enums
Imports W = DocumentFormat.OpenXml.Wordprocessing

Public Class Selection

    Friend Document As Document
    ''' <summary>The story that Find searches: the body or a text box's content.</summary>
    Friend Storia As OpenXmlElement
    ''' <summary>The selection lies right after it; Nothing: at the start of the story.</summary>
    Friend Ancora As OpenXmlElement
    ''' <summary>The selected elements, none when the selection is collapsed.</summary>
    Friend Elementi As New List(Of OpenXmlElement)

    Public ReadOnly Property Find As New Find(Me)

    Friend Sub Seleziona(ByVal Storia As OpenXmlElement, ByVal Ancora As OpenXmlElement, ByVal Elementi As IEnumerable(Of OpenXmlElement))
        Me.Storia = Storia
        Me.Ancora = Ancora
        Me.Elementi = Elementi.ToList
    End Sub

    ''' <summary>Selects the active document's body.</summary>
    Public Sub WholeStory()
        Seleziona(Document.Body, Nothing, Document.Body.ChildElements.Where(Function(e) Not TypeOf e Is W.SectionProperties))
    End Sub

    ''' <summary>Moves the selection to the start of the active document's body.</summary>
    Public Sub [GoTo](Optional ByVal What As Object = Nothing, Optional ByVal Which As Object = Nothing, Optional ByVal Count As Object = Nothing)
        Seleziona(Document.Body, Nothing, {})
    End Sub

    Public Sub Copy()
        Document.Application.Clipboard = Elementi.Select(Function(e) e.CloneNode(True)).ToList
    End Sub

    Public Sub PasteAndFormat(ByVal Type As WdRecoveryType)
        For Each Copiato In Enumerable.Reverse(Document.Application.Clipboard)
            Inserisci(Copiato.CloneNode(True))
        Next
    End Sub

    ''' <summary>The bookmarks inside the selection, by name.</summary>
    Public ReadOnly Property Bookmarks As Bookmarks
        Get
            Dim Trovati As New Bookmarks
            For Each Inizio In Elementi.SelectMany(Function(e) e.Descendants(Of W.BookmarkStart))
                Trovati(Inizio.Name.Value) = New Bookmark With {.Selection = Me, .Inizio = Inizio}
            Next
            Return Trovati
        End Get
    End Property

    Public ReadOnly Property InlineShapes As New InlineShapes(Me)

    ''' <summary>Replaces the selected text.</summary>
    Public WriteOnly Property Text As String
        Set(ByVal value As String)
            Sostituisci(If(value = String.Empty, Nothing, New W.Run(New W.Text(value))))
        End Set
    End Property

    ''' <summary>Puts the element in place of the selected ones, or removes them when it is Nothing.</summary>
    Friend Sub Sostituisci(ByVal Elemento As OpenXmlElement)
        Elementi.ForEach(Sub(e) e.Remove())
        Elementi.Clear()
        If Elemento Is Nothing Then Return
        Inserisci(Elemento)
        Elementi.Add(Elemento)
    End Sub

    Private Sub Inserisci(ByVal Elemento As OpenXmlElement)
        If Ancora Is Nothing Then Storia.PrependChild(Elemento) Else Ancora.InsertAfterSelf(Elemento)
    End Sub

End Class

Public Class Find

    Private ReadOnly Selection As Selection

    Public Property Forward As Boolean = True
    Public Property Wrap As WdFindWrap
    Public Property Format As Boolean
    Public Property MatchCase As Boolean
    Public Property MatchWholeWord As Boolean
    Public Property MatchWildcards As Boolean
    Public Property MatchSoundsLike As Boolean
    Public Property MatchAllWordForms As Boolean
    Public Property Text As String = String.Empty
    Public ReadOnly Property Replacement As New Replacement

    Friend Sub New(ByVal Selection As Selection)
        Me.Selection = Selection
    End Sub

    ''' <summary>The stand-in keeps plain text only, so there is no formatting to clear.</summary>
    Public Sub ClearFormatting()
    End Sub

    ''' <summary>
    ''' Finds Text in the selected story, the text boxes within the body left aside, and with
    ''' Replace = wdReplaceAll replaces every occurrence with Replacement.Text.
    ''' </summary>
    Public Function Execute(ByVal FindText As Object, ByVal MatchCase As Object, ByVal MatchWholeWord As Object, ByVal MatchWildcards As Object, ByVal MatchSoundsLike As Object, ByVal MatchAllWordForms As Object, ByVal Forward As Object, ByVal Wrap As Object, ByVal Format As Object, ByVal ReplaceWith As Object, ByVal Replace As Object) As Boolean
        Dim Cerca As New Regex(Regex.Escape(Text), If(Me.MatchCase, RegexOptions.None, RegexOptions.IgnoreCase))
        Dim Contenitore = If(TypeOf Selection.Storia Is W.TextBoxContent, Selection.Storia, Nothing)
        Dim Trovati = Selection.Storia.Descendants(Of W.Text).Where(Function(t) t.Ancestors(Of W.TextBoxContent).FirstOrDefault() Is Contenitore AndAlso Cerca.IsMatch(t.Text)).ToList
        If Replace.Equals(WdReplace.wdReplaceAll) Then
            For Each Testo In Trovati
                Testo.Text = Cerca.Replace(Testo.Text, Function(m) Replacement.Text)
                Testo.Space = SpaceProcessingModeValues.Preserve
            Next
        End If
        Return Trovati.Count > 0
    End Function

End Class

Public Class Replacement

    Public Property Text As String = String.Empty

    ''' <summary>The stand-in keeps plain text only, so there is no formatting to clear.</summary>
    Public Sub ClearFormatting()
    End Sub

End Class

Public Class Bookmarks
    Inherits Dictionary(Of String, Bookmark)

    Public Function Exists(ByVal Name As String) As Boolean
        Return ContainsKey(Name)
    End Function

End Class

Public Class Bookmark

    Friend Selection As Selection
    Friend Inizio As W.BookmarkStart

    ''' <summary>Selects what lies between the bookmark's start and its end.</summary>
    Public Sub [Select]()
        Dim Fine = Inizio.ElementsAfter.FirstOrDefault(Function(e) TypeOf e Is W.BookmarkEnd AndAlso CType(e, W.BookmarkEnd).Id.Value = Inizio.Id.Value)
        Selection.Seleziona(Selection.Storia, Inizio, Inizio.ElementsAfter.TakeWhile(Function(e) e IsNot Fine))
    End Sub

End Class

Public Class InlineShapes

    Private ReadOnly Selection As Selection

    Friend Sub New(ByVal Selection As Selection)
        Me.Selection = Selection
    End Sub

    ''' <summary>Embeds the picture in the document in place of the selection, at its own size.</summary>
    Public Sub AddPicture(ByVal FileName As String, Optional ByVal LinkToFile As Boolean = False, Optional ByVal SaveWithDocument As Boolean = True)
        Dim Documento = Selection.Document.Pacchetto.MainDocumentPart
        Dim Tipo = IO.Path.GetExtension(FileName).TrimStart("."c).ToLower
        Dim Parte = Documento.AddImagePart(New PartTypeInfo("image/" & If(Tipo = "jpg", "jpeg", Tipo), "." & Tipo))
        Using Flusso = IO.File.OpenRead(FileName)
            Parte.FeedData(Flusso)
        End Using
        Dim Stile As String
        Using Immagine = System.Drawing.Image.FromFile(FileName)
            Stile = String.Format("width:{0}pt;height:{1}pt", CInt(Immagine.Width * 72 / Immagine.HorizontalResolution), CInt(Immagine.Height * 72 / Immagine.VerticalResolution))
        End Using
        Dim Forma As New Vml.Shape(New Vml.ImageData With {.RelationshipId = Documento.GetIdOfPart(Parte)}) With {.Style = Stile}
        Selection.Sostituisci(New W.Run(New W.Picture(Forma)))
    End Sub

End Class
