''' <summary>
''' Declares the splash form type; this declaration adds no members or behavior.
''' </summary>
Public Class frmSplash
End Class
