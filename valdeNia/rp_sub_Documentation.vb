''' <summary>
''' Declares a report class; this part adds no members or handlers.
''' </summary>
Public Class rp_sub_Documentation

End Class
