Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' The program's configuration: the calling program fills the paths, the template name and the
''' company of the current user; the constants, the texts and the standard set-up of forms and
''' controls are the program's own.
''' </summary>
Public Class ConfigurazioniSoftware

    ''' <summary>
    ''' Folders joined straight to a file name, so each ends with the directory separator:
    ''' the Word templates, the employees' photos and the employee data file.
    ''' </summary>
    Public PercorsoFilesDoc As String = String.Empty
    Public PercorsoFilesFoto As String = String.Empty
    Public PercorsoFilesDati As String = String.Empty

    Public ReadOnly CurrentOptions As New Opzioni
    Public ReadOnly CurrentUser As New Utente
    Public ReadOnly Constants As New Costanti

    Private Shared ReadOnly Descrizioni As New Dictionary(Of Integer, String) From {
        {1, "Versione"}, {2, "Attenzione"}, {6, "Annulla"}, {24, "P.IVA"},
        {838, "Esportazione tesserini dipendenti"}, {844, "Elaborazione"}}

    Public Class Opzioni
        ''' <summary>The badge template's file name in PercorsoFilesDoc.</summary>
        Public DipendentiTesserino_Template As String = String.Empty
    End Class

    ''' <summary>The company of the user at work.</summary>
    Public Class Utente
        Public RagioneSociale, Indirizzo, CAP, Citta, Provincia, PartitaIva As String
    End Class

    Public Class Costanti
        Public ReadOnly Screen As New Schermo
        Public ReadOnly Application As New Applicazione
        Public ReadOnly Messages As New Messaggi
    End Class

    Public Class Schermo
        Public Width_FattoreMoltiplicativo As Double = 1
        Public Height_FattoreMoltiplicativo As Double = 1
    End Class

    Public Class Applicazione
        Public ReadOnly Versione As String = System.Windows.Forms.Application.ProductVersion
    End Class

    ''' <summary>The numbers of the texts used as message titles.</summary>
    Public Class Messaggi
        Public ReadOnly Attenzione As Integer = 2
    End Class

    ''' <summary>The program's text with that number, in Italian.</summary>
    Public Function DescrizioniInLingua(ByVal Numero As Integer) As String
        Return Descrizioni(Numero)
    End Function

    ''' <summary>The standard set-up of a form: a fixed dialog with the given title.</summary>
    Public Sub DefinizioneObjStd(ByVal Form As Form, ByVal Titolo As String)
        Form.FormBorderStyle = FormBorderStyle.FixedDialog
        Form.MaximizeBox = False
        Form.MinimizeBox = False
        Form.StartPosition = FormStartPosition.CenterScreen
        Form.Text = Titolo
    End Sub

    ''' <summary>
    ''' Gives the buttons and labels among Oggetti (the form's controls when Nothing) their standard
    ''' height, and the buttons their standard width, scaled by the screen factors.
    ''' </summary>
    Public Sub ConfigurazioneStandardOggetti(ByVal Form As Form, ByVal Oggetti As Control.ControlCollection)
        For Each Oggetto As Control In If(Oggetti, Form.Controls)
            If TypeOf Oggetto Is Button Then Oggetto.Size = New Size(CInt(100 * Constants.Screen.Width_FattoreMoltiplicativo), CInt(30 * Constants.Screen.Height_FattoreMoltiplicativo))
            If TypeOf Oggetto Is Label Then Oggetto.Height = CInt(20 * Constants.Screen.Height_FattoreMoltiplicativo)
        Next
    End Sub

End Class
