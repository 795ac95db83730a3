Imports CommonObj
Imports Configurazioni
Imports FunzioniComuni
Imports Reports
Imports NetOffice.WordApi
Imports NetOffice.WordApi.Enums

#Region " Enum "
''' <summary>
''' DipendentiTesserinoRun does not read this value; saved files always get the .doc extension.
''' </summary>
Public Enum constExportFormat
    Word = 0
    Pdf = 1
End Enum
#End Region

''' <summary>
''' Fills the badge template in Word through NetOffice, creating one new document per employee and
''' reporting progress through its three events.
''' </summary>
Public Class ExportToWord

#Region "Variables"
    ''' <summary>
    ''' Supplies paths, the template name, the current user's company data and localized texts; it
    ''' must be set before DipendentiTesserinoRun is called.
    ''' </summary>
    Public ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' The events come in this order: IniziaElaborazione once with the count, ContinuaElaborazione
    ''' once per ID, and ElaborazioneTerminata once at the end, even after an error.
    ''' </summary>
    Public Event IniziaElaborazione(ByVal MaxRecord As Integer)
    Public Event ContinuaElaborazione(ByVal ExecuteRecord As String)
    Public Event ElaborazioneTerminata()

    Private ReadOnly FunzioniFiles As New GestioneFiles
    Private ImportiFormat As String = "#,##0"

    Private _ExportFormat As constExportFormat = constExportFormat.Word

    ''' <summary>
    ''' Created when DipendentiTesserinoRun starts; it is quit and disposed at the end of
    ''' DipendentiTesserinoRun, on both the success path and the error path.
    ''' </summary>
    Private objWord As NetOffice.WordApi.Application
#End Region

#Region " Property "

    Public Property ExportFormat() As constExportFormat
        Get
            Return _ExportFormat
        End Get
        Set(ByVal Value As constExportFormat)
            _ExportFormat = Value
        End Set
    End Property

#End Region

    Public Sub DipendentiTesserinoRun(ByVal IDDipendenti As List(Of Int32), ByVal SavingPath As String)

        Dim objDip As New CommonObj.Dipendenti
        objDip.ConfigurazioniSoftware = ConfigurazioniSoftware

        Dim doc As Document
        Dim objTemplateDoc As Document
        Dim RowDip As CommonObj.DipendenteClass
        Dim NomiFile As New List(Of String)

        ' Raised before the template is opened and uses the raw ID count, so employees skipped
        ' later are still counted.
        RaiseEvent IniziaElaborazione(IDDipendenti.Count)

        objWord = New NetOffice.WordApi.Application
        Try
            With objWord
                ' The template is opened once and kept open as the copy source for every employee;
                ' its path is the configured folder joined directly to the configured file name.
                objTemplateDoc = .Documents.Open(ConfigurazioniSoftware.PercorsoFilesDoc & ConfigurazioniSoftware.CurrentOptions.DipendentiTesserino_Template)

                For Each id_dipendente As Int32 In IDDipendenti
                    RowDip = objDip.GetDipendente_ByID(id_dipendente)

                    ' Raised before the Codice check, so the progress label also shows employees
                    ' that get no document.
                    RaiseEvent ContinuaElaborazione(RowDip.NomeCompleto)

                    ' Employees whose Codice is not positive are skipped and no file is written
                    ' for them.
                    If RowDip.Codice > 0 Then
                        doc = .Documents.Add

                        ' Selection belongs to the active document, so the template must be active
                        ' to copy its whole content. The new blank document must then be active to
                        ' receive the paste through the clipboard.
                        Call objTemplateDoc.Activate()
                        Call .Selection.WholeStory()
                        Call .Selection.Copy()

                        Call doc.Activate()
                        Call .Selection.PasteAndFormat(WdRecoveryType.wdPasteDefault)

                        ' First pass over the new document's body; ReplaceTemplateText searches
                        ' from the current selection and wraps around.
                        Dim ListaSostituzioni As New List(Of GenericListClass)
                        Dim objLS As New GenericListClass
                        objLS.Key = "<<Dipendente_Nome>>"
                        objLS.Descrizione = RowDip.NomeCompleto
                        ListaSostituzioni.Add(objLS)

                        objLS = New GenericListClass
                        objLS.Key = "<<Societa_RagioneSociale>>"
                        objLS.Descrizione = ConfigurazioniSoftware.CurrentUser.RagioneSociale
                        ListaSostituzioni.Add(objLS)

                        objLS = New GenericListClass
                        objLS.Key = "<<Societa_RagioneSociale>>"
                        objLS.Descrizione = ConfigurazioniSoftware.CurrentUser.RagioneSociale
                        ListaSostituzioni.Add(objLS)

                        objLS = New GenericListClass
                        objLS.Key = "<<Data_Oggi>>"
                        objLS.Descrizione = Now.Date.ToShortDateString
                        ListaSostituzioni.Add(objLS)

                        objLS = New GenericListClass
                        objLS.Key = "<<Societa_Indirizzo>>"
                        objLS.Descrizione = ConfigurazioniSoftware.CurrentUser.Indirizzo
                        ListaSostituzioni.Add(objLS)

                        objLS = New GenericListClass
                        objLS.Key = "<<Societa_Citta>>"
                        ' Builds the city line: with CAP 00100, Citta Roma and Provincia RM it
                        ' becomes "00100 Roma (RM)".
                        objLS.Descrizione = ConfigurazioniSoftware.CurrentUser.CAP & " " & ConfigurazioniSoftware.CurrentUser.Citta & " (" & ConfigurazioniSoftware.CurrentUser.Provincia & ")"
                        ListaSostituzioni.Add(objLS)

                        Call ReplaceTemplateText(ListaSostituzioni)

                        ' Repositions the selection between the body pass and the shape pass, and
                        ' again before saving.
                        Call .Selection.GoTo(WdGoToItem.wdGoToPage, WdGoToDirection.wdGoToPrevious, 0)

                        If .ActiveDocument.Shapes.Count > 0 Then

                            ' Each shape is selected in turn so that the second set of
                            ' placeholders is searched starting from that shape.
                            For Each shap As Shape In .ActiveDocument.Shapes
                                shap.Select()
                                ListaSostituzioni = New List(Of GenericListClass)

                                objLS = New GenericListClass
                                objLS.Key = "<<Societa_RagioneSociale>>"
                                objLS.Descrizione = ConfigurazioniSoftware.CurrentUser.RagioneSociale
                                ListaSostituzioni.Add(objLS)

                                objLS = New GenericListClass
                                objLS.Key = "<<Societa_Indirizzo>>"
                                objLS.Descrizione = ConfigurazioniSoftware.CurrentUser.Indirizzo
                                ListaSostituzioni.Add(objLS)

                                objLS = New GenericListClass
                                objLS.Key = "<<Societa_Citta>>"
                                objLS.Descrizione = ConfigurazioniSoftware.CurrentUser.CAP & " " & ConfigurazioniSoftware.CurrentUser.Citta & " (" & ConfigurazioniSoftware.CurrentUser.Provincia & ")"
                                ListaSostituzioni.Add(objLS)

                                objLS = New GenericListClass
                                objLS.Key = "<<Societa_Piva>>"
                                ' The VAT number is prefixed with a localized label and a colon.
                                objLS.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(24) & ": " & ConfigurazioniSoftware.CurrentUser.PartitaIva
                                ListaSostituzioni.Add(objLS)

                                objLS = New GenericListClass
                                objLS.Key = "<<Tes_Dip>>"
                                objLS.Descrizione = RowDip.NomeCompleto
                                ListaSostituzioni.Add(objLS)

                                objLS = New GenericListClass
                                objLS.Key = "<<Tes_DataNascita>>"
                                ' Both dates use the current culture's short date format.
                                objLS.Descrizione = RowDip.DataNascita.ToShortDateString
                                ListaSostituzioni.Add(objLS)

                                objLS = New GenericListClass
                                objLS.Key = "<<Tes_DataAss>>"
                                objLS.Descrizione = RowDip.DataAssunzione.ToShortDateString
                                ListaSostituzioni.Add(objLS)

                                objLS = New GenericListClass
                                objLS.Key = "<<Tes_Matricola>>"
                                objLS.Descrizione = RowDip.Matricola
                                ListaSostituzioni.Add(objLS)

                                Call ReplaceTemplateText(ListaSostituzioni)

                                ' When the selection holds a Tes_Foto bookmark, the bookmark is
                                ' selected and replaced by the photo. If the photo file does not
                                ' load as an image, the bookmark text is cleared instead.
                                If .Selection.Bookmarks.Count > 0 AndAlso .Selection.Bookmarks.Exists("Tes_Foto") Then
                                    Dim BookmarkFoto As Bookmark = .Selection.Bookmarks("Tes_Foto")
                                    BookmarkFoto.Select()

                                    Dim objImage As New Reports.ImageClass(ConfigurazioniSoftware.PercorsoFilesFoto & RowDip.Foto)
                                    If Not objImage.Image Is Nothing Then
                                        ' With LinkToFile False and SaveWithDocument True, the
                                        ' picture is embedded, so the saved file does not depend
                                        ' on the photo folder.
                                        Call .Selection.InlineShapes.AddPicture(ConfigurazioniSoftware.PercorsoFilesFoto & RowDip.Foto, False, True)
                                    Else
                                        .Selection.Text = String.Empty
                                    End If
                                End If
                            Next

                        End If

                        Call .Selection.GoTo(WdGoToItem.wdGoToPage, WdGoToDirection.wdGoToPrevious, 0)

                        Dim NomeFile As String
                        ' "Mario Rossi" becomes "mario rossi.doc" if GetValidName leaves it
                        ' unchanged. A 45-character name is cut to 40 characters before ".doc" is
                        ' added. A name already saved in this run gets " (2)", " (3)" and so on
                        ' before ".doc", so a namesake does not overwrite an earlier badge.
                        NomeFile = FunzioniFiles.File.GetValidName(RowDip.NomeCompleto.ToLower)
                        If NomeFile.Length > 40 Then
                            NomeFile = NomeFile.Substring(0, 40) & ".doc"
                        Else
                            NomeFile &= ".doc"
                        End If
                        Dim NomeBase As String = NomeFile
                        Dim Progressivo As Integer = 1
                        Do While NomiFile.Contains(NomeFile)
                            Progressivo += 1
                            NomeFile = NomeBase.Insert(NomeBase.Length - 4, " (" & Progressivo & ")")
                        Loop
                        NomiFile.Add(NomeFile)
                        ' The document is saved here, so the Close that follows with do-not-save
                        ' only releases it.
                        Call doc.SaveAs(SavingPath & NomeFile)
                        Call doc.Close(WdSaveOption.wdDoNotSaveChanges)
                        Call doc.Dispose()

                    End If
                Next

                Call objTemplateDoc.Close()
                Call objTemplateDoc.Dispose()
                objTemplateDoc = Nothing

                ' Quits Word on the success path; on error the Catch block quits it instead.
                Call .Quit()
                Call objWord.Dispose()
            End With
        Catch ex As Exception
            Call objWord.Quit(WdSaveOption.wdDoNotSaveChanges)
            Call objWord.Dispose()

            ' Shows the full exception text. The run stops at the failing employee, and documents
            ' already saved stay on disk.
            Call MessageBox.Show(ex.ToString, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Collecting and waiting for finalizers releases leftover COM wrappers held by Word
            ' objects.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ' Raised in Finally, so the form closes whether the run succeeds or fails.
            RaiseEvent ElaborazioneTerminata()
        End Try
    End Sub

    ''' <summary>
    ''' Runs one Replace All for each key/text pair. Matching is literal and case-insensitive, with
    ''' no wildcards, so keys such as &lt;&lt;Data_Oggi&gt;&gt; match as plain text. A Nothing
    ''' description becomes an empty string, which removes the placeholder.
    ''' </summary>
    Private Sub ReplaceTemplateText(ByVal ElementsList As List(Of GenericListClass))

        Dim SelectionObj As Selection
        SelectionObj = objWord.Selection

        For Each FindText As GenericListClass In ElementsList
            With SelectionObj.Find
                .ClearFormatting()
                .Replacement.ClearFormatting()
                .Forward = True
                .Wrap = WdFindWrap.wdFindContinue
                .Format = False
                .MatchCase = False
                .MatchWholeWord = False
                .MatchWildcards = False
                .MatchSoundsLike = False
                .MatchAllWordForms = False
                .Text = FindText.Key
                If Not FindText.Descrizione Is Nothing Then
                    .Replacement.Text = FindText.Descrizione
                Else
                    .Replacement.Text = String.Empty
                End If
                ' Only the Replace argument is passed; Type.Missing leaves the other parameters to
                ' the Find settings made above.
                .Execute(Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, WdReplace.wdReplaceAll)
            End With
        Next

        SelectionObj = Nothing
    End Sub

End Class
