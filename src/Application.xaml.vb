''' <summary>
''' Adds no members; My.Application casts Application.Current to this type.
''' </summary>
Class Application

End Class
