' Turns one fixed-position payment record, already held in sImportLineBuffer, into a payment with
' a single invoice, then reads the next record and returns it to the caller. The payment's date,
' client, account, amount and references are cut from set character positions. Client "47" takes
' the Swedish SEK path and every other client takes the Danish DKK path. Each path builds the
' partner account from a lookup pair: part B is found first, and part A is then chosen from the
' client and part B. Option Compare Text makes every string comparison and Select Case below
' compare as text.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic

Partial Public Class Payment

    'Public Properties

    Private Function ReadValrobexJDE_F2100_SE_DK() As String
        Dim bx As Boolean
        Dim bDailyTransfer As Boolean = False
        Dim bBatchOK As Boolean = True
        Dim bPaymentOK As Boolean
        Dim bInvoiceOK As Boolean
        Dim oInvoice As Invoice
        Dim sLine As String
        Dim sPartA As String
        Dim sPartB As String

        Do While True

            bx = False
            bPaymentOK = False
            bInvoiceOK = False

            ' Adds exactly one invoice per record, with an empty key, and links it to the same
            ' file and profile as the payment.
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            sPayType = "F2100"
            sUnique_ERPID = "21"
            sStatusText = "HB01"
            oInvoice.InvoiceNo = "F21"
            ' Positions 5–10 hold the date as DDMMYY, and the code rearranges them to "20" & YY &
            ' MM & DD. So "DDMMYY" becomes "20YYMMDD" before it is parsed.
            dDate_Payment = StringToDate("20" & Mid(sImportLineBuffer, 9, 2) & Mid(sImportLineBuffer, 7, 2) & Mid(sImportLineBuffer, 5, 2))
            dDATE_Value = dDate_Payment
            ' The client code at positions 15–16 selects both the currency and, further down, the
            ' Swedish or Danish account lookup. Any value other than "47", including an unknown
            ' one, is treated as Danish.
            sI_Client = Mid(sImportLineBuffer, 15, 2)
            If sI_Client = "47" Then
                'Swedish payments in SEK
                MON_InvoiceCurrency = "SEK"
            Else
                'Danish payments in DKK
                MON_InvoiceCurrency = "DKK"
            End If
            sE_Account = Mid(sImportLineBuffer, 21, 6)
            'Set TFKA.exported to True if sE_Account = on the list below
            '204500
            '204600
            '209800
            '209900
            '251000
            '252000
            '253000
            '254500
            '254600
            '259900
            '579901
            ' UPDATES
            ' 20.02.2019 Added accounts starting with 25 (well outside the original list)
            ' 14.02.2020 Added accounts starting with 57 (well outside the original list)
            ' NOTES: Some of the specific are within the "25-group", but some are not
            If sE_Account = "204500" Or sE_Account = "204600" Or sE_Account = "209800" Or sE_Account = "209900" Or sE_Account = "251000" Or sE_Account = "252000" Or sE_Account = "253000" Or sE_Account = "254500" Or sE_Account = "254600" Or sE_Account = "259900" Or sE_Account = "579901" Then
                ' This code only ever sets bExported to True. An account that matches nothing
                ' keeps whatever value bExported already had.
                bExported = True
            End If
            ' Both ranges are compared with Val, so an account such as "251234" is flagged even
            ' though it is not in the explicit list. Among the listed accounts, only 204500,
            ' 204600, 209800 and 209900 rely on the list test above.
            If Val(sE_Account) >= 250000 And Val(sE_Account) <= 259999 Then
                bExported = True
            ElseIf Val(sE_Account) >= 570000 And Val(sE_Account) <= 579999 Then
                bExported = True
            End If

            ' Takes 13 characters from position 31. The same converted value is used as the
            ' invoice amount, the payment amount and the transferred amount.
            nMON_InvoiceAmount = ConvertToAmount(Mid(sImportLineBuffer, 31, 13), "", ",", True, False)
            nMON_TransferredAmount = nMON_InvoiceAmount
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

            sREF_EndToEnd = Mid(sImportLineBuffer, 57, 24)
            sE_AccountPrefix = Mid(sImportLineBuffer, 81, 4)
            ' Positions 85–94 are trimmed, and then only the last 8 characters are kept. For
            ' example, "AB12345678" becomes "12345678". A shorter value is kept whole.
            sREF_Own = Mid(sImportLineBuffer, 85, 10).Trim()
            'Pick the last 8 characters of REF_Own
            sREF_Own = Right(sREF_Own, 8)

            'Set the rest of Partner account
            If sI_Client = "47" Then 'Valrobex Cessioner i Sverige SEK

                sPartB = ValrobexJDE_F2100_PartB_SE(sE_Account)
                sPartA = ValrobexJDE_F2100_PartA_SE(sI_Client, sPartB)
                ' The partner account is PartA padded to 8, then "+", then PartB. Because some
                ' PartB values already contain "+", the result can have two separators, for
                ' example "40-15220+…" or "47      +17186+296".
                sE_Account = PadRight(sPartA, 8, " ") & "+" & sPartB

            Else 'Valrobex Cessioner i Denmark DKK

                'Part A - BankgiroNo, always 8 characters
                sPartB = ValrobexJDE_F2100_PartB_DK(sI_Client, sE_Account)
                ' Example: client "30" with account "150000" gives PartB "30891". That sorts at or
                ' above "30000", so PartA is "40-24106", and the account becomes "40-24106+30891".
                sPartA = ValrobexJDE_F2100_PartA_DK(sI_Client, sPartB)
                sE_Account = PadRight(sPartA, 8, " ") & "+" & sPartB

            End If

            ' These flags are set unconditionally, so the account check and the read of the next
            ' record below run on every call.
            bx = True
            bPaymentOK = True
            bInvoiceOK = True

            If bInvoiceOK Then

                sI_Account = "1"
                If bProfileInUse Then
                    ' The account check is only done when a profile is active. Its result chooses
                    ' the output file ID, using sREF_Own as cut above.
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If

            End If

            If bx Then 'Last Paymentline belongs to the former payment
                ' The next record is read into the buffer here, and the function returns it. The
                ' caller therefore receives the first line that has not yet been processed, not
                ' the line that was just handled.
                sImportLineBuffer = ReadRecords.Read_ValrobexJDE_F2100_Record(oFile)
            End If

            ' The loop body runs exactly once. Exit Do leaves it after a single record.
            Exit Do
        Loop
        ReadValrobexJDE_F2100_SE_DK = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Chooses the Danish PartA by client. The test on PartB is a text comparison, not a numeric
    ''' one, so "29801" and "27786+285" sort below "30000" and give "50". Values such as "30895+286"
    ''' or "55811" sort at or above it and give the client's 40-series account. Any client other
    ''' than "30" or "50" gives "err".
    ''' </summary>
    Private Function ValrobexJDE_F2100_PartA_DK(ByVal sI_Client As String, ByVal sPartB As String) As String
        Dim sPartA As String = ""

        Select Case sI_Client
            Case "30"
                If sPartB < "30000" Then
                    sPartA = "50" 'Valrobex Pensjon omregn gj.l.
                Else
                    sPartA = "40-24106"
                End If
            Case "50"
                If sPartB < "30000" Then
                    sPartA = "50" 'Valrobex Pensjon omregn gj.l.
                Else
                    sPartA = "40-24200"
                End If
            Case Else
                sPartA = "err"
        End Select
        ValrobexJDE_F2100_PartA_DK = sPartA
    End Function
    ''' <summary>
    ''' Finds the Danish PartB for an account. Numeric ranges are checked first: 100000–199999 maps
    ''' to "30891" and 200000–299999 maps to "40891", so those accounts never reach the exact-match
    ''' table. Every other account, including text for which Val returns 0, is matched as an exact
    ''' string, and an account that is not listed falls back to "29801".
    ''' </summary>
    Private Function ValrobexJDE_F2100_PartB_DK(ByVal sI_Client As String, ByVal sE_Account As String)
        Dim sPartB As String = ""
        If Val(sE_Account) >= 100000 And Val(sE_Account) <= 199999 Then
            sPartB = "30891"
        ElseIf Val(sE_Account) >= 200000 And Val(sE_Account) <= 299999 Then
            sPartB = "40891"
        Else
            Select Case sE_Account
                Case "401475"
                    sPartB = "55631"
                Case "401903"
                    sPartB = "30895+286"
                Case "401904"
                    sPartB = "54731"
                Case "401914"
                    sPartB = "54731"
                Case "402001"
                    sPartB = "55825"
                Case "402002"
                    sPartB = "55821"
                Case "402003"
                    sPartB = "30895+285"
                Case "402005"
                    sPartB = "55371"
                Case "402104"
                    sPartB = "30895+285"
                Case "402105"
                    sPartB = "30895+287"
                Case "409910"
                    sPartB = "55811"
                Case "409912"
                    sPartB = "55811"
                Case "409919"
                    sPartB = "55811"
                Case "501000"
                    sPartB = "17186+296"
                Case "501100"
                    sPartB = "17186+285"
                Case "501101"
                    sPartB = "17186+286"
                Case "501102"
                    ' This is the only entry whose result depends on the client. For "501102",
                    ' client "50" gets "18522+291" and every other client gets "18465+299".
                    If sI_Client = "50" Then
                        sPartB = "18522+291"
                    Else
                        sPartB = "18465+299"
                    End If
                Case "501110"
                    sPartB = "17186+287"
                Case "501111"
                    sPartB = "17186+288"
                Case "501112"
                    sPartB = "17186+283"
                Case "501201"
                    sPartB = "17186+289"
                Case "520200"
                    sPartB = "17186+290"
                Case "520400"
                    sPartB = "17186+291"
                Case "501301"
                    sPartB = "18465+288"
                Case "520600"
                    sPartB = "17186+292"
                Case "520700"
                    sPartB = "17186+298"
                Case "520701"
                    sPartB = "17186+293"
                Case "520800"
                    sPartB = "17186+294"
                Case "520900"
                    sPartB = "17186+294"
                Case "521200"
                    sPartB = "17131+285"
                Case "540106"
                    sPartB = "56055"
                Case "550204"
                    sPartB = "26186+286"
                Case "550505"
                    '3 Specified payment
                    sPartB = "40896"
                Case "561101"
                    sPartB = "27786+285"
                Case "561102"
                    sPartB = "27786+286"
                Case "561103"
                    sPartB = "27786+287"
                Case "561104"
                    sPartB = "27786+288"
                Case "561105"
                    sPartB = "27786+289"
                Case "561106"
                    sPartB = "27786+290"
                Case "561107"
                    sPartB = "27786+291"
                Case "561108"
                    sPartB = "27786+292"
                Case "561109"
                    sPartB = "27786+293"
                Case "561110"
                    sPartB = "27786+294"
                Case "561111"
                    sPartB = "27786+295"
                Case "561112"
                    sPartB = "27786+296"
                Case "561113"
                    sPartB = "27786+297"
                Case "561114"
                    sPartB = "27786+298"
                Case "561115"
                    sPartB = "27786+299"
                Case "561116"
                    sPartB = "27787+285"
                Case "561117"
                    sPartB = "27787+286"
                Case "561118"
                    sPartB = "27787+287"
                Case "601001"
                    sPartB = "17186+299"
                Case "602001"
                    sPartB = "27366+287"
                Case "603001"
                    sPartB = "27366+286"
                Case "604230"
                    sPartB = "27365+285"
                Case "604231"
                    sPartB = "27365+286"
                Case "604234"
                    sPartB = "27365+287"
                Case "604235"
                    sPartB = "27365+288"
                Case "604236"
                    sPartB = "27365+289"
                Case "604238"
                    sPartB = "27365+290"
                Case "604240"
                    sPartB = "27365+291"
                Case "604260"
                    sPartB = "27365+292"
                Case "604300"
                    sPartB = "27364"
                Case "604301"
                    sPartB = "27364+285"
                Case "604410"
                    sPartB = "27361+285"
                Case "604430"
                    sPartB = "27361+286"
                Case "604431"
                    sPartB = "27361+287"
                Case "604432"
                    sPartB = "27361+290"
                Case "604434"
                    sPartB = "27361+288"
                Case "604450"
                    sPartB = "27361+295"
                Case "741001"
                    sPartB = "27363+285"
                Case "741002"
                    sPartB = "27362+287"
                Case "741003"
                    sPartB = "27363+286"
                Case "741201"
                    sPartB = "27363+287"
                Case "743004"
                    sPartB = "27363+288"
                Case "745801"
                    sPartB = "27363+289"
                ' An account of "0" gives the same result as the Case Else fallback.
                Case "0"
                    sPartB = "29801"
                Case Else
                    sPartB = "29801"
            End Select
        End If

        ValrobexJDE_F2100_PartB_DK = sPartB

    End Function
    ''' <summary>
    ''' Chooses the Swedish PartA. It is only called from the client "47" branch, so Case Else is
    ''' not reached from the code above. As in the Danish version, "&lt; 30000" is a text
    ''' comparison: "17186+296" gives "47", while "56051", "55821" and any other value at or above
    ''' "30000" each map to a 40-series account.
    ''' </summary>
    Private Function ValrobexJDE_F2100_PartA_SE(ByVal sI_Client As String, ByVal sPartB As String) As Object
        Dim sPartA As String = ""

        Select Case sI_Client
            Case "47"
                If sPartB < "30000" Then
                    sPartA = "47"
                Else
                    If sPartB = "56051" Then
                        sPartA = "40-15220"
                    ElseIf sPartB = "55821" Then
                        sPartA = "40-15212"
                    Else
                        sPartA = "40-25100"
                    End If
                End If
            Case Else
                sPartA = "err"
        End Select

        ValrobexJDE_F2100_PartA_SE = sPartA

    End Function

End Class
