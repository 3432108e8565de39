Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Security.Cryptography
Imports valdeNia.Payment
Imports valdeNia.Bank
Imports System.Data.SqlClient
Imports valdeNia.BabelFiles

Partial Module bb_utils

    Public Function IsThisMeps(ByVal oPayment As valdeNia.Payment) As Boolean

        Dim bReturnValue As Boolean

        bReturnValue = False

        If oPayment.Priority Then
            bReturnValue = True
        End If

        ' This compares the first six characters of the code.
        If Left$(oPayment.BANK_SWIFTCode, 6) = "DNBASG" Then
            ' Dont let Singapore transactions go via MEPS
        ElseIf oPayment.PayType = "D" And oPayment.E_Account <> "" Then
            bReturnValue = True
        End If

        IsThisMeps = bReturnValue

    End Function

    Public Function IsThisNachaZENMETRO(ByVal oPayment As valdeNia.Payment) As Boolean
        ' Is this transfer to ZENMETRO USA, but not a domestic ACH
        Dim bReturnValue As Boolean

        bReturnValue = False

        ' Left$ matches both 8- and 11-character codes and does not fail on shorter ones.
        If Left$(oPayment.BANK_I_SWIFTCode, 6) = "DNBAUS" And oPayment.PayType <> "I" And oPayment.MON_InvoiceCurrency = "USD" Then
            bReturnValue = True
            ' Cheques and payments without an account go to IsThisDNBUSCheck instead, so the two
            ' checks never both return True for one payment.
            If oPayment.Cheque > 0 Or oPayment.E_Account = "" Then
                bReturnValue = False
            ElseIf oPayment.Priority Then
                bReturnValue = False
            ElseIf oPayment.BANK_CountryCode = "CA" Then
                bReturnValue = False
            ElseIf oPayment.PayCode = "281" Then
                bReturnValue = False
            End If
        End If
        IsThisNachaZENMETRO = bReturnValue

    End Function

    Public Function IsThisDNBUSCheck(ByVal oPayment As valdeNia.Payment) As Boolean
        Dim bReturnValue As Boolean

        bReturnValue = False

        ' DNBUS has cheques and payment with credit card
        If Left$(oPayment.BANK_I_SWIFTCode, 6) = "DNBAUS" And oPayment.PayType <> "I" And oPayment.MON_InvoiceCurrency = "USD" Then
            ' This must stay the exact inverse of the exclusion in IsThisNachaZENMETRO, or a payment
            ' could fall into both routes or neither.
            If oPayment.Cheque > 0 Or oPayment.E_Account = "" Then
                bReturnValue = True
            End If
        End If
        IsThisDNBUSCheck = bReturnValue
    End Function

End Module
