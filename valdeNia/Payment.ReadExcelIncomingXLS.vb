' Turns one payment row of an Excel sheet into a Payment with its Invoice, choosing the column
' layout by oCargo.Special. The row arrives already flattened into the semicolon-delimited
' sImportLineBuffer. Each branch fills the Payment fields (accounts, dates, amounts, currencies,
' names, references) and adds an Invoice to oInvoices. It then reads further rows through
' ReadLineFromExcel, so the buffer handed back is the first row this payment did not consume.
' Option Compare Text makes the string comparisons here case-insensitive, including the Select
' Case on oCargo.Special and the reference matching in the SISMO grouping loop. Once a branch has
' produced invoice data, CheckAccountNo chooses the output file id when a profile is in use.
Option Compare Text

Imports System.Math
Imports Scripting
Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess
Imports valdeNia.Constants
Imports System.Reflection


Partial Public Class Payment

    ''' <summary>
    ''' Returns the row that follows the consumed rows, or the unchanged buffer for an unknown
    ''' layout, so the caller can start the next payment from it. In the BOOTS_OCR branch it can
    ''' also return an empty string.
    ''' </summary>
    Private Function ReadExcel_IncomingXLS() As String

        'This function is created to read the files created by the new system for payment entry in SADS, and the electronichandling of invoices. Autumn/Winter 08/09
        'The Excel file starts in row 26 in Sheet 1.

        Dim oFreetext As Freetext
        Dim sName As String
        Dim sCity As String
        Dim bx As Boolean
        Dim bAdr As Boolean
        Dim bName As Boolean
        Dim bInvoiceData As Boolean
        Dim oInvoice As Invoice
        Dim bFirst As Boolean
        ' Scratch string reused for dates, amounts, bank references and free text, not only
        ' accounts.
        Dim sTmpAccount As String
        Dim bAccountOK As Boolean
        ' Row argument passed to ReadLineFromExcel by the SISMO and HELSE branches; the other
        ' branches pass literal values instead.
        Dim lRowPointer As Long
        Dim oneNiceLine As String
        Dim sPreviousREF_Own As String
        Dim iLoop As Integer

        sName = ""
        bx = False
        bName = False
        bAdr = False
        bInvoiceData = False

        'Relocate the row pointer in the Excel-file to the preferred row
        Select Case oCargo.Special
            ' Only these three layouts set lRowPointer and sFormatType; every other value leaves
            ' both untouched.
            Case "SISMO"
                lRowPointer = 26
                sFormatType = "Excel_IncomingXLS"
            Case "HELSE_FONNA_NETS", "HELSE_STAVANGER_BAX"
                lRowPointer = 27
                sFormatType = "Excel_IncomingXLS"
            Case Else

        End Select

        ' Each branch assumes sImportLineBuffer already holds the payment row that the caller
        ' read.
        Select Case oCargo.Special
            Case "SISMO"

                sPayType = "D"
                sPayCode = "601"

                ' Column 1 becomes the own reference, which the grouping loop below compares with
                ' each following row.
                sREF_Own = xDelim(sImportLineBuffer, ";", 1, "", "", "").Trim
                sI_Account = xDelim(sImportLineBuffer, ";", 5, "", "", "").Trim
                sE_Account = xDelim(sImportLineBuffer, ";", 6, "", "", "").Trim

                sTmpAccount = ""
                sTmpAccount = xDelim(sImportLineBuffer, ";", 7, "", "", "").Trim
                ' Column 7 is an Excel serial day count added to the 1899-12-30 base, so a cell
                ' value of 2 lands two days after the base; AddDays converts the string to Double
                ' implicitly, and any fraction adds a time of day.
                dDate_Payment = DateSerial(CInt("1899"), CInt("12"), CInt("30")).AddDays(sTmpAccount)
                sTmpAccount = xDelim(sImportLineBuffer, ";", 8, "", "", "").Trim
                nMON_InvoiceAmount = ConvertToAmount(sTmpAccount, "", ",", False, False)
                ' The single amount is copied into transferred, account and originally paid
                ' amounts, so all four agree for a one-currency payment.
                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 9, "", "", "").Trim
                sMON_TransferCurrency = sMON_InvoiceCurrency
                sMON_AccountCurrency = sMON_InvoiceCurrency
                Me.nMON_AccountExchRate = 100

                sTmpAccount = xDelim(sImportLineBuffer, ";", 15, "", "", "").Trim
                dDATE_Value = DateSerial(CInt("1899"), CInt("12"), CInt("30")).AddDays(sTmpAccount)
                ' Column 16 may carry two bank references joined by "/": "123/456" gives REF_Bank1
                ' "123" and REF_Bank2 "456"; without a slash the whole value goes to REF_Bank1 and
                ' REF_Bank2 keeps its earlier value.
                sTmpAccount = xDelim(sImportLineBuffer, ";", 16, "", "", "").Trim
                If Not EmptyString(sTmpAccount) Then
                    If sTmpAccount.Contains("/") Then
                        sREF_Bank1 = xDelim(sTmpAccount, "/", 1, "", "", "")
                        sREF_Bank2 = xDelim(sTmpAccount, "/", 2, "", "", "")
                    Else
                        sREF_Bank1 = sTmpAccount
                    End If
                End If
                sI_Name = xDelim(sImportLineBuffer, ";", 17, "", "", "").Trim
                sI_Adr1 = xDelim(sImportLineBuffer, ";", 18, "", "", "").Trim
                sI_Adr2 = xDelim(sImportLineBuffer, ";", 19, "", "", "").Trim
                sI_Adr3 = xDelim(sImportLineBuffer, ";", 20, "", "", "").Trim
                ' Column 21 is used as the third address line only when column 20 is empty.
                If EmptyString(sI_Adr3) Then
                    sI_Adr3 = xDelim(sImportLineBuffer, ";", 21, "", "", "").Trim
                End If
                ' A third address line longer than five characters that starts with four digits is
                ' split into zip and city: "4001 STAVANGER" gives zip "4001" and city "STAVANGER",
                ' and the line is cleared.
                If sI_Adr3.Length > 5 Then
                    If vbIsNumeric(sI_Adr3.Substring(0, 4), "0123456789") Then
                        sI_Zip = sI_Adr3.Substring(0, 4)
                        sI_City = sI_Adr3.Substring(4).Trim
                        sI_Adr3 = ""
                    End If
                End If

                sE_Name = xDelim(sImportLineBuffer, ";", 22, "", "", "").Trim
                sE_Adr1 = xDelim(sImportLineBuffer, ";", 23, "", "", "").Trim
                sE_Adr2 = xDelim(sImportLineBuffer, ";", 24, "", "", "").Trim
                sE_Adr3 = xDelim(sImportLineBuffer, ";", 25, "", "", "").Trim
                If EmptyString(sE_Adr3) Then
                    sE_Adr3 = xDelim(sImportLineBuffer, ";", 26, "", "", "").Trim
                End If
                ' The payer side tries a five-digit zip first: "12345 CITY" gives zip "12345".
                ' "4001 CITY" fails that test because its fifth character is a space, so it falls
                ' back to the four-digit split.
                If sE_Adr3.Length > 5 Then
                    If vbIsNumeric(sE_Adr3.Substring(0, 5), "0123456789") Then
                        sE_Zip = sE_Adr3.Substring(0, 5)
                        sE_City = sE_Adr3.Substring(5).Trim
                        sE_Adr3 = ""
                    Else
                        'PE12627
                        If vbIsNumeric(sE_Adr3.Substring(0, 4), "0123456789") Then
                            sE_Zip = sE_Adr3.Substring(0, 4)
                            sE_City = sE_Adr3.Substring(4).Trim
                            sE_Adr3 = ""
                        End If
                    End If
                End If

                bAdr = False
                bInvoiceData = True
                ' Only one invoice is created for a SISMO payment; follow-on rows add only free
                ' text to it.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = Me.oFile
                oInvoice.VB_Profile = Me.oProfile
                oInvoice.ImportFormat = Me.iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, lRowPointer, 99999999)

                ' Follow-on rows belong to this payment while column 1 equals sREF_Own and column
                ' 3 converts with CDbl to a value above zero. The first row that fails either test
                ' stays in the buffer and is returned. After 100 matched rows the row just read is
                ' returned unchecked.
                For iLoop = 1 To 100
                    If Not sREF_Own = xDelim(sImportLineBuffer, ";", 1, "", "", "").Trim Then
                        Exit For
                    End If
                    If Not CDbl(xDelim(sImportLineBuffer, ";", 3, "", "", "").Trim) > 0 Then
                        Exit For
                    End If

                    'Start reading and adding more invoices
                    sTmpAccount = ""
                    sTmpAccount = xDelim(sImportLineBuffer, ";", 4, "", "", "").Trim
                    If Not EmptyString(sTmpAccount) Then
                        ' Column 4 text longer than 40 characters is split once. A 95-character
                        ' text becomes lines of 40 and 55 characters; the remainder is not split
                        ' again.
                        If sTmpAccount.Length > 40 Then
                            oFreetext = oInvoice.Freetexts.Add("")
                            oFreetext.Text = sTmpAccount.Substring(0, 40)
                            oFreetext = oInvoice.Freetexts.Add("")
                            oFreetext.Text = sTmpAccount.Substring(40)
                        Else
                            oFreetext = oInvoice.Freetexts.Add("")
                            oFreetext.Text = sTmpAccount
                        End If
                    End If
                    sImportLineBuffer = ReadLineFromExcel(oXLWSheet, lRowPointer, 99999999)
                Next

            ' One row per payment: the row read at the end of this branch is returned without any
            ' grouping check.
            Case "HELSE_FONNA_NETS"
                ' File layout:
                '1          Resultatupload
                '2          <blank>
                '3          BETALER_FRA_BANK                    Tekst (t35)
                sPayType = "D"
                sPayCode = "610"
                ' Column 1 goes to the bank reference and column 3 to the payer name.
                sREF_Bank1 = xDelim(sImportLineBuffer, ";", 1, "", "", "").Trim
                sE_Name = xDelim(sImportLineBuffer, ";", 3, "", "", "").Trim
                '4          BETALER_FRA_NUMMER                  Heltall (n16)
                '5          BETALINGSDATO                       Dato (d11)
                sTmpAccount = ""
                sTmpAccount = xDelim(sImportLineBuffer, ";", 5, "", "", "").Trim
                ' A 10-character date in DD.MM.YYYY positions is rearranged to YYYYMMDD for
                ' StringToDate; any other length falls back to today's date without a time part.
                If sTmpAccount.Length = 10 Then
                    dDate_Payment = StringToDate(sTmpAccount.Substring(6, 4) & sTmpAccount.Substring(3, 2) & sTmpAccount.Substring(0, 2))
                Else
                    dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                End If
                ' Value date is always the payment date in this layout.
                dDATE_Value = dDate_Payment
                '6          BESKRIVELSE                         Tekst (t35)
                '7          REF_MOTTAKER1                       Tekst (t35)
                '8          REF_MOTTAKER2                       Tekst (t35))
                sREF_Own = xDelim(sImportLineBuffer, ";", 8, "", "", "").Trim
                '9          REF_VÅR                             Tekst (t35)
                '10         MOTTAKER_NUMMER                        Heltall (n16)
                sI_Account = xDelim(sImportLineBuffer, ";", 10, "", "", "").Trim.Replace(".", "")
                '11         VALUTA_KODE                         Tekst (t3)
                sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 11, "", "", "").Trim
                ' The column 11 currency is used for all three currency fields, with no
                ' conversion.
                sMON_TransferCurrency = sMON_InvoiceCurrency
                sMON_AccountCurrency = sMON_InvoiceCurrency
                nMON_AccountExchRate = 100
                '12         BELØP                               Desimaltall (n18,2)
                sTmpAccount = xDelim(sImportLineBuffer, ";", 12, "", "", "").Trim
                ' Column 12 amount, converted the same way as in SISMO and copied into the other
                ' three amount fields.
                nMON_InvoiceAmount = ConvertToAmount(sTmpAccount, "", ",", False, False)
                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                '13         TRANSAKSJONSKURS                    Desimaltall (n7,4)
                '14         STATUSGRUNNLAG                      Tekst (t35)
                '15         BETALERS_REF                        Tekst (t35)
                '16         VÅR_REF                             Tekst (t35)
                '17         TERMINAL_ID                         Tekst (t35)
                '18         TERMINALINNHAVER_BUTIKK_NAVN        Tekst (t35)
                '19         BUTIKK_ADRESSE                      Tekst (t35)
                '20         BUTIKK_POSTNR_POSTSTED              Tekst (t35)
                '21         BUTIKK_LAND_KODE                    Tekst (t3)
                '22         MERCHANT_ID                         Tekst (t15)
                '23         MERCHANT_PANSHA                     Tekst (t80)
                '24         KORTUTSTEDER_BANK_ID                Tekst (t35)
                '25         EKSTERN_REF                         Tekst (t35)
                '26         BATCH_NR                            Tekst (t35)
                '27         AUT_KODE                            Tekst (t35)
                '28         STAN                                Tekst (t35)
                '29         ANTALL_VALUTA                       Tekst (t35)
                '30         TYPE_VALUTA                         Tekst (t35)

                bAdr = False
                bInvoiceData = True
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = Me.oFile
                oInvoice.VB_Profile = Me.oProfile
                oInvoice.ImportFormat = Me.iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount

                ' A non-empty column 15 becomes the invoice Unique_Id. Otherwise three labelled
                ' free texts are built from columns 2, 13 and 17.
                If Not EmptyString(xDelim(sImportLineBuffer, ";", 15, "", "", "").Trim) Then
                    oInvoice.Unique_Id = xDelim(sImportLineBuffer, ";", 15, "", "", "").Trim
                Else
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "Kortnummer: " & xDelim(sImportLineBuffer, ";", 2, "", "", "").Trim
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "Aut.ref: " & xDelim(sImportLineBuffer, ";", 13, "", "", "").Trim
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "STAN: " & xDelim(sImportLineBuffer, ";", 17, "", "", "").Trim
                End If

                ' Reads the next row for the caller; nothing else from it is checked here.
                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, lRowPointer, 99999999)

            ' Same shape as HELSE_FONNA_NETS with most columns shifted one to the left. The
            ' receiving account comes from oCargo rather than from the row.
            Case "HELSE_STAVANGER_BAX"
                ' File layout:
                '1          Resultatupload
                '2          <Blank
                '3          BETALER_FRA_BANK                    Tekst (t35)
                sPayType = "D"
                sPayCode = "610"
                sREF_Bank1 = xDelim(sImportLineBuffer, ";", 1, "", "", "").Trim
                sE_Name = xDelim(sImportLineBuffer, ";", 3, "", "", "").Trim
                '4          BETALER_FRA_NUMMER                  Heltall (n16)
                '5          BETALINGSDATO                       Dato (d11)
                sTmpAccount = ""
                sTmpAccount = xDelim(sImportLineBuffer, ";", 4, "", "", "").Trim
                ' There is no length test here: column 4 must have at least 10 characters, in the
                ' same DD.MM.YYYY positions, for the Substring calls to succeed.
                dDate_Payment = StringToDate(sTmpAccount.Substring(6, 4) & sTmpAccount.Substring(3, 2) & sTmpAccount.Substring(0, 2))
                dDATE_Value = dDate_Payment
                'BESKRIVELSE                         Tekst (t35)
                'REF_MOTTAKER1                       Tekst (t35)
                'REF_MOTTAKER2                       Tekst (t35)
                sREF_Own = xDelim(sImportLineBuffer, ";", 7, "", "", "").Trim
                'REF_VÅR                             Tekst (t35)
                '10         MOTTAKER_NUMMER                        Heltall (n16)
                sI_Account = oCargo.I_Account
                '11         VALUTA_KODE                         Tekst (t3)
                sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 10, "", "", "").Trim
                sMON_TransferCurrency = sMON_InvoiceCurrency
                sMON_AccountCurrency = sMON_InvoiceCurrency
                nMON_AccountExchRate = 100
                '12         BELØP                               Desimaltall (n18,2)
                sTmpAccount = xDelim(sImportLineBuffer, ";", 11, "", "", "").Trim
                nMON_InvoiceAmount = ConvertToAmount(sTmpAccount, "", ",", False, False)
                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                '13         TRANSAKSJONSKURS                    Desimaltall (n7,4)
                '14         STATUSGRUNNLAG                      Tekst (t35)
                '15         BETALERS_REF                        Tekst (t35)
                '16         VÅR_REF                             Tekst (t35)
                '17         TERMINAL_ID                         Tekst (t35)
                '18         TERMINALINNHAVER_BUTIKK_NAVN        Tekst (t35)
                '19         BUTIKK_ADRESSE                      Tekst (t35)
                '20         BUTIKK_POSTNR_POSTSTED              Tekst (t35)
                '21         BUTIKK_LAND_KODE                    Tekst (t3)
                '22         MERCHANT_ID                         Tekst (t15)
                '23         MERCHANT_PANSHA                     Tekst (t80)
                '24         KORTUTSTEDER_BANK_ID                Tekst (t35)
                '25         EKSTERN_REF                         Tekst (t35)
                '26         BATCH_NR                            Tekst (t35)
                '27         AUT_KODE                            Tekst (t35)
                '28         STAN                                Tekst (t35)
                '29         ANTALL_VALUTA                       Tekst (t35)
                '30         TYPE_VALUTA                         Tekst (t35)

                bAdr = False
                bInvoiceData = True
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = Me.oFile
                oInvoice.VB_Profile = Me.oProfile
                oInvoice.ImportFormat = Me.iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount

                ' Column 14 becomes the invoice Unique_Id when present; otherwise free texts are
                ' built from columns 2, 12 and 16.
                If Not EmptyString(xDelim(sImportLineBuffer, ";", 14, "", "", "").Trim) Then
                    oInvoice.Unique_Id = xDelim(sImportLineBuffer, ";", 14, "", "", "").Trim
                Else
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "Kortnummer: " & xDelim(sImportLineBuffer, ";", 2, "", "", "").Trim
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "Aut.ref: " & xDelim(sImportLineBuffer, ";", 12, "", "", "").Trim
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "STAN: " & xDelim(sImportLineBuffer, ";", 16, "", "", "").Trim
                End If

                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, lRowPointer, 99999999)

            ' The account and payment date come from oCargo; the row supplies only the reference
            ' and the amount.
            Case "BOOTS_OCR"

                sI_Account = oCargo.I_Account

                'We don't have to worry about Level numbers and Grouping, as no more than one invoice is valid after the payment line
                dDate_Payment = StringToDate(oCargo.DATE_Payment)
                ' Column 2 is rounded to two decimals and scaled by 100, so 123.456 becomes 123.46
                ' and then 12346.
                nMON_InvoiceAmount = Round(CDbl(Trim(xDelim(sImportLineBuffer, ";", 2, "", "", ""))), 2) * 100
                sMON_InvoiceCurrency = "NOK"
                nMON_TransferredAmount = nMON_InvoiceAmount
                sMON_TransferCurrency = "NOK"
                Me.nMON_AccountExchRate = 100
                Me.nMON_LocalExchRate = 100
                sPayType = "D"
                sPayCode = "150"
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = Me.oFile
                oInvoice.VB_Profile = Me.oProfile
                oInvoice.ImportFormat = Me.iImportFormat
                ' Column 1 becomes the invoice Unique_Id, trimmed.
                oInvoice.Unique_Id = Trim(xDelim(sImportLineBuffer, ";", 1, "", "", ""))
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount

                ' Skips rows whose trimmed column 1 is not numeric, including blank rows, and
                ' stops at the first numeric one, which is returned as the next payment row.
                iLoop = 0
                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 2, 99999999)
                Do
                    ' skip lines until we find a record with a numeric first column
                    If Not IsNumeric(Trim(xDelim(sImportLineBuffer, ";", 1, "", "", ""))) Then
                        iLoop += 1
                        sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 2, 99999999)
                        ' On the 51st consecutive non-numeric row the buffer is cleared, so the
                        ' caller receives an empty string.
                        If iLoop > 50 Then
                            ' if nothing found innen 50 lines, it's a failure
                            sImportLineBuffer = ""
                            bx = False
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop

                bInvoiceData = True
                bAdr = False

            Case "VEGFINANS_EXCELTOCREMUL"

                ' Dots and spaces are stripped from both accounts, so "1234.56 78901" becomes
                ' "12345678901".
                Me.sI_Account = (Replace(Replace(Trim(xDelim(sImportLineBuffer, ";", 3, "", "", "")), ".", ""), " ", ""))
                Me.sE_Account = (Replace(Replace(Trim(xDelim(sImportLineBuffer, ";", 4, "", "", "")), ".", ""), " ", ""))

                ' The payer name is a fixed literal, not read from the row.
                Me.sE_Name = "Betalers navn"

                ' empty invoice thats going to be used as payment 
                ' ----------------------------------------------------------
                dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                dDATE_Value = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                ' Column 2 is scaled by 100 and rounded to a whole number: 150.5 becomes 15050.
                nMON_InvoiceAmount = Round(CDbl(xDelim(sImportLineBuffer, ";", 2, "", "", "")) * 100, 0)
                sMON_InvoiceCurrency = "NOK"         ' nok_currency
                sMON_TransferCurrency = "NOK"         ' nok_currency
                Me.nMON_AccountExchRate = 100
                Me.nMON_LocalExchRate = 100
                sPayType = "D"
                sPayCode = "510"

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = Me.oFile
                oInvoice.VB_Profile = Me.oProfile
                oInvoice.ImportFormat = Me.iImportFormat
                ' Unlike BOOTS_OCR, the Unique_Id here is taken from column 1 without trimming.
                oInvoice.Unique_Id = xDelim(sImportLineBuffer, ";", 1, "", "", "")
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount

                iLoop = 0
                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 4, 99999999)

                ' Jumps straight to the test so that the row just read is checked before any
                ' further read.
                bx = True
                GoTo LabelFindValidInvoice

' Loop body: counts an attempt and reads another row, passing 3 as the row argument where the
' first read passed 4.
LabelPaymentLoop:
                iLoop += 1

                ' read new line, line loop on
                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 3, 99999999)

                ' After the 21st read the loop gives up and leaves that last row in the buffer to
                ' be returned.
                If iLoop > 20 Then
                    ' fail if more than 20 iterations... probable stuck or bogus situation
                    bx = False
                    GoTo ExitPaymentLoop
                End If


                ' 1. if current read line is null, go to next
                ' ----------------------------------------------
LabelFindValidInvoice:
                ' A missing or empty column 1 equals vbNullString in VB string comparison, so
                ' blank rows are skipped; the first row with anything in column 1 ends the search.
                If xDelim(sImportLineBuffer, ";", 1, "", "", "") = vbNullString Then
                    GoTo LabelPaymentLoop
                End If


' Both the found-row path and the give-up path fall through to here.
ExitPaymentLoop:
                bInvoiceData = True
                bAdr = False

                bx = True
                ' These two calls occur only in this branch, after the invoice has been added.
                AddInvoiceAmountOnPayment()
                AddTransferredAmountOnPayment()

            ' A fixed-amount test payment: the account comes from oCargo, and the name and country
            ' come from columns 4 and 3.
            Case "SGF_EQ"
                sI_Account = oCargo.I_Account
                sE_Name = Trim(xDelim(sImportLineBuffer, ";", 4, "", "", ""))
                sE_CountryCode = Trim(xDelim(sImportLineBuffer, ";", 3, "", "", ""))
                dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                dDATE_Value = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                ' Amounts are fixed at 1000 rather than read from the row.
                nMON_InvoiceAmount = 1000
                nMON_TransferredAmount = 1000
                sMON_InvoiceCurrency = "NOK"
                sMON_TransferCurrency = "NOK"
                Me.nMON_AccountExchRate = 100
                Me.nMON_LocalExchRate = 100
                sPayType = "D"
                sPayCode = "601"
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = Me.oFile
                oInvoice.VB_Profile = Me.oProfile
                oInvoice.ImportFormat = Me.iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                oFreetext = oInvoice.Freetexts.Add("")
                oFreetext.Text = "AML testinnbetaling fra Excel"

                iLoop = 0
                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 9, 99999999)

                ' As in VEGFINANS, the row just read is tested before any further read.
                bx = True
                GoTo LabelFindValidSGFLine

LabelSGFLoop:
                iLoop += 1

                ' read new line, line loop on
                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 9, 99999999)

                ' After more than 400 reads the search stops and returns the last row read.
                If iLoop > 400 Then
                    ' fail if more than 400 iterations... probable stuck or bogus situation
                    bx = False
                    GoTo ExitSGFLoop
                End If


                ' 1. if column 4 is empty and column 1 is "!", go to next
                ' ----------------------------------------------
LabelFindValidSGFLine:
                ' Skips a row only when column 4 is empty and column 1 is exactly "!". Any other
                ' row, including a fully blank one, ends the search.
                If Not (xDelim(sImportLineBuffer, ";", 4, "", "", "") <> vbNullString Or xDelim(sImportLineBuffer, ";", 1, "", "", "") <> "!") Then
                    GoTo LabelSGFLoop
                End If


ExitSGFLoop:
                bInvoiceData = True
                bAdr = False

                bx = True

            ' Any other layout leaves the payment fields and buffer as they were, and bInvoiceData
            ' stays False, so the account check below is skipped.
            Case Else

        End Select

        bx = True

        ' The account check runs only for branches that set bInvoiceData, and only when a profile
        ' is in use. CheckAccountNo receives I_Account and the own reference, and its result
        ' selects the output file id.
        If bInvoiceData Then
            ' Check account_info,  if external/internal existing
            If Me.bProfileInUse Then
                Me.iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, Me.oProfile, False)
            End If
        End If

        ' Returns the buffer as each branch left it.
        Return sImportLineBuffer

    End Function

End Class
