''' <summary>The picture held by a file.</summary>
Public Class ImageClass

    ''' <summary>Nothing when the file does not load: missing, or holding no image.</summary>
    Public ReadOnly Image As System.Drawing.Image

    Public Sub New(ByVal Percorso As String)
        Try
            Image = System.Drawing.Image.FromFile(Percorso)
        Catch
        End Try
    End Sub

End Class
