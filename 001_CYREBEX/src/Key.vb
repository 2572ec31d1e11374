''' <summary>
''' Empty sealed class visible only inside its assembly; it declares no members.
''' </summary>
Friend NotInheritable Class Key
End Class
