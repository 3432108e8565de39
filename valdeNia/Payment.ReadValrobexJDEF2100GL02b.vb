' Converts one fixed-position F2100 ledger record, held in the shared import line buffer, into
' payment fields and one new invoice, then reads the next record and returns it. The two-character
' client code in the record decides the currency, the oCargo value, which account remapping table
' applies and the ExtraD1 posting group. Client 47 follows one set of rules and every other client
' follows another. Most results go into class-level fields rather than locals, and the caller
' reads them after the call. The buffer must therefore already hold the current record on entry.
' Option Compare Text makes the string comparisons in the Select Case blocks ignore case.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.IO

Partial Public Class Payment

    ''' <summary>
    ''' Handles exactly one record per call and returns the line that follows it, for the caller to
    ''' inspect or pass back in.
    ''' </summary>
    Private Function ReadValrobexJDE_F2100_SE_DK_GL02b() As String
        'This function reads a Valrobex SE and DK non ISO format F2100
        'based on file
        '20158555-SEKADV444 F2100.TXT file
        Dim oInvoice As valdeNia.Invoice
        ' The early False is only a reset: the flag is set to True further down on every path, so
        ' the next record is always read.
        Dim bReadLine As Boolean

        Do

            bReadLine = False
            ' Likewise forced to True before it is tested, so the account check depends only on
            ' bProfileInUse.
            Dim bCheckAccount As Boolean = False

            ' Adds a new invoice with an empty key to oInvoices and attaches the same file and
            ' profile the payment uses.
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            ' Payment type, ERP id, status text and invoice number are the same fixed values for
            ' every F2100 record; only the fields below vary with the line.
            sPayType = "F2100"

            sUnique_ERPID = "21"
            sStatusText = "HB01"
            oInvoice.InvoiceNo = "F21"

            ' Characters 5–10 are reassembled in reverse pairs behind a "20" century prefix:
            ' characters 9–10 first, then 7–8, then 5–6, giving an eight-character string for
            ' StringToDate. The value date always equals the payment date.
            dDate_Payment = vb_Utils.StringToDate("20" & Mid(sImportLineBuffer, 9, 2) & Mid(sImportLineBuffer, 7, 2) & Mid(sImportLineBuffer, 5, 2))
            dDATE_Value = dDate_Payment
            ' The client code at positions 15–16 drives everything below. "47" gives SEK and cargo
            ' value "47"; any other code, including "30" and "50", gives DKK and cargo value "50".
            sI_Client = Mid(sImportLineBuffer, 15, 2)
            If sI_Client = "47" Then
                MON_InvoiceCurrency = "SEK"
                oCargo.Temp = "47"
            Else
                MON_InvoiceCurrency = "DKK"
                oCargo.Temp = "50"
            End If
            ' Six characters from position 21. They are remapped below to a seven-digit ledger
            ' account, so after this method the field no longer holds the file value.
            sE_Account = Mid(sImportLineBuffer, 21, 6)
            ' Thirteen characters from position 31 are parsed with a comma as the decimal
            ' separator. The same amount fills the invoice, transferred and invoice-level amounts.
            nMON_InvoiceAmount = vb_Utils.ConvertToAmount(Mid(sImportLineBuffer, 31, 13), "", ",", True, False)
            nMON_TransferredAmount = nMON_InvoiceAmount
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            ' A 24-character reference from position 57; for client 47 it may be overwritten below
            ' with the payment date.
            sREF_EndToEnd = Mid(sImportLineBuffer, 57, 24)

            ' Four characters from position 81 are the starting prefix; client-specific rules
            ' below may replace them with a longer value.
            sE_AccountPrefix = Mid(sImportLineBuffer, 81, 4)

            ' Takes ten characters from position 85, trims blanks, then keeps only the last eight,
            ' so "0012345678" becomes "12345678". This shortened value is passed to the account
            ' check below.
            sREF_Own = Mid(sImportLineBuffer, 85, 10).Trim
            sREF_Own = Right(sREF_Own, 8)

            If sI_Client = "47" Then

                ' bExported is only ever set to True in this block; for accounts not matched here
                ' it keeps whatever value it held before the call.
                Select Case sE_Account
                    Case "204500"
                        bExported = True
                    Case "204600"
                        bExported = True
                    Case "209800"
                        bExported = True
                    Case "209900"
                        bExported = True
                End Select
                ' Val reads the six-character text as a number, and the strict bounds make these
                ' ranges 250000–259999 and 570000–579999.
                If Val(sE_Account) > 249999 And Val(sE_Account) < 260000 Then
                    bExported = True
                ElseIf Val(sE_Account) > 569999 And Val(sE_Account) < 580000 Then
                    bExported = True
                End If

                ' These overrides test the original six-digit file account, before remapping, so
                ' their keys must be file values, not ledger accounts.
                Select Case sE_Account
                    Case "501400" 'GeoMarketing
                        sE_AccountPrefix = "638526-4"
                    Case "501201" 'Brevinnleggingobservr
                        sE_AccountPrefix = "638529-8"
                    Case "501205" 'Brevinnleggingobservr
                        sE_AccountPrefix = "638529-8"
                    Case "501300" 'Brevinnleggingobservr
                        sE_AccountPrefix = "638529-8"
                    Case "521200" 'ScanningAvskrivoppgaver
                        sE_AccountPrefix = "1713102"
                    Case "501000" 'RegninginnSkanning
                        sE_AccountPrefix = "1718620"
                End Select
                ' When the prefix is not empty by EmptyString, the end-to-end reference is
                ' replaced with the payment date as text. The prefix here may be the one read from
                ' the line or one set just above.
                If Not vb_Utils.EmptyString(sE_AccountPrefix) Then
                    sREF_EndToEnd = vb_Utils.DateToString(dDate_Payment)
                End If


                ' Both ranges are tested before the lookup table, so accounts inside them never
                ' reach the Select Case. For example, 204500 lies in 201001–204901 and becomes
                ' 1711275.
                If Val(sE_Account) > 121000 And Val(sE_Account) < 124902 Then
                    'Forsikringstransasjoner avkortes til 1711255
                    sE_Account = "1711255"

                ElseIf Val(sE_Account) > 201000 And Val(sE_Account) < 204902 Then
                    'Forsikringstransasjoner avkortes til 1711275
                    sE_Account = "1711275"

                Else

                    ' Maps single file accounts to ledger accounts, and several codes can share
                    ' one target: 501201, 501205, 501300 and 501400 all give 1858102. Any unlisted
                    ' code, like "0", falls to 2980100.
                    Select Case sE_Account
                        Case "129901"
                            sE_Account = "1711255"
                        Case "209901"
                            sE_Account = "1711275"
                        Case "402001"
                            sE_Account = "1711258"
                        Case "402002"
                            sE_Account = "5582100"
                        Case "402003"
                            sE_Account = "5582500"
                        Case "402006"
                            sE_Account = "1711258"
                        Case "402007"
                            sE_Account = "1718608"
                        Case "501000" 'RegninginnSkanning
                            sE_Account = "1718620"
                        Case "501001" 'Regningsskanning
                            sE_Account = "1713601"
                        Case "501100" 'Observr
                            sE_Account = "1713602"
                        Case "501101" 'Observr
                            sE_Account = "1711275"
                        Case "501200" 'Brevinnleggingobservr
                            sE_Account = "1718607"
                        Case "501201" 'Brevinnleggingobservr
                            sE_Account = "1858102"
                        Case "501205" 'Brevinnleggingobservr
                            sE_Account = "1858102"
                        Case "501300" 'Observr
                            sE_Account = "1858102"
                        Case "501400" 'Geomarketing observr
                            sE_Account = "1858102"
                        Case "520500" 'Scanningoppslagobserver
                            sE_Account = "1713608"
                        Case "520600" 'Scanningoppslagobserver
                            sE_Account = "1713603"
                        Case "520700" 'Scanningoppslagobserver
                            sE_Account = "1713604"
                        Case "520800" 'Scanningoppslagobserver
                            sE_Account = "1713605"
                        Case "520810" 'Scanningoppslagobserver
                            sE_Account = "1713606"
                        Case "521200" 'Scanningoppslagobserver
                            sE_Account = "1713102"
                        Case "532000" 'Scanningoppslagobserver
                            sE_Account = "1713607"
                        Case "540106" 'Detsamme (Betales mot faktura)
                            sE_Account = "5605100"
                        Case "601004"
                            sE_Account = "2754405"
                        Case "609801"
                            sE_Account = "2754406"
                        Case "609802"
                            sE_Account = "2754406"
                        Case "611001"
                            sE_Account = "2612601"
                        Case "611002"
                            sE_Account = "2612313"
                        Case "611004"
                            sE_Account = "2780600"
                        Case "611005"
                            sE_Account = "2612341"
                        Case "611006"
                            sE_Account = "2612341"
                        Case "741000"
                            sE_Account = "1711258"
                        Case "741002"
                            sE_Account = "5561400"
                        Case "0"
                            sE_Account = "2980100"
                        Case Else
                            sE_Account = "2980100"
                            ' May 16, 2007
                            ' This transaction should go to manuel treatment
                    End Select

                End If

                'Set ExtraD1-field for batch posting;
                'Used for sums per client
                If Val(sE_Account) < 3000000 Then
                    ' Any mapped account below 3000000, such as 1711255 or 2980100, is grouped
                    ' under the client code "47".
                    sExtraD1 = "47"
                ElseIf Val(sE_Account) >= 3000000 And Val(sE_Account) <= 5582099 Then
                    sExtraD1 = "40-25100"
                ElseIf Val(sE_Account) = 5582100 Then
                    ' These equality checks come before the 5582101–5605099 range, so 5582500 gets
                    ' "40-15212" even though that range also contains it.
                    sExtraD1 = "40-15212"
                ElseIf Val(sE_Account) = 5582500 Then
                    sExtraD1 = "40-15212"
                ElseIf Val(sE_Account) >= 5582101 And Val(sE_Account) <= 5605099 Then
                    sExtraD1 = "40-25100"
                ElseIf Val(sE_Account) >= 5605100 Then
                    ' 5605100, the target for 540106, lands here as "40-15220". 5561400, from
                    ' 741002, falls in the lower 3000000–5582099 band and gets "40-25100".
                    sExtraD1 = "40-15220"
                ElseIf Val(sE_Account) > 5605100 Then
                    sExtraD1 = "40-25100"
                End If
            Else

                ' For non-47 clients, 501102 and 501110 set a prefix before remapping. For 501102
                ' the prefix depends on client "30" or "50"; any other client keeps the four
                ' characters read from the line.
                If sE_Account = "501102" Then
                    'Scanningoppslagobserver i kreditt
                    If sI_Client = "30" Then
                        sE_AccountPrefix = "81170002121411"
                    ElseIf sI_Client = "50" Then
                        sE_AccountPrefix = "21493495899607"
                    End If
                ElseIf sE_Account = "501110" Then
                    sE_AccountPrefix = "1718613"
                End If
                'Forsikringstransasjoner avkortes til 1711255
                If Val(sE_Account) > 100000 And Val(sE_Account) < 200000 Then
                    sE_Account = "1711255"
                    'Bankgirotransasjoner avkortes til 1711275
                ElseIf Val(sE_Account) > 199999 And Val(sE_Account) < 300000 Then
                    sE_Account = "1711275"

                Else

                    ' Only accounts outside 100001–299999 reach this table: 150000 becomes 1711255
                    ' and 250000 becomes 1711275 above. The same key can map differently than for
                    ' client 47, e.g. 402001 gives 5582500 here but 1711258 there.
                    Select Case sE_Account
                        Case "401475"
                            sE_Account = "5563100"
                        Case "401903"
                            sE_Account = "1711258"
                        Case "401904"
                            sE_Account = "5473100"
                        Case "401914"
                            sE_Account = "5473100"
                        Case "402001"
                            sE_Account = "5582500"
                        Case "402002"
                            sE_Account = "5582100"
                        Case "402003"
                            sE_Account = "1711258"
                        Case "402005"
                            sE_Account = "5537100"
                        Case "402104", "402105"
                            sE_Account = "1711258"
                        Case "409910"
                            sE_Account = "5582500"
                        Case "409912"
                            sE_Account = "5581100"
                        Case "409919"
                            sE_Account = "5581100"
                        Case "501000"
                            sE_Account = "1718620"
                        Case "501100"
                            sE_Account = "1718611" 'Observr
                        Case "501101"
                            sE_Account = "1718612" 'Observr
                        Case "501102"
                            'Scanningoppslagobserver i kreditt
                            If sI_Client = "30" Then
                                ' 501102 splits by client: "30" maps to 1835101, and every other
                                ' non-47 client maps to 1858103.
                                sE_Account = "1835101"
                            Else
                                sE_Account = "1858103"
                            End If
                        Case "501110"
                            sE_Account = "1718613"
                        Case "501111"
                            sE_Account = "1718614"
                        Case "501112"
                            sE_Account = "1718609"
                        Case "501201"
                            sE_Account = "1718615" 'Brevinnleggingobservr
                        Case "520200"
                            'Postsortering
                            sE_Account = "1718616"
                        Case "520400"
                            'Scanningoppslag
                            sE_Account = "1718617"
                        Case "520600"
                            'Scanningoppslag
                            sE_Account = "1718618"
                        Case "520800"
                            'Scanningoppslag
                            sE_Account = "1718619"
                        Case "520900"
                            sE_Account = "1718619"
                        Case "521200"
                            sE_Account = "1713103"
                        Case "540106"
                            ' Detsamme (Betales mot faktura)
                            sE_Account = "5605500"
                        Case "550204"
                            sE_Account = "2618602"
                        Case "550505"
                            sE_Account = "1711278"
                        Case "601001"
                            'Automatisk utstedelse
                            sE_Account = "1718622"
                        Case "602001"
                            'Internkonto for utstedelse
                            sE_Account = "2736603"
                        Case "603001"
                            'Kostnad internt
                            sE_Account = "2736602"
                        Case "604230"
                            sE_Account = "2736501"
                        Case "604231"
                            sE_Account = "2736502"
                        Case "604234"
                            sE_Account = "2736503"
                        Case "604235"
                            sE_Account = "2736504"
                        Case "604236"
                            sE_Account = "2736505"
                        Case "604238"
                            sE_Account = "2736506"
                        Case "604240"
                            sE_Account = "2736507"
                        Case "604260"
                            sE_Account = "2736508"
                        Case "604300"
                            sE_Account = "2736400"
                        Case "604301"
                            sE_Account = "2736401"
                        Case "604410"
                            sE_Account = "2736101"
                        Case "604430"
                            sE_Account = "2736102"
                        Case "604431"
                            sE_Account = "2736103"
                        Case "604432"
                            sE_Account = "2736106"
                        Case "604434"
                            sE_Account = "2736104"
                        Case "604450"
                            sE_Account = "2736110"
                        Case "741001"
                            sE_Account = "2736301"
                        Case "741002"
                            sE_Account = "2736203"
                        Case "741201"
                            sE_Account = "2736302"
                        Case "743004"
                            sE_Account = "2736303"
                        Case "745801"
                            sE_Account = "2736304"
                        Case "0"
                            sE_Account = "2980100"
                        Case Else
                            ' Unlisted codes and "0" both end at 2980100.
                            sE_Account = "2980100"
                            ' May 16, 2007
                            ' This transaction should go to manuel treatment
                    End Select

                End If

                ' Only clients "30" and "50" get an ExtraD1 value, and for any other client code
                ' sExtraD1 keeps its previous value. Below 3000000 both use "50"; higher accounts
                ' get a client-specific group, so 5582500 gives "40-24106" for "30" and "40-24200"
                ' for "50".
                If sI_Client = "30" Then
                    'Set ExtraD1-field for batch posting;
                    'Used for sums per client
                    If Val(sE_Account) < 3000000 Then
                        sExtraD1 = "50"
                    Else
                        sExtraD1 = "40-24106"
                    End If
                ElseIf sI_Client = "50" Then
                    'Set ExtraD1-field for batch posting;
                    'Used for sums per client

                    If Val(sE_Account) < 3000000 Then
                        sExtraD1 = "50"
                    Else
                        sExtraD1 = "40-24200"
                    End If
                End If
            End If


            ' Both flags are forced True here, so the next-line read always happens and the
            ' account check is gated only by bProfileInUse.
            bReadLine = True
            bCheckAccount = True
            If bCheckAccount Then
                ' sI_Account is fixed to "1". The check below receives I_Account and the shortened
                ' own reference, and its result becomes iFilenameOut_ID.
                sI_Account = "1"

                ' Without a profile in use the check is skipped, and iFilenameOut_ID keeps its
                ' previous value.
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' Reading the next record replaces the buffer that every field above was cut from, so
            ' this must stay the last step that uses the current line.
            If bReadLine Then
                'Read next line
                sImportLineBuffer = ReadRecords.Read_ValrobexJDE_F2100_Record(oFile)
            End If

            ' Exit Do ends the loop after one pass, so one call never processes more than one
            ' record.
            Exit Do

        Loop

        ' Returns the newly read line, which is also left in sImportLineBuffer for the caller.
        ReadValrobexJDE_F2100_SE_DK_GL02b = sImportLineBuffer

    End Function

End Class
