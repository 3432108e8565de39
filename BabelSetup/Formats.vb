' Returns a two-dimensional string table of payment formats for one direction, through a class
' published under a COM ProgId.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

<ProgId("Formats_NET.Formats")> _
Public Class Formats

	Function ReturnFormats(ByRef bPaymentOut As Boolean) As String(,)

		' True asks the helper for "out" and False for "in"; its array is copied before being
		' returned.
		Return VB6.CopyArray(bb_utils.ArrayFormat(False, IIf(bPaymentOut, "out", "in"), True, False))

	End Function
End Class
