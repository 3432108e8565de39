''' <summary>
''' A customer. frmLabels's gridLables_Fill declares one and calls none of its members, so the class
''' has none.
''' </summary>
Public Class Customer
End Class
