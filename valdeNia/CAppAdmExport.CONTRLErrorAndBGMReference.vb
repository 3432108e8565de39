Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Xml.Serialization

Partial Public Class CAppAdmExport

    Private Function FindCONTRLErrorCode(ByVal sCode As String, ByVal eImportFileType As BabelFiles.FileType, ByVal eImportBank As BabelFiles.Bank, ByVal eExportBank As BabelFiles.Bank) As String
        Dim sReturnValue As String = ""
        Dim sFCT As String

        Select Case eImportFileType

            Case BabelFiles.FileType.CONTRL
                Select Case eImportBank
                    Case BabelFiles.Bank.DnBNOR_INPS
                        Select Case sCode
                            Case "12" ' Negativt svar bankkonto ugyldig
                                ' No need to trap, as a simple message will be defined.

                            Case Else
                                sFCT = "99"

                        End Select
                End Select
        End Select

        Select Case eExportBank

            Case BabelFiles.Bank.Miderel_eGateway
                If sFCT = "99" Then
                    sReturnValue = "18" 'Negativt svar avsender foretak ukjent
                Else
                    sReturnValue = "18" 'Negativt svar avsender foretak ukjent
                End If

        End Select

        Return sReturnValue

    End Function
    ''' <summary>
    ''' Only sums are kept, so different files can yield the same reference.
    ''' </summary>
    Private Function CreateBGMReference(ByVal oBabelFile As BabelFile, Optional ByVal bAddBBInfront As Boolean = True) As String
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim nAmount1, nAmount2, nAmount3 As Double
        Dim sTxt As String

        nAmount1 = 0
        nAmount2 = 0
        nAmount3 = 0

        nAmount1 = nAmount1 + oBabelFile.MON_InvoiceAmount
        For Each oBatch In oBabelFile.Batches
            For Each oPayment In oBatch.Payments
                ' Val reads only leading digits, so a blank date adds 0.
                nAmount2 = nAmount2 + Val(oPayment.DATE_Payment)
                sTxt = bb_utils.RemoveCharacters(UCase(Trim(oPayment.E_Account)), "ABCDEFGHIJKLMNOPQRSTUVWXYZ", False)
                If vb_Utils.vbIsNumeric(sTxt, "0123456789") Then
                    nAmount3 = nAmount3 + Val(Right(sTxt, 10))
                End If
            Next oPayment
        Next oBatch

        If bAddBBInfront Then
            ' Right keeps the last 35 characters, so a long sum cuts the "PELNOVIK" prefix first.
            ' Str puts a space before non-negative numbers, which Trim removes.
            CreateBGMReference = Right("PELNOVIK" & Trim(Str(nAmount1 + nAmount2 + nAmount3)), 35)
        Else
            CreateBGMReference = Right(Trim(Str(nAmount1 + nAmount2 + nAmount3)), 35)
        End If

    End Function 'CreateBGMReference        

End Class
