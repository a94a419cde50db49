''' <summary>
''' Declares the sealed class zbutton with no members of its own.
''' </summary>
Public NotInheritable Class zbutton
End Class
