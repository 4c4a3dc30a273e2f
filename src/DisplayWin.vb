' This program's own base window: a Form that knows the program's data folder.
Namespace Global.DisplayWin
    Public Class DisplayWin
        Inherits Form

        ' The program's data folder, ending in a path separator.
        Public Shared MainDir As String
    End Class
End Namespace
