''' <summary>
''' A notification object. ReadGarlavia_BACS declares one and calls none of its members, so the
''' class has none.
''' </summary>
Public Class vbNotification
End Class
