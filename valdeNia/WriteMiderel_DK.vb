' Appends one comma-separated record with quoted fields to a text file for each unexported invoice
' of the selected payments. A payment is selected when its VB_FilenameOut_ID equals the requested
' format ID and, in multi-file mode, its I_Account and REF_Own also equal the arguments. The
' function walks BabelFiles, batches, payments and invoices, and first checks a file and then a
' batch for at least one selected payment before writing anything from it. Each record starts with
' a record type code chosen from the payment's type, priority, account and pay code, then fills
' fixed columns, with domestic and foreign (PayType "I") payments using different fields. Option
' Compare Text makes the string tests case-insensitive, so a PayType of "i" counts as foreign.
' Invoices and payments are flagged Exported as they are processed, and any error is rethrown as a
' PaymentException.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic


#Disable Warning BC42105, BC42106, BC42107

Module WriteMiderel_DK
    ''' <summary>
    ''' Returns True once every selected invoice has been written; it never returns False, because a
    ''' failure leaves through the rethrown exception instead. bMultiFiles decides whether
    ''' sI_Account and sOwnRef take part in selection; when it is False only iFormat_ID counts and
    ''' those two arguments are ignored.
    ''' </summary>
    Public Function WriteMiderelUnitel(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean

        'Set a reference to the FileSystemObject.
        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFileSelected As Boolean
        Dim bPaymentSelected As Boolean
        Dim sDate As String
        Dim sIBAN As String
        Dim nAmountFee As Double
        Dim sName As String
        Dim sLine As String
        Dim sCostsAccount As String
        Dim sFreetext As String
        Dim sSP_Account As String
        Dim aInvoiceRef() As String
        Dim sTxt As String
        Dim iNoOfInvoiceRefs As Integer
        Dim bToBeExported As Boolean
        Dim sREF_Own As String
        Dim bSpecialClearing As Boolean
        Dim sStateBankCode As String
        Dim sStateBankText As String
        Dim sStateBankDate As String
        Dim sCurrencyCode As String
        Dim sSWIFTCode As String
        Dim bCalculateUNT As Boolean
        Dim bIsVismaIntegrator As Boolean
        Dim sPayCode As String
        Dim sVBCodeBalanceOff As String
        Dim sI_Name As String
        Dim sE_Name As String

        ' Read once before the loops; it decides whether the own-reference column is built from
        ' customer number, invoice number and name or taken from the invoice's own REF_Own.
        bIsVismaIntegrator = IsThisVismaIntegrator()

        Try

            bCalculateUNT = False
            ' Opens in append mode with create set to True and ASCII (TristateFalse) encoding, so
            ' a missing file is created and repeated calls, for example one per account and own
            ' reference in multi-file mode, add records after earlier ones instead of overwriting
            ' them.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            ' The first pass over a BabelFile only looks for one selected payment in any batch;
            ' the exits in the inner and outer loops stop at the first match, and a file with none
            ' is skipped entirely.
            For Each oBabelFile In oBabelFiles
                bFileSelected = False
                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments
                        ' Selection rule, repeated identically in the batch check and the export
                        ' check below; all three copies must change together, or files, batches
                        ' and payments would be selected by different rules.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles Then
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bFileSelected = True
                                    End If
                                End If
                            Else
                                bFileSelected = True
                            End If
                        End If
                        If bFileSelected Then
                            Exit For
                        End If
                    Next oPayment
                    If bFileSelected Then
                        Exit For
                    End If
                Next oBatch
                If bFileSelected Then
                    For Each oBatch In oBabelFile.Batches
                        ' Reset per batch so that a match in an earlier batch does not carry over.
                        bPaymentSelected = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles Then
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bPaymentSelected = True
                                        End If
                                    End If
                                Else
                                    bPaymentSelected = True
                                End If
                            End If
                            If bPaymentSelected Then
                                Exit For
                            End If
                        Next oPayment

                        ' A batch without a selected payment writes nothing and leaves its
                        ' payments' Exported flags untouched.
                        If bPaymentSelected = False Then
                            bPaymentSelected = False
                        Else

                            For Each oPayment In oBatch.Payments
                                bToBeExported = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles Then
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bToBeExported = True
                                            End If
                                        End If
                                    Else
                                        bToBeExported = True
                                    End If
                                End If
                                If bToBeExported Then
                                    sSP_Account = Left$(oPayment.I_Account, 4)
                                    ' The trimmed debit account is written unchanged in the IBAN
                                    ' column, and the trimmed creditor account becomes the
                                    ' costs-account column.
                                    sIBAN = Trim$(oPayment.I_Account)
                                    sVBCodeBalanceOff = Left$(oPayment.E_Account, 4)
                                    sCostsAccount = Trim$(oPayment.E_Account)
                                    ' Creditor name is cut to 35 characters before trimming.
                                    sName = Trim$(Left$(oPayment.E_Name, 35))

                                    If oPayment.BANK_I_Domestic = True Then
                                        sREF_Own = Trim$(Left$(oPayment.REF_Own, 16))
                                    Else
                                        sREF_Own = Trim$(Left$(oPayment.REF_Own, 20))
                                    End If

                                    ' Falls back to the branch number when no SWIFT code is
                                    ' present; the result appears only in the foreign bank
                                    ' columns.
                                    sSWIFTCode = oPayment.BANK_SWIFTCode
                                    If Len(sSWIFTCode) = 0 Then
                                        sSWIFTCode = oPayment.BANK_BranchNo
                                    End If

                                    For Each oInvoice In oPayment.Invoices
                                        ' Reset per invoice: -1 means no references yet, so the
                                        ' first one added lands at index 0. Redimensioning to one
                                        ' element guarantees that aInvoiceRef(0) exists, which the
                                        ' line builder reads unconditionally; an invoice with no
                                        ' number and no non-blank free text therefore gives an
                                        ' empty field.
                                        iNoOfInvoiceRefs = -1
                                        ReDim aInvoiceRef(0)
                                        ' Invoices already flagged Exported are skipped, so
                                        ' running the export again on the same objects writes no
                                        ' duplicate lines.
                                        If oInvoice.Exported = False Then
                                            ' An invoice number, when present, is the only
                                            ' reference; otherwise each non-blank free-text line
                                            ' becomes one reference, in collection order. Only
                                            ' indexes 0 to 3 and, for record types 45 and 46,
                                            ' indexes 4 to 40 are written, so free text beyond 41
                                            ' lines does not reach the file.
                                            If Not EmptyString(oInvoice.InvoiceNo) Then
                                                iNoOfInvoiceRefs = iNoOfInvoiceRefs + 1
                                                ReDim Preserve aInvoiceRef(iNoOfInvoiceRefs)
                                                aInvoiceRef(iNoOfInvoiceRefs) = Trim$(oInvoice.InvoiceNo)
                                            Else
                                                For Each oFreetext In oInvoice.Freetexts
                                                    If Trim$(oFreetext.Text) <> vbNullString Then
                                                        iNoOfInvoiceRefs = iNoOfInvoiceRefs + 1
                                                        ReDim Preserve aInvoiceRef(iNoOfInvoiceRefs)
                                                        aInvoiceRef(iNoOfInvoiceRefs) = Trim$(oFreetext.Text)
                                                    End If
                                                Next oFreetext
                                            End If
                                            ' Amounts are held in minor units: 123456 gives
                                            ' 1234.56 and 5 gives 0.05, and the pattern adds no
                                            ' thousands separator. Format$ follows the current
                                            ' culture, so a decimal comma is turned into a point
                                            ' two lines further on.
                                            sTxt = Format$(oInvoice.MON_InvoiceAmount / 100, "###0.00")

                                            ' The pay code is translated with the UNITELPC
                                            ' mapping; it is written only on domestic lines and is
                                            ' cleared for FIK special clearing.
                                            sPayCode = bbSetPayCode(oPayment.PayCode, oPayment.PayType, "UNITELPC", True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)

                                            sTxt = Replace(sTxt, ",", ".")

                                            sStateBankCode = oInvoice.STATEBANK_Code
                                            sStateBankText = oInvoice.STATEBANK_Text


                                            ' STATEBANK_DATE is read as year, month and day digits
                                            ' and reordered to month then year; the placeholder
                                            ' 19900101 is replaced with the current month and
                                            ' year.
                                            If oInvoice.STATEBANK_DATE <> "19900101" Then
                                                sStateBankDate = Mid$(oInvoice.STATEBANK_DATE, 5, 2) & Left$(oInvoice.STATEBANK_DATE, 4)
                                            Else
                                                sStateBankDate = Right("0 " & Trim$(Str(Month(Now))), 2) & Trim$(Str(Year(Now)))
                                            End If


                                            ' The payment date is copied as stored into column 33
                                            ' without reformatting.
                                            sDate = oPayment.DATE_Payment
                                            ' Domestic lines are always in DKK; foreign lines use
                                            ' the payment's invoice currency.
                                            If oPayment.PayType <> "I" Then
                                                sCurrencyCode = "DKK"
                                            Else
                                                sCurrencyCode = oPayment.MON_InvoiceCurrency
                                            End If

                                            sI_Name = ""
                                            sE_Name = ""

                                            ' FIK special clearing needs both a FIK pay code and a
                                            ' non-empty Unique_Id. The Unique_Id is split over two
                                            ' later columns: for AB12345, AB goes to the quoted
                                            ' column 50 and 12345 to the next, unquoted, column.
                                            ' Pay code and balance-off code are cleared in this
                                            ' case.
                                            If IsFIK(oPayment.PayCode) And oInvoice.Unique_Id <> vbNullString Then
                                                bSpecialClearing = True
                                                sI_Name = Left$(oInvoice.Unique_Id, 2)
                                                sE_Name = Mid$(oInvoice.Unique_Id, 3)
                                                sPayCode = ""
                                                sVBCodeBalanceOff = ""
                                            Else
                                                bSpecialClearing = False
                                            End If

                                            sLine = ""

                                            ' Domestic record types are 46 for FIK special
                                            ' clearing, 47 when the creditor account is empty, 55
                                            ' for payment to own account or pay code 403, and
                                            ' otherwise 45. Each domestic branch adds one more
                                            ' empty placeholder than the foreign branches, because
                                            ' foreign lines add the bank country code column
                                            ' afterwards, so the later columns line up in both
                                            ' layouts.
                                            If oPayment.PayType <> "I" Then
                                                'Leave suppliers in foreign country as is

                                                If bSpecialClearing Then
                                                    'FIK-liste eks
                                                    sLine = sLine & """0"",""46"""

                                                    sLine = sLine & ","""","""","""","""","""","""","""","""","""""
                                                    sLine = sLine & ","

                                                Else

                                                    If oPayment.E_Account = "" Then
                                                        'Kunden vil ikke oplyse sin kontonummer. Sendes alm. giro i hele beløbet
                                                        sLine = sLine & """0"",""47"""

                                                        sLine = sLine & ","""","""","""","""","""","""","""","""","""""
                                                        sLine = sLine & ","

                                                    Else
                                                        If oPayment.ToOwnAccount Or oPayment.PayCode = "403" Then
                                                            'full amount paid as Deposit to Kreditorkonto
                                                            'PayCode = "403"
                                                            sLine = sLine & """0"",""55"""

                                                            sLine = sLine & ","""","""","""","""","""","""","""","""","""""
                                                            sLine = sLine & ","

                                                        Else
                                                            sLine = sLine & """0"",""45"""

                                                            sLine = sLine & ","""","""","""","""","""","""","""","""","""""
                                                            sLine = sLine & ","


                                                        End If
                                                    End If
                                                End If
                                            Else
                                                'Exportere til kreditor i eget land: “51”

                                                If oPayment.Priority = True Then
                                                    ' Haster
                                                    sLine = sLine & """0"",""50"""

                                                    ' The order of the foreign tests matters: priority
                                                    ' wins as 50 over every other case, then
                                                    ' BANK_I_Domestic gives 43, an empty creditor
                                                    ' account 54, own account or pay code 403 with a
                                                    ' SWIFT code starting NDEA 52, other own-account or
                                                    ' 403 payments 51, and all the rest 49.
                                                    sLine = sLine & ","""","""","""","""","""","""","""","""""
                                                    sLine = sLine & ","

                                                ElseIf oPayment.BANK_I_Domestic = True Then
                                                    'Can be used for all suppliers inside Gruppen

                                                    'Eksportere til datterselskab udenlands:
                                                    sLine = sLine & """0"",""43"""

                                                    sLine = sLine & ","""","""","""","""","""","""","""","""""
                                                    sLine = sLine & ","

                                                ElseIf oPayment.E_Account = "" Then
                                                    'Kunden vil ikke oplyse sin kontonummer. Sendes alm. giro i hele beløbet
                                                    sLine = sLine & """0"",""54"""

                                                    sLine = sLine & ","""","""","""","""","""","""","""","""""
                                                    sLine = sLine & ","

                                                ElseIf (oPayment.ToOwnAccount Or oPayment.PayCode = "403") And Left$(oPayment.BANK_SWIFTCode, 4) = "NDEA" Then
                                                    'full amount paid as Deposit to Kreditorkonto
                                                    'Kreditor på eget konto i datterselskab
                                                    sLine = sLine & """0"",""52"""

                                                    ' The NDEA test must stay ahead of the plain
                                                    ' own-account test, which would otherwise catch
                                                    ' these payments first so that 52 would never be
                                                    ' written.
                                                    sLine = sLine & ","""","""","""","""","""","""","""","""""
                                                    sLine = sLine & ","

                                                ElseIf oPayment.ToOwnAccount Or oPayment.PayCode = "403" Then
                                                    'full amount paid as Deposit to Kreditorkonto
                                                    'Kreditor på eget konto i eget land
                                                    sLine = sLine & """0"",""51"""

                                                    sLine = sLine & ","""","""","""","""","""","""","""","""""
                                                    sLine = sLine & ","

                                                Else
                                                    sLine = sLine & """0"",""49"""

                                                    sLine = sLine & ","""","""","""","""","""","""","""","""""
                                                    sLine = sLine & ","

                                                End If
                                                ' Only foreign lines get the first two characters of
                                                ' the bank country code, in the position that
                                                ' domestic lines fill with their extra empty
                                                ' placeholder.
                                                sLine = sLine & """" & Left$(oPayment.BANK_CountryCode, 2) & ""","

                                            End If
                                            sLine = sLine & """" & sName & ""","
                                            sLine = sLine & """" & Trim$(oPayment.E_Adr1) & ""","
                                            ' Exactly two columns always follow address 1, so
                                            ' later positions don't shift. With address 2 present
                                            ' they hold address 2 and then address 3, or zip and
                                            ' city when address 3 is empty; without address 2 they
                                            ' hold address 3 or zip and city, then an empty
                                            ' column. Zip and city are joined with a space and cut
                                            ' to 35 characters, e.g. 2100 and Copenhagen give 2100
                                            ' Copenhagen.
                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                sLine = sLine & """" & Trim$(oPayment.E_Adr2) & ""","
                                                If EmptyString(oPayment.E_Adr3) Then
                                                    sLine = sLine & """" & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35) & ""","
                                                Else
                                                    sLine = sLine & """" & Trim$(oPayment.E_Adr3) & ""","
                                                End If
                                            Else
                                                If EmptyString(oPayment.E_Adr3) Then
                                                    sLine = sLine & """" & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35) & ""","
                                                Else
                                                    sLine = sLine & """" & Trim$(oPayment.E_Adr3) & ""","
                                                End If
                                                sLine = sLine & """" & ""","

                                            End If
                                            ' The branch number is filled only for foreign
                                            ' payments.
                                            If oPayment.PayType <> "I" Then
                                                sLine = sLine & """""" & ","
                                            Else
                                                sLine = sLine & """" & Trim(oPayment.BANK_BranchNo) & ""","
                                            End If
                                            sLine = sLine & """" & sCostsAccount & ""","
                                            ' Columns 17 to 21 hold the creditor bank's name,
                                            ' three address lines and SWIFT code for foreign
                                            ' payments and stay empty for domestic ones.
                                            If oPayment.PayType <> "I" Then
                                                sLine = sLine & ""","""   '17
                                                sLine = sLine & """"","   '18
                                                sLine = sLine & """"","   '19
                                                sLine = sLine & """"","   '20
                                                sLine = sLine & """"","   '21
                                            Else
                                                'Foreign Payment
                                                sLine = sLine & """" & oPayment.BANK_Name & ""","
                                                sLine = sLine & """" & oPayment.BANK_Adr1 & ""","
                                                sLine = sLine & """" & oPayment.BANK_Adr2 & ""","
                                                sLine = sLine & """" & oPayment.BANK_Adr3 & ""","
                                                sLine = sLine & """" & sSWIFTCode & ""","
                                            End If
                                            ' The first four references fill columns 22 to 25, and
                                            ' missing ones become empty quoted fields. UBound
                                            ' tells how many exist: with two references UBound is
                                            ' 1, so column 23 gets the second while 24 and 25 stay
                                            ' empty.
                                            sLine = sLine & """" & aInvoiceRef(0) & ""","
                                            If UBound(aInvoiceRef) > 0 Then
                                                sLine = sLine & """" & aInvoiceRef(1) & ""","
                                            Else
                                                sLine = sLine & """"","   '23
                                            End If
                                            If UBound(aInvoiceRef) > 1 Then
                                                sLine = sLine & """" & aInvoiceRef(2) & ""","
                                            Else
                                                sLine = sLine & """"","   '24
                                            End If
                                            If UBound(aInvoiceRef) > 2 Then
                                                sLine = sLine & """" & aInvoiceRef(3) & ""","
                                            Else
                                                sLine = sLine & """"","   '25
                                            End If
                                            ' Fixed zero and empty columns surround the currency;
                                            ' the amount in column 32 uses the point-decimal text
                                            ' built earlier and is unquoted, as is the date in
                                            ' column 33.
                                            sLine = sLine & "0" & ","   '26
                                            sLine = sLine & """"","   '27
                                            sLine = sLine & """"","   '28
                                            sLine = sLine & """"","   '29
                                            sLine = sLine & """" & sCurrencyCode & ""","
                                            sLine = sLine & "0" & ","   '31
                                            sLine = sLine & sTxt & ","   '32
                                            sLine = sLine & sDate & ","   '33
                                            sLine = sLine & ","
                                            sLine = sLine & ","
                                            sLine = sLine & """" & sIBAN & ""","
                                            ' The own reference is limited to 20 characters. Under
                                            ' the Visma integrator it is customer number, slash,
                                            ' invoice number, a space and the creditor name, e.g.
                                            ' 100/2045 Hansen; otherwise it is the invoice's own
                                            ' reference.
                                            If bIsVismaIntegrator Then
                                                sLine = sLine & """" & Left$(Trim$(oInvoice.CustomerNo) & "/" & Trim$(oInvoice.InvoiceNo) & " " & Trim$(oPayment.E_Name), 20) & ""","
                                            Else
                                                sLine = sLine & """" & Left$(Trim$(oInvoice.REF_Own), 20) & ""","
                                            End If
                                            sLine = sLine & ","
                                            sLine = sLine & ","
                                            sLine = sLine & ","
                                            sLine = sLine & ","
                                            sLine = sLine & "0" & ","   '48
                                            ' Foreign lines carry the exchange-rate dealer here
                                            ' and the agreed rate two columns later, and a zero
                                            ' rate is written as an empty column.
                                            If oPayment.PayType <> "I" Then
                                                sLine = sLine & """""" & ","
                                            Else
                                                sLine = sLine & """" & oPayment.ERA_DealMadeWith & ""","
                                            End If
                                            ' The FIK parts from Unique_Id; both are empty on
                                            ' every other line, leaving one empty quoted field and
                                            ' one empty unquoted field.
                                            sLine = sLine & """" & sI_Name & ""","   '50
                                            sLine = sLine & sE_Name & ","
                                            If oPayment.PayType <> "I" Then
                                                sLine = sLine & ","
                                            Else
                                                If oPayment.ERA_ExchRateAgreed = 0 Then
                                                    sLine = sLine & ","
                                                Else
                                                    sLine = sLine & oPayment.ERA_ExchRateAgreed & ","
                                                End If
                                            End If

                                            sLine = sLine & ","
                                            sLine = sLine & """"","   '56
                                            sLine = sLine & """"","   '57
                                            ' The line endings differ completely: domestic lines
                                            ' end with pay code, balance-off and optional
                                            ' reference columns, while foreign lines end with a
                                            ' run of empty columns and the charge code.
                                            If oPayment.PayType <> "I" Then
                                                sLine = sLine & sPayCode & ","  ' Fra og med 16.01.2014 skrives FIK-kode til Miderel, istedenfor CODE BALANCE

                                                sLine = sLine & ","  'CODE BALANCE OFF (ingen FIK-kode på denne)

                                                ' The second comma-separated field is the quoted
                                                ' record type written at the start of the line, so
                                                ' this test recognises type 45. With pay code 100
                                                ' the first invoice reference is repeated as free
                                                ' text; otherwise an empty quoted field is written.
                                                If xDelim(sLine, ",", 2, "", "", "") = """45""" And sPayCode = "100" Then
                                                    sFreetext = aInvoiceRef(0)
                                                    sLine = sLine & """" & sFreetext & """"
                                                Else
                                                    sLine = sLine & """" & """"
                                                End If

                                                ' Types 45 and 46 get 37 more reference columns for
                                                ' indexes 4 to 40, each holding the reference or a
                                                ' placeholder. An invoice with ten free-text lines
                                                ' therefore fills indexes 4 to 9 and leaves the rest
                                                ' as placeholders. The loop reuses iNoOfInvoiceRefs
                                                ' as its counter, which the next invoice resets
                                                ' anyway.
                                                If xDelim(sLine, ",", 2, "", "", "") = """45""" Or xDelim(sLine, ",", 2, "", "", "") = """46""" Then
                                                    sLine = sLine & ","
                                                    For iNoOfInvoiceRefs = 4 To 40
                                                        If Not (UBound(aInvoiceRef) < iNoOfInvoiceRefs) Then
                                                            sLine = sLine & """" & aInvoiceRef(iNoOfInvoiceRefs) & ""","
                                                        Else
                                                            sLine = sLine & ""","""
                                                        End If
                                                    Next iNoOfInvoiceRefs
                                                    ' After a zero column, type 45 lines end with the
                                                    ' trimmed invoice number and type 46 lines with an
                                                    ' empty quoted field.
                                                    sLine = sLine & "0,"
                                                    sLine = sLine & ""","""
                                                    If xDelim(sLine, ",", 2, "", "", "") = """45""" Then
                                                        sLine = sLine & """" & Trim$(oInvoice.InvoiceNo) & """"
                                                    Else
                                                        sLine = sLine & """"""
                                                    End If
                                                End If

                                            Else
                                                ' Foreign lines add 43 empty columns, one per pass
                                                ' from 51 to 93.
                                                For iNoOfInvoiceRefs = 51 To 93
                                                    sLine = sLine & ","
                                                Next iNoOfInvoiceRefs

                                                ' Charge code A is written only when both abroad and
                                                ' domestic charges are set on the payment; any other
                                                ' combination gives N.
                                                If oPayment.MON_ChargeMeAbroad And oPayment.MON_ChargeMeDomestic Then
                                                    sLine = sLine & """A"","
                                                Else
                                                    sLine = sLine & """N"""
                                                End If

                                            End If
                                            If oPayment.BANK_I_Domestic = True Then

                                            End If
                                            If Len(sLine) > 0 Then
                                                ' Each invoice produces one line, written before the
                                                ' invoice is flagged, so an exception in WriteLine
                                                ' leaves that invoice unflagged.
                                                oFile.WriteLine(sLine)
                                            End If

                                            ' Flagging here makes the check at the top of this
                                            ' invoice loop skip the invoice on later calls.
                                            oInvoice.Exported = True
                                        End If
                                    Next oInvoice
                                End If
                                ' This runs for every payment in a selected batch, including
                                ' payments that did not match the selection and wrote nothing.
                                oPayment.Exported = True
                            Next oPayment
                        End If

                    Next oBatch
                End If
            Next oBabelFile

        Catch ex As Exception

            ' The current payment is passed on so the exception can show which payment failed;
            ' oPayment holds whatever the loops last assigned, or Nothing if the failure came
            ' before the first payment.
            Throw New Payment.PaymentException("Function: WriteMiderelUnitel" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Runs on success and on failure, so an opened append stream is closed either way;
            ' oFile is still Nothing if opening the file failed.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If


        End Try

        ' Reached only when no exception was thrown, since the Catch block rethrows.
        WriteMiderelUnitel = True

    End Function

End Module
