' Reads one employee from an XML data file and maps it onto a plain data class; the caller must
' set ConfigurazioniSoftware first, since the file's folder comes from it.
Imports Configurazioni

''' <summary>The employees, read from Dipendenti.xml in ConfigurazioniSoftware.PercorsoFilesDati.</summary>
Public Class Dipendenti

    ''' <summary>
    ''' Joined straight to the file name, so PercorsoFilesDati needs a trailing separator.
    ''' </summary>
    Public ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' The employee with that ID; an empty DipendenteClass (Codice 0) when the file holds none.
    ''' </summary>
    Public Function GetDipendente_ByID(ByVal ID As Integer) As DipendenteClass
        ' Reloaded on every call, so edits made between calls are seen.
        Dim Dati = XDocument.Load(ConfigurazioniSoftware.PercorsoFilesDati & "Dipendenti.xml")
        ' The first matching Dipendente wins; a later duplicate ID is ignored.
        Dim Riga = Dati.Root.Elements("Dipendente").FirstOrDefault(Function(d) CInt(d.Element("ID")) = ID)
        ' Returns an object, never Nothing, so a missing ID shows only as Codice 0.
        If Riga Is Nothing Then Return New DipendenteClass
        Return New DipendenteClass With {
            .Codice = CInt(Riga.Element("Codice")),
            .NomeCompleto = Riga.Element("NomeCompleto").Value,
            .DataNascita = CDate(Riga.Element("DataNascita")),
            .DataAssunzione = CDate(Riga.Element("DataAssunzione")),
            .Matricola = Riga.Element("Matricola").Value,
            .Foto = Riga.Element("Foto").Value}
    End Function

End Class

Public Class DipendenteClass
    Public Property Codice As Integer
    Public Property NomeCompleto As String = String.Empty
    Public Property DataNascita As Date
    Public Property DataAssunzione As Date
    Public Property Matricola As String = String.Empty
    ''' <summary>The photo's file name in ConfigurazioniSoftware.PercorsoFilesFoto.</summary>
    Public Property Foto As String = String.Empty
End Class

Public Class GenericListClass
    Public Property Key As String
    Public Property Descrizione As String
End Class
