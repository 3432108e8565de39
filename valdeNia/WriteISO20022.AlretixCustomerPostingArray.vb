' Sums a payment's final-matched invoices per posting account into a two-row string array: row 0
' is the account and row 1 the total, one column per account. Open-invoice matches post to the
' caller's account, and text comparison makes the account lookup case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports Scripting
Imports System.Security.Cryptography.X509Certificates

Partial Module WriteISO20022

#Region "Private functions"

    Private Function Alretix_CreateCustomerPostingArray(ByVal opayment As valdeNia.Payment, ByVal sNoMatchAccount As String) As String(,)
        Dim aTemp(,) As String ' Array to hold info pr. item
        Dim bFound As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim iCounter As Integer
        Dim iArrayCounter As Integer
        Dim sAccount As String

        iArrayCounter = -1
        For Each oInvoice In opayment.Invoices
            If oInvoice.MATCH_Final Then

                sAccount = ""
                ' Open-invoice matches post to sNoMatchAccount instead of a customer number.
                If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.OpenInvoice Then
                    sAccount = sNoMatchAccount
                Else
                    sAccount = oInvoice.CustomerNo
                End If

                ' True means a new column is needed; it becomes False once an existing column
                ' absorbs the amount.
                bFound = True
                If vb_Utils.Array_IsEmpty(aTemp) Then
                    bFound = True
                Else
                    For iCounter = 0 To UBound(aTemp, 2)
                        If sAccount = aTemp(0, iCounter) Then
                            ' Add to current array item
                            aTemp(1, iCounter) = (CDbl(aTemp(1, iCounter)) + oInvoice.MON_InvoiceAmount).ToString
                            bFound = False
                            Exit For
                        End If
                    Next iCounter
                End If

                If bFound Then
                    'Resize array
                    iArrayCounter = iArrayCounter + 1
                    ' ReDim Preserve can only grow the last dimension, so each account is a
                    ' column.
                    ReDim Preserve aTemp(1, iArrayCounter)
                    aTemp(0, iArrayCounter) = sAccount
                    aTemp(1, iArrayCounter) = oInvoice.MON_InvoiceAmount.ToString
                End If

            End If
        Next oInvoice

        ' If no invoice is final, aTemp is never dimensioned and Nothing is returned.
        Return aTemp

    End Function

#End Region

End Module
