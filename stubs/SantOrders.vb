' Stand-in for the order service's own type SantOrders.OrderState (the service is not to be had):
' the states that EvdemexUpdate sends when it reconciles an order. An order is open in state 1 and
' paid by bank agreement or card in state 5 (numbers the code tests); these values are the
' stand-in's own, and stubs/OrderService keeps the order in the state it is sent.
Option Strict Off
Option Explicit On

Namespace SantOrders

    Public Enum OrderState As Short
        ReconciledByTotal = 2
        ReconciledByPartial = 3
    End Enum

End Namespace
