' Declares the program's own progress bar, label and button, adding nothing yet.
Imports System.Windows.Forms

''' <summary>The program's own controls.</summary>
Public Class MyProgressBar
    Inherits ProgressBar
End Class

Public Class MyLabel
    Inherits Label
End Class

Public Class MyButton
    Inherits Button
End Class
