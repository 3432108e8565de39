Option Compare Text
Option Strict Off
Option Explicit On

Imports vbAccount
Imports System.Data.SqlClient
Imports valdeNia.BabelFiles

Partial Module bb_utils

    ''' <summary>
    ''' Priority alone returns True whatever the bank; otherwise a "D" payment with a receiver
    ''' account qualifies unless the bank code begins with DNBASG.
    ''' </summary>
    Public Function IsThisMeps(ByVal oPayment As Payment) As Boolean
        Dim b As Boolean = False

        ' Have to check for "Priority payments", and make them Meps:
        If oPayment.Priority = True Then
            b = True
        End If

        ' The first six characters of the code are compared, case-insensitively under
        ' Option Compare Text.
        If Left(oPayment.BANK_SWIFTCode, 6) <> "DNBASG" Then
            If oPayment.PayType = "D" And oPayment.E_Account <> "" Then
                b = True
            End If
        End If
        IsThisMeps = b
    End Function

    Public Function IsThisNachaZENMETRO(ByVal oPayment As Payment) As Boolean
        Dim b As Boolean = False

        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBAUS" And oPayment.PayType <> "I" And oPayment.MON_InvoiceCurrency = "USD" Then
            b = True
            ' Except:
            If oPayment.Cheque > 0 Or oPayment.E_Account = "" Then
                b = False
            ElseIf oPayment.Priority = True Then
                b = False
            ElseIf oPayment.BANK_CountryCode = "CA" Then
                b = False
            ElseIf oPayment.PayCode = "281" Then
                b = False
            End If
        End If
        IsThisNachaZENMETRO = b

    End Function
    Public Function IsThisDNBUSCheck(ByVal oPayment As Payment) As Boolean
        Dim b As Boolean = False

        ' Keep this gate identical to IsThisNachaZENMETRO's.
        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBAUS" And oPayment.PayType <> "I" And oPayment.MON_InvoiceCurrency = "USD" Then
            ' DnBNOR US Check
            If oPayment.Cheque > 0 Or oPayment.E_Account = "" Then
                b = True
            End If
        End If
        IsThisDNBUSCheck = b
    End Function


End Module
