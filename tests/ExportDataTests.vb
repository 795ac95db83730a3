' Runs the example's export dialog end to end into a fresh temporary folder and reads the written
' Word files back with the OpenXml SDK. Each test builds the dialog through
' Program.CreaExportData, so the sample data beside the test's base directory is used.
Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports Example
Imports Xunit

Public Class ExportDataTests

    ''' <summary>
    ''' A new random folder for each test instance, so the file listing sees only this test's
    ''' output.
    ''' </summary>
    Private ReadOnly Cartella As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ''' <summary>
    ''' The example's badge export: one filled document for each employee with a positive Codice, none
    ''' for Codice 0 (ID 3) or an ID that the data file lacks (99); a namesake (ID 4) gets a name of its own.
    ''' </summary>
    <Fact>
    Public Sub DipendentiTesserino_SavesOneFilledDocumentPerEmployee()
        ' The assertions below rely on the export having finished by the time ShowDialog returns.
        Using Finestra = Program.CreaExportData({Cartella, "1", "2", "3", "99", "4"})
            Finestra.ShowDialog()
        End Using

        Assert.Equal({"anna maria giulia bianchi ferretti della.doc", "mario rossi (2).doc", "mario rossi.doc"}, Directory.GetFiles(Cartella).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))

        Using Documento = WordprocessingDocument.Open(Path.Combine(Cartella, "mario rossi.doc"), False)
            Dim Corpo = Documento.MainDocumentPart.Document.Body
            Dim Riquadro = Corpo.Descendants(Of TextBoxContent).Single
            ' Paragraphs holding a text box count as empty, so only the text outside the badge box
            ' is compared.
            Dim Testo = String.Join("|", Corpo.ChildElements.Select(Function(p) If(p.Descendants(Of TextBoxContent).Any, "", p.InnerText)))
            ' The expected date depends on the day and culture the test runs under.
            Assert.Equal("Tesserino di Mario Rossi|Officine Esempio S.r.l., " & Now.Date.ToShortDateString & "|Via Roma 1|00100 Roma (RM)|", Testo)
            Assert.Equal({"Officine Esempio S.r.l.", "Via Roma 1", "00100 Roma (RM)", "P.IVA: 01234567890", "Mario Rossi",
                          "Nato il " & New Date(1980, 5, 14).ToShortDateString, "Assunto il " & New Date(2010, 3, 1).ToShortDateString, "Matricola M0101", ""},
                         Riquadro.Elements(Of Paragraph).Select(Function(p) p.InnerText))
            Dim Foto = Riquadro.Descendants(Of DocumentFormat.OpenXml.Vml.ImageData).Single
            Dim Immagine = Documento.MainDocumentPart.GetPartById(Foto.RelationshipId)
            Using Flusso = Immagine.GetStream()
                ' Only the byte count is compared, as a cheap check that the photo was embedded
                ' whole.
                Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "mario.rossi.png")).Length, Flusso.Length)
            End Using
        End Using

        Using Documento = WordprocessingDocument.Open(Path.Combine(Cartella, "mario rossi (2).doc"), False)
            ' ID 4 shares the name of ID 1, so its file takes the suffix (2); its Matricola tells
            ' the two apart.
            Assert.Contains("Matricola M0104", Documento.MainDocumentPart.Document.Body.InnerText)
        End Using

        Using Documento = WordprocessingDocument.Open(Path.Combine(Cartella, "anna maria giulia bianchi ferretti della.doc"), False)
            Dim Riquadro = Documento.MainDocumentPart.Document.Body.Descendants(Of TextBoxContent).Single
            ' An empty bookmark paragraph and no image part show that this employee got no photo.
            Assert.Equal("", Riquadro.Descendants(Of BookmarkStart).Single.Parent.InnerText)
            Assert.Empty(Documento.MainDocumentPart.ImageParts)
        End Using
    End Sub

    <Fact>
    Public Sub OtherTemplate_LeavesTheDialogOpenWithoutExporting()
        Using Finestra = Program.CreaExportData({Cartella, "1"})
            Finestra.ExportTemplate = constExportTemplate.EstrattoConto
            Finestra.Show()
            Assert.True(Finestra.Visible)
        End Using
        ' Checked after Using has disposed the dialog, so no file was written at all.
        Assert.Empty(Directory.GetFiles(Cartella))
    End Sub

End Class
