Imports Configurazioni
Imports WordExport

''' <summary>
''' Does the calling program's part for the badge export: fills ConfigurazioniSoftware for the sample
''' data beside the program and shows ExportData. Command line: the folder to save into, then the
''' employee IDs.
''' </summary>
Public Module Program

    <STAThread>
    Public Sub Main(ByVal Args As String())
        Using Finestra = CreaExportData(Args)
            Finestra.ShowDialog()
        End Using
    End Sub

    Public Function CreaExportData(ByVal Args As String()) As ExportData
        Dim Dati = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data") & IO.Path.DirectorySeparatorChar
        Dim Configurazione As New ConfigurazioniSoftware With {.PercorsoFilesDoc = Dati, .PercorsoFilesFoto = Dati, .PercorsoFilesDati = Dati}
        Configurazione.CurrentOptions.DipendentiTesserino_Template = "Tesserino.docx"
        With Configurazione.CurrentUser
            .RagioneSociale = "Officine Esempio S.r.l."
            .Indirizzo = "Via Roma 1"
            .CAP = "00100"
            .Citta = "Roma"
            .Provincia = "RM"
            .PartitaIva = "01234567890"
        End With
        Return New ExportData With {
            .ConfigurazioniSoftware = Configurazione,
            .ExportTemplate = constExportTemplate.DipendentiTesserino,
            .SavingPath = IO.Path.GetFullPath(Args(0)) & IO.Path.DirectorySeparatorChar,
            .IDs = Args.Skip(1).Select(Function(ID) CInt(ID)).ToList}
    End Function

End Module
