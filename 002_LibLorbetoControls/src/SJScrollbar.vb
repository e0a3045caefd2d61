''' <summary>
''' Declares a friend class that has no members of its own.
''' </summary>
Friend Class SJScrollbar

End Class
