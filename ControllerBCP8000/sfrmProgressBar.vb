''' <summary>
''' The class declares no members and has no code of its own.
''' </summary>
Public Class sfrmProgressBar

End Class
