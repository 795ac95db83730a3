Imports CommonObj
Imports Configurazioni
Imports NetOffice.WordApi
Imports NetOffice.WordApi.Enums
Imports FunzioniComuni.GestioneFiles


''' <summary>
''' Form that runs one export: the caller sets ConfigurazioniSoftware and the public properties
''' before showing it. Form_Load lays out the controls and then starts the export on the UI thread,
''' and the window closes itself when the export reports that it has finished.
''' </summary>
Public Class ExportData

    ''' <summary>
    ''' Must be assigned before the form loads, because Form_Load and ProgressAddOne use it without
    ''' a null check; Form_Load also passes it on to WordExportClass.
    ''' </summary>
    Public ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly ProgressExport As New MyProgressBar
    Private ReadOnly lblInProcess As New MyLabel
    Private ReadOnly btnAnnulla As New MyButton
    Private WithEvents WordExportClass As New ExportToWord

#Region " Variable "

    Private _ExportTemplate As constExportTemplate
    Private _ExportFormat As constExportFormat = constExportFormat.Word
    Private _FromDate As Date
    Private _ToDate As Date
    ''' <summary>
    ''' Joined directly to the file name with no separator added, so the value needs its trailing
    ''' directory separator.
    ''' </summary>
    Private _SavingPath As String = String.Empty
    ''' <summary>
    ''' Passed unchanged to DipendentiTesserinoRun, one document per entry; with an empty list the
    ''' template is still opened and closed before the run ends.
    ''' </summary>
    Private _IDs As New List(Of Integer)

#End Region

#Region " Property "

    Public Property ExportTemplate() As constExportTemplate
        Get
            Return _ExportTemplate
        End Get
        Set(ByVal Value As constExportTemplate)
            _ExportTemplate = Value
        End Set
    End Property

    Public Property ExportFormat() As constExportFormat
        Get
            Return _ExportFormat
        End Get
        Set(ByVal Value As constExportFormat)
            _ExportFormat = Value
        End Set
    End Property

    Public Property FromDate() As Date
        Get
            Return _FromDate
        End Get
        Set(ByVal Value As Date)
            _FromDate = Value
        End Set
    End Property

    Public Property ToDate() As Date
        Get
            Return _ToDate
        End Get
        Set(ByVal Value As Date)
            _ToDate = Value
        End Set
    End Property

    Public Property SavingPath() As String
        Get
            Return _SavingPath

        End Get
        Set(ByVal Value As String)
            _SavingPath = Value
        End Set
    End Property

    Public Property IDs() As List(Of Int32)
        Get
            Return _IDs
        End Get
        Set(ByVal Value As List(Of Int32))
            _IDs = Value
        End Set
    End Property

#End Region

#Region " New "

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' The handlers are attached here, before Load, so the progress events raised by the export
        ' started in Form_Load reach this form.
        AddHandler WordExportClass.IniziaElaborazione, AddressOf ProgressStart
        AddHandler WordExportClass.ContinuaElaborazione, AddressOf ProgressAddOne
        AddHandler WordExportClass.ElaborazioneTerminata, AddressOf ProgressProcessEnd

    End Sub

#End Region

#Region " Form "

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while controls are positioned and is shown only once its final
        ' size is known.
        Me.Visible = False

        Call ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

        With ProgressExport
            ' Positions are scaled by configured screen factors; with a width factor of 1.5 the
            ' bar starts at 15 and is 750 wide.
            .Top = 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Width = 500 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Visible = True
        End With
        Me.Controls.Add(ProgressExport)

        With lblInProcess
            ' Places the label 10 scaled units below the bar, with the same left edge and width.
            .Top = ProgressExport.Top + ProgressExport.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = ProgressExport.Left
            .Width = ProgressExport.Width
        End With
        Me.Controls.Add(lblInProcess)

        With btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(6)
            ' The button is added but kept hidden; ConfiguraOggetti still uses its size and
            ' position to size the form.
            .Visible = False
        End With
        Me.Controls.Add(btnAnnulla)

        ' Must run after the bar has its final size, because the button position and the form size
        ' are derived from it.
        Call ConfiguraOggetti()

        Me.Visible = True

        ' Only the badge template starts an export; any other value leaves the form open with an
        ' empty bar.
        Select Case ExportTemplate
            Case constExportTemplate.DipendentiTesserino
                Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(838) & _
                          " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"
                With WordExportClass
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .ExportFormat = ExportFormat
                    ' Runs synchronously inside Load; ElaborazioneTerminata, raised at the end,
                    ' closes the form through ProgressProcessEnd.
                    Call .DipendentiTesserinoRun(IDs, SavingPath)
                End With
        End Select
    End Sub

    Private Sub ConfiguraOggetti()

        Call ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        btnAnnulla.Top = ProgressExport.Top + ProgressExport.Height + CInt(20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        btnAnnulla.Left = ProgressExport.Left + ProgressExport.Width - btnAnnulla.Width

        ' With both factors at 1 and the bar spanning 10 to 510, the button's right edge is 510
        ' and the form is 530 wide.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + CInt(20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + CInt(45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        Me.CenterToScreen()

    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub ProgressStart(ByVal MaxRecord As Integer)
        ' The maximum equals the number of requested IDs, including employees the export later
        ' skips.
        ProgressExport.Maximum = MaxRecord
        ProgressExport.Value = 0
    End Sub

    Private Sub ProgressAddOne(ByVal ExecuteRecord As String)
        lblInProcess.Text = ConfigurazioniSoftware.DescrizioniInLingua(844) & " " & ExecuteRecord
        ' Keeps Value from going past Maximum.
        If ProgressExport.Maximum > ProgressExport.Value Then
            ProgressExport.Value += 1
        End If
        ' Forces a repaint, because the export holds the UI thread and the message loop cannot
        ' paint between records.
        ProgressExport.Refresh()
    End Sub

    Private Sub ProgressProcessEnd()
        ' Fills the bar, since skipped employees leave Value below Maximum. This also runs after
        ' an error, because the event is raised from a Finally block.
        ProgressExport.Value = ProgressExport.Maximum
        Me.Close()
    End Sub

#End Region

End Class
