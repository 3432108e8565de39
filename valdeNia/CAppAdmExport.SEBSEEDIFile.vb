Option Strict Off
Option Explicit On

Imports vb = Microsoft.VisualBasic
Partial Public Class CAppAdmExport
#Region "Local variables to hold property values"

	Private Function CreateSEB_SE_EDIFile(ByRef sCompanyNo As String, ByRef sFormat As String) As Boolean
	End Function
#End Region 
End Class
