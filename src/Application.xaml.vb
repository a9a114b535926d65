''' <summary>
''' Declares the application class, which adds no members or event handlers of its own.
''' </summary>
Class Application

End Class
