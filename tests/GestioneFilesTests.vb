' Checks GetValidName drops reserved and control characters yet keeps apostrophes, spaces and
' dots.
Imports FunzioniComuni
Imports Xunit

Public Class GestioneFilesTests

    <Fact>
    Public Sub GetValidName_DropsWhatAFileNameCantHold()
        Assert.Equal("d'angelo luca.1", New GestioneFiles().File.GetValidName("d'angelo <luca>:""/\|?*." & vbTab & "1"))
    End Sub

End Class
