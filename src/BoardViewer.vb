''' <summary>
''' Declares a friend class with no members or behavior.
''' </summary>
Friend Class BoardViewer

End Class
