' Builds the ActiveReports payment invoice report, clearing bSQLServer before component setup, and
' passes disposal to the base report.
Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Partial Public Class rp_003_PaymentInvoice
    Inherits DataDynamics.ActiveReports.ActiveReport

    Public Sub New()
        bSQLServer = False
        InitializeComponent()
    End Sub
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        ' Called whether or not disposing is true.
        MyBase.Dispose(disposing)
    End Sub

End Class
