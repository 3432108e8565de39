''' <summary>
''' A set of profiles. ReadConfide_Excel declares one and calls none of its members, so the class
''' has none.
''' </summary>
Public Class Profiles
End Class
