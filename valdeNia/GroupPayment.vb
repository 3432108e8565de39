''' <summary>
''' One group of GroupPayments. TestNyKode declares one and calls none of its members, so the class
''' has none.
''' </summary>
Public Class GroupPayment
End Class
