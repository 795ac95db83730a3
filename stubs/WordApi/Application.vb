' Stand-in for Microsoft Word as NetOffice drives it: the application, its documents and their
' text boxes, kept in memory as DocumentFormat.OpenXml packages.
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing

Public Class Application
    Implements IDisposable

    Public ReadOnly Property Documents As Documents
    Public ReadOnly Property Selection As Selection
    Public ReadOnly Property ActiveDocument As Document
        Get
            Return Selection.Document
        End Get
    End Property

    ''' <summary>What Selection.Copy keeps for PasteAndFormat.</summary>
    Friend Clipboard As New List(Of OpenXmlElement)

    Public Sub New()
        Documents = New Documents(Me)
        Selection = New Selection
    End Sub

    ''' <summary>Closes every open document without saving it.</summary>
    Public Sub Quit(Optional ByVal SaveChanges As Enums.WdSaveOption = Enums.WdSaveOption.wdDoNotSaveChanges)
        For Each Aperto In Documents.Aperti.ToList
            Aperto.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Quit()
    End Sub

End Class

Public Class Documents

    Private ReadOnly Application As Application
    Friend ReadOnly Aperti As New List(Of Document)

    Friend Sub New(ByVal Application As Application)
        Me.Application = Application
    End Sub

    ''' <summary>Opens an editable copy of the .docx file in memory and makes it active.</summary>
    Public Function Open(ByVal FileName As String) As Document
        Return Aggiungi(WordprocessingDocument.CreateFromTemplate(FileName, False))
    End Function

    ''' <summary>A new empty document, made active.</summary>
    Public Function Add() As Document
        Dim Pacchetto = WordprocessingDocument.Create(New IO.MemoryStream, WordprocessingDocumentType.Document)
        Pacchetto.AddMainDocumentPart().Document = New W.Document(New W.Body)
        Return Aggiungi(Pacchetto)
    End Function

    Private Function Aggiungi(ByVal Pacchetto As WordprocessingDocument) As Document
        Dim Nuovo As New Document(Application, Pacchetto)
        Aperti.Add(Nuovo)
        Nuovo.Activate()
        Return Nuovo
    End Function

End Class

Public Class Document
    Implements IDisposable

    Friend ReadOnly Application As Application
    Friend ReadOnly Pacchetto As WordprocessingDocument

    Friend Sub New(ByVal Application As Application, ByVal Pacchetto As WordprocessingDocument)
        Me.Application = Application
        Me.Pacchetto = Pacchetto
    End Sub

    Friend ReadOnly Property Body As W.Body
        Get
            Return Pacchetto.MainDocumentPart.Document.Body
        End Get
    End Property

    ''' <summary>The document's text boxes.</summary>
    Public ReadOnly Property Shapes As List(Of Shape)
        Get
            Return Body.Descendants(Of W.TextBoxContent).Select(Function(Contenuto) New Shape(Application.Selection, Contenuto)).ToList
        End Get
    End Property

    ''' <summary>Makes this the active document, with the selection at the start of its body.</summary>
    Public Sub Activate()
        Application.Selection.Document = Me
        Application.Selection.GoTo()
    End Sub

    ''' <summary>Writes the document to that path as a Word (.docx) file, whatever its extension.</summary>
    Public Sub SaveAs(ByVal FileName As String)
        Pacchetto.Clone(FileName).Dispose()
    End Sub

    Public Sub Close(Optional ByVal SaveChanges As Enums.WdSaveOption = Enums.WdSaveOption.wdDoNotSaveChanges)
        Application.Documents.Aperti.Remove(Me)
        Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Pacchetto.Dispose()
    End Sub

End Class

''' <summary>A text box.</summary>
Public Class Shape

    Private ReadOnly Selection As Selection
    Private ReadOnly Contenuto As W.TextBoxContent

    Friend Sub New(ByVal Selection As Selection, ByVal Contenuto As W.TextBoxContent)
        Me.Selection = Selection
        Me.Contenuto = Contenuto
    End Sub

    ''' <summary>Selects the text box's text.</summary>
    Public Sub [Select]()
        Selection.Seleziona(Contenuto, Nothing, Contenuto.ChildElements)
    End Sub

End Class
