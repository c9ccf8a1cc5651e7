''' <summary>
''' Declares an empty class visible only within its own assembly.
''' </summary>
Friend Class Form1

End Class
