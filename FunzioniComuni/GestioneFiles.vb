''' <summary>The program's functions on files.</summary>
Public Class GestioneFiles

    Public ReadOnly File As New FileClass

    Public Class FileClass
        ''' <summary>The characters that a file name can't hold, beside the control characters.</summary>
        Private Const CaratteriNonValidi As String = "<>:""/\|?*"

        ''' <summary>The name without the characters that a file name can't hold.</summary>
        Public Function GetValidName(ByVal Nome As String) As String
            Return New String(Nome.Where(Function(c) c >= " "c AndAlso Not CaratteriNonValidi.Contains(c)).ToArray)
        End Function
    End Class

End Class
