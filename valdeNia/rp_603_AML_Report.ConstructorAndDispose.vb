' Defines an ActiveReports report that calls InitializeComponent when constructed and hands
' disposal to the base report.
Option Strict Off
Option Explicit On
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Partial Public Class rp_603_AML_Report
    Inherits DataDynamics.ActiveReports.ActiveReport
    Dim bSQLServer As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        ' Runs for both values of disposing, so the base report always gets its own cleanup.
        MyBase.Dispose(disposing)
    End Sub

End Class
