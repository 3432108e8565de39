Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Partial Public Class rp_504_Cremul_Matched
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' WithEvents lets this class handle each section's events through Handles clauses.
    ''' </summary>
    Private WithEvents PageHeader1 As DataDynamics.ActiveReports.PageHeader
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail
    Private WithEvents PageFooter1 As DataDynamics.ActiveReports.PageFooter

    ' Forskjell på matchede og oppgjørsposter er BBKLAVal
    ' A = matchede poster i alle beløpsgrupper
    ' D = oppgjørsposter i alle beløpsgrupper

    Private bFirstVoucherFreetext As Boolean = True
    Private bSQLServer As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        ' Always call the base Dispose, whether or not disposing is set, so the report frees its
        ' own resources.
        MyBase.Dispose(disposing)
    End Sub
End Class
