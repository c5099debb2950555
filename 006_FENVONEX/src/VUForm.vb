''' <summary>
''' Declares VUForm as a class with no members of its own.
''' </summary>
Public Class VUForm

End Class
