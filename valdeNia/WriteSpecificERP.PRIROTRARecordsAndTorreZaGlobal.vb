Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports System
Imports System.IO
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.Compatibility
Partial Module WriteSpecificERP

    Private Function WritePRIROTRADetailRecord(ByRef oPayment As valdeNia.Payment, ByRef oInvoice As valdeNia.Invoice, ByRef eTypeofRecords As BabelFiles.TypeofRecords, ByRef sInvoiceCounter As String, ByRef sGR_INNBET_ID As String, ByRef sFreetextFixed As String, ByRef sVoucherNo As String) As String
        Dim sLine As String
        Dim sFreetext As String

        Dim oFreetext As valdeNia.Freetext
        Dim sPaydate As String
        Dim sFritekst As String
        Dim bRecordOK As Boolean

        'XNET 13.02.2013
        If IsOCR(oPayment.PayCode) Then
            'US TG Giro - Accounts 63450600 and 63450700
            If Left$(oPayment.E_Account, 6) = "634506" Or Left$(oPayment.E_Account, 6) = "634507" Then
                'Change the customerno for TG transactions
                If Left$(oInvoice.Unique_Id, 4) = "0000" Then
                    'Check whether the KID is a personnumber
                    'Can be both Personnumber and BirthNumber
                    'PersonNumber has 8 digits, Personnumber has 11 digits
                    If CDbl(Mid$(oInvoice.Unique_Id, 5, 2)) < 32 Then
                        If CDbl(Mid$(oInvoice.Unique_Id, 7, 2)) < 13 Then
                            If IsModulusBirthnumberNO((Mid$(oInvoice.Unique_Id, 5))) Then
                                oInvoice.MyField = "12"
                                'Use positions from 5 as CustomerNo
                                oInvoice.CustomerNo = (Mid$(oInvoice.Unique_Id, 5))
                                oInvoice.MATCH_Matched = True
                                bRecordOK = False
                            Else
                                bRecordOK = True
                            End If
                        Else
                            bRecordOK = True
                        End If
                    Else
                        bRecordOK = True
                    End If
                Else
                    bRecordOK = True
                End If
            Else
                bRecordOK = True
            End If
        Else
            bRecordOK = False
        End If
        '-------------------------------------------------

        sLine = "INSERT INTO GR_INNBET_DET ( GR_INNBET_ID, GR_INNBET_DET_ID, GR_STATUS_ID, RTRANS_ID, SEKVENS_NR, "
        sLine = sLine & "TELLER, KILDE_NR, BILAG_DATO, FO_NR, BELOP, KID, REG_DATO, BUNT_NR, BUNT_SEKVENS_NR, "
        sLine = sLine & "BILAG_TEKST, FEIL_MELDING, BEHANDLING_TYPE_ID, KILDE_KONTO_NR, FIRMA_ID_EIER, OPPDRAG_DATO) VALUES ("

        '1. GR_INNBET_ID
        sLine = sLine & sGR_INNBET_ID & ", "

        ' 2. GR_INNBET_DET_ID: The specification ID
        sLine = sLine & sInvoiceCounter & ", "

        '3. GR_STATUS_ID
        sLine = sLine & "'IOK', "

        '4. RTRANS_ID
        sLine = sLine & "NULL, "

        '5. SEKVENS_NR (Invoice numbering (default NULL))
        sLine = sLine & "0, "

        '6. TELLER (Invoice numbering (default NULL))
        sLine = sLine & "0, "

        '7. KILDE_NR = Assume that all ERP_Payments are PelnoVik_Payments
        sLine = sLine & "519150000, "

        '8. BILAG_DATO
        sPaydate = oPayment.DATE_Payment

        sLine = sLine & "TO_DATE('" & Mid$(sPaydate, 5, 2) & "/" & Mid$(sPaydate, 7, 2) & "/" & Left$(sPaydate, 4) & "', 'MM/DD/YYYY'), "

        '9. FO_NR
        If eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.OCRonly And bRecordOK Then
            sLine = sLine & "NULL, "
        Else
            'OK
            If oInvoice.MATCH_Matched Then
                If oInvoice.MyField = "00" Then
                    sLine = sLine & "NULL, "
                Else
                    sLine = sLine & "'" & Replace(oInvoice.CustomerNo, "'", "''") & "', "
                End If
            Else
                'Written 20.05.2016 - New due to the changes in the match-module
                sLine = sLine & "'" & Replace(oInvoice.MATCH_ID, "'", "''") & "', "
            End If
        End If

        '10. BELOP
        sLine = sLine & Replace(Str(oInvoice.MON_InvoiceAmount / 100), ",", ".") & ", "

        If eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.OCRonly And bRecordOK Then
            'OK 07.10.2019
            oInvoice.Unique_Id = Trim(oInvoice.Unique_Id)
            '11. KID
            If Len(oInvoice.Unique_Id) = 14 Or Len(oInvoice.Unique_Id) = 22 Then
                'Check if there is a CDV digit in the KID - if not try to generate it.

                'FIXWRITTEN 07.10.2019
                If AddCDV11digit(oInvoice.Unique_Id) = "-" Then
                    'The KID is OK
                    sLine = sLine & PRIROTRANumericText(ReplaceIllegalCharactersInString(oInvoice.Unique_Id, True).Replace(",", "")) & ", "
                Else
                    'Skipping the last digit, dont know why ?
                    sLine = sLine & PRIROTRANumericText(ReplaceIllegalCharactersInString(Left$(oInvoice.Unique_Id, Len(oInvoice.Unique_Id) - 1), True).Replace(",", "")) & ", "
                End If
            Else
                'TABELL 23.03.2022
                If Format(Date.Today, "yyyyMMdd") = "20220322" Then
                    sLine = sLine & PRIROTRANumericText(Left$(oInvoice.Unique_Id, Len(oInvoice.Unique_Id) - 1)) & ", "
                Else
                    'Skipping the last digit, dont know why ?
                    sLine = sLine & PRIROTRANumericText(ReplaceIllegalCharactersInString(Left$(oInvoice.Unique_Id, Len(oInvoice.Unique_Id) - 1), True).Replace(",", "")) & ", "
                End If
            End If
        Else
            If oInvoice.MATCH_Matched Then
                If oInvoice.MyField = "00" Then
                    'Skipping the last digit, dont know why ?
                    sLine = sLine & PRIROTRANumericText(Left$(oInvoice.InvoiceNo, Len(oInvoice.InvoiceNo) - 1)) & ", "
                Else
                    sLine = sLine & "NULL, "
                End If
            Else
                sLine = sLine & "NULL, "
            End If

        End If

        '12. REG_DATO
        sLine = sLine & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY") & "', 'MM.DD.YYYY'), "

        '13. BUNT_NR
        sLine = sLine & oPayment.Unique_PaymentID.ToString & ", "

        '14. BUNT_SEKVENS_NR
        sLine = sLine & "0, "

        '15. BILAG_TEKST
        'Loop after Freetext Qualifier = 4
        sFritekst = ""
        For Each oFreetext In oInvoice.Freetexts
            If oFreetext.Qualifier = 4 Then
                sFritekst = sFritekst & RTrim(oFreetext.Text)
            End If
        Next oFreetext
        sFreetext = sFritekst & " - " & oPayment.E_Name
        'Replace illegal characters
        'To avoid CRLF in the text
        sFreetext = ReplaceIllegalCharactersInString(sFreetext, True)

        If eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.OCRonly Then
            sFreetext = "OCR: " & sFreetext
        Else
            If oPayment.PayCode = "602" Then 'OCR Giro postbank only
                sFreetext = "Giromail - " & sFreetext
            End If
        End If
        If oPayment.SpecialMark Then
            sFreetext = "L: " & sFreetext
        End If
        'New on 14.02.2017
        sLine = sLine & "'" & Replace(Left(sFreetext, 200), "'", "''") & "', "

        '16. FEIL_MELDING
        sLine = sLine & "NULL,"

        '17. BEHANDLING_TYPE_ID (02 if from Customer, 00 if Matched)
        If eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.OCRonly And bRecordOK Then
            sLine = sLine & "'00', "
        Else
            'OK
            If oInvoice.MATCH_Matched Then
                'MyField="00" if customerno etc filled in, 01 by accountno only
                sLine = sLine & "'" & oInvoice.MyField & "', "
            Else
                'changedate from 19.05.2016
                'NB dataset NOK generated after this date is tested
                sLine = sLine & "'02', "
            End If

        End If


        '18. KILDE_KONTO_NR = Use E_Account
        sLine = sLine & "'" & Replace(Trim(oPayment.E_Account), "'", "''") & "', "


        '19. FIRMA_ID_EIER
        '20. OPPDRAG_DATO
        sLine = sLine & "'SI', "

        If oPayment.DATE_Initiated = "19900101" Then
            sPaydate = oPayment.DATE_Payment
        Else
            sPaydate = oPayment.DATE_Initiated
        End If

        sLine = sLine & "TO_DATE('" & Mid$(sPaydate, 5, 2) & "/" & Mid$(sPaydate, 7, 2) & "/" & Left$(sPaydate, 4) & "', 'MM/DD/YYYY')) "

        WritePRIROTRADetailRecord = sLine

    End Function
    Private Function PRIROTRANumericText(ByVal sValue As String) As String
        Dim sbDigits As New System.Text.StringBuilder
        If sValue Is Nothing Then Return ""
        For Each c As Char In sValue
            If AscW(c) >= 48 AndAlso AscW(c) <= 57 Then
                sbDigits.Append(c)
            End If
        Next
        Return sbDigits.ToString
    End Function
    Private Function WritePRIROTRABatchRecord(ByRef sGR_BATCH_ID As String) As String
        Dim sLine As String

        sLine = "INSERT INTO GR_BATCH ( GR_BATCH_ID, GR_STATUS_ID, ANT_FEIL, FIL_NAVN, SEKVENSNR_AVSENDER,"
        sLine = sLine & "ANT_TRANSAKSJONER, GR_BATCH_TYPE_ID, SUM_DEBET, SUM_KREDIT, FIRMA_ID_EIER ) VALUES ("

        '1. GR_BATCH_ID (fra sekvens GR_BATCH_SEQ.NEXTVAL)
        sLine = sLine & sGR_BATCH_ID & ","

        ' 2. GR_STATUS_ID = IPR
        sLine = sLine & "'IPR',"

        ' 3. ANT_FEIL (kan alltid settes lik 0)
        sLine = sLine & "0,"

        '4. FIL_NAVN
        sLine = sLine & "'PELNOVIK INNBETALING', "

        '5. SEKVENSNR_AVSENDER (kan alltid settes lik 0)
        sLine = sLine & "0,"

        '6. ANT_TRANSAKSJONER (kan settes lik 0, sum summeres med en egen setning)
        sLine = sLine & "0,"

        '7. GR_BATCH_TYPE_ID
        sLine = sLine & "'PELNOVIK',"

        '8. SUM_DEBET
        sLine = sLine & "0,"

        '9. SUM_KREDIT
        sLine = sLine & "0,"

        '10. FIRMA_ID_EIER
        sLine = sLine & "'SI')"

        WritePRIROTRABatchRecord = sLine

    End Function
    Private Function WritePRIROTRABuntRecord(ByRef oBatch As valdeNia.Batch, ByRef nBuntAmount As Double, ByRef sGR_BATCH_ID As String, ByRef sGR_INNBET_ID As String) As String
        Dim sLine As String

        sLine = "INSERT INTO GR_INNBET( GR_INNBET_ID, GR_BATCH_ID, GR_STATUS_ID, ANT_FEIL, TELLER, SEKVENSNR_AVSENDER,"
        sLine = sLine & "PROD_DATO, KONTO_ID, BOKFORT_DATO, SUM_BELOP, FIRMA_ID_EIER ) VALUES ("

        ' 1. GR_INNBET_ID - SJEKK ATT NEDENSTÅENDE SEQ FINNES (GR_INNBET_SEQ.NEXTVAL)
        sLine = sLine & sGR_INNBET_ID & ","

        ' 2. GR_BATCH_ID (fra sekvens GR_BATCH_SEQ.NEXTVAL)
        sLine = sLine & sGR_BATCH_ID & ","

        ' 3. GR_STATUS_ID = IOK
        sLine = sLine & "'IOK',"

        ' 4. ANT_FEIL (kan alltid settes lik 0)
        sLine = sLine & "0,"

        ' 5. TELLER (For innbetalingsrecord settes denne til 0, det benyttes ikke)
        sLine = sLine & "0,"

        ' 6. SEKVENSNR_AVSENDER
        sLine = sLine & "0,"

        '7. PROD_DATO
        sLine = sLine & "TO_DATE('" & VB6.Format(Now, "MM/DD/YYYY hh:mm:ss") & "', 'MM/DD/YYYY HH24:MI:SS'), "

        ' 8. KONTO_ID
        sLine = sLine & "'" & Replace(oBatch.Payments.Item(1).I_Account, "'", "''") & "', "

        ' 9. BOKFORT_DATO
        Dim sPaydate As String
        sPaydate = oBatch.Payments.Item(1).DATE_Payment
        sLine = sLine & "TO_DATE('" & Mid$(sPaydate, 5, 2) & "/" & Mid$(sPaydate, 7, 2) & "/" & Left$(sPaydate, 4) & "', 'MM/DD/YYYY'), "

        '10. SUM_BELOP
        Dim nTotalAmountInnbet As Double
        sLine = sLine & Replace(Str(nBuntAmount / 100), ",", ".") & ","

        '11. FIRMA_ID_EIER
        sLine = sLine & "'SI')"

        WritePRIROTRABuntRecord = sLine

    End Function
    Private Function UpdatePRIROTRABatchRecord(ByRef sGR_BATCH_ID As String, ByRef nTotalDebit As Double, ByRef nTotalCredit As Double, ByRef nTotalRecords As Integer) As String
        Dim sLine As String

        sLine = "UPDATE GR_BATCH SET GR_STATUS_ID = 'IOK', SUM_DEBET = SUM_DEBET +" & Replace(Str(nTotalDebit / 100), ",", ".") & ", SUM_KREDIT = SUM_KREDIT +" & Replace(Str(nTotalCredit / 100), ",", ".")
        sLine = sLine & ", ANT_TRANSAKSJONER = ANT_TRANSAKSJONER +" & Replace(Str(nTotalRecords), ",", ".")
        sLine = sLine & " WHERE GR_BATCH_ID =" & Str(CDbl(sGR_BATCH_ID)) & " AND GR_BATCH_TYPE_ID = 'PELNOVIK'"

        UpdatePRIROTRABatchRecord = sLine

    End Function
    Private Function UpdatePRIROTRABuntRecord(ByRef sGR_BATCH_ID As String, ByRef sGR_INNBET_ID As String, ByRef nTotalBunt As Double, ByRef nTotalRecordsBunt As Integer) As String
        Dim sLine As String

        sLine = "UPDATE GR_INNBET SET SUM_BELOP = " & Replace$(Trim(Str(nTotalBunt / 100)), ",", ".")
        sLine = sLine & ", TELLER = " & Trim(Str(nTotalRecordsBunt))
        sLine = sLine & " WHERE GR_BATCH_ID =" & Str(CDbl(sGR_BATCH_ID)) & " AND GR_INNBET_ID = " & sGR_INNBET_ID

        UpdatePRIROTRABuntRecord = sLine

    End Function


    Function WriteTorreZa_Global(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim nTotalAmount As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment

        Dim nTotalVoucherAmount As Double
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim iCompany_ID As Short
        Dim sFilename As String
        Dim sOldI_Account As String
        Dim bExportoPayment As Boolean
        Dim bWriteOK As Boolean
        Dim nBatchAmount As Double
        Dim bFileStart As Boolean
        Dim oTransferCurrAccount As Account
        Dim oTransferFile As FileSetup
        Dim oTransferClient As Client
        Dim bBatchExported As Boolean
        Dim sDimValue As String = ""
        Dim sGLResultsAccount As String
        Dim sOldPayI_Account As String
        Dim oLocalPayment As Payment
        Dim bFound As Boolean
        Dim bDoExport As Boolean
        Dim bCounterPost As Boolean
        Dim sGLAccount As String
        Dim sBilagsart As String
        Dim sThisLine As String

        Try

            bCounterPost = False
            bBatchExported = False
            bFileStart = True
            sOldPayI_Account = ""

            oFs = New Scripting.FileSystemObject
            ' Open the file for writing
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles
                bDoExport = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bDoExport = True
                        Else
                            If oPayment.VB_ClientNo = sClientNo Then
                                If Not oPayment.Exported Then
                                    bDoExport = True
                                End If
                            End If
                        End If
                        If bDoExport = True Then Exit For
                    Next oPayment
                    If bDoExport = True Then Exit For
                Next oBatch

                If bDoExport = True Then

                    ' 20.12.2019 Utvidet til å ta med en oppdragsgiver om gangen
                    ' Should create one file pr client
                    nTotalAmount = 0

                    For Each oBatch In oBabelFile.Batches
                        'New
                        bExportoPayment = False
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bExportoPayment = True
                            Else
                                If oPayment.VB_ClientNo = sClientNo Then
                                    If Not oPayment.Exported Then
                                        bExportoPayment = True
                                    End If
                                End If
                            End If
                        Next oPayment

                        If bExportoPayment Then

                            bBatchExported = False
                            nBatchAmount = 0

                            For Each oPayment In oBatch.Payments

                                bWriteOK = False ' will be true when we find a payment we can write

                                If Not bMultiFiles Then
                                    'Exports one payment at a time
                                    If Not oPayment.Exported Then
                                        bWriteOK = True
                                    End If
                                Else
                                    'Exports one Client at a time
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        If Not oPayment.Exported Then
                                            bWriteOK = True
                                        End If
                                    End If
                                End If

                                If bWriteOK Then

                                    If oPayment.I_Account <> sOldPayI_Account Then
                                        'To collect the correct accounts
                                        If oPayment.VB_ProfileInUse Then

                                            sI_Account = oPayment.I_Account
                                            bFound = False
                                            For Each oTransferFile In oBabelFile.VB_Profile.FileSetups
                                                For Each oTransferClient In oTransferFile.Clients
                                                    For Each oTransferCurrAccount In oTransferClient.Accounts
                                                        If sI_Account = oTransferCurrAccount.Account Then
                                                            sGLAccount = Trim$(oTransferCurrAccount.GLAccount)
                                                            sGLResultsAccount = Trim$(oTransferCurrAccount.GLResultsAccount)
                                                            sOldPayI_Account = oPayment.I_Account
                                                            sBilagsart = oTransferClient.VoucherType
                                                            bFound = True
                                                            sDimValue = oTransferCurrAccount.Dim1.Trim
                                                            Exit For
                                                        End If
                                                    Next oTransferCurrAccount
                                                    If bFound Then Exit For
                                                Next oTransferClient
                                                If bFound Then Exit For
                                            Next oTransferFile
                                        End If


                                    End If

                                    If Not bFound Then
                                        Err.Raise(12003, "WritePelnoVik_InnbetalingsFile", LRS(12003))
                                    End If
                                    If Not bBatchExported Then

                                        If oBatch.MON_InvoiceAmount <> 0 Then
                                            'Write the B-record
                                            sThisLine = WriteTorreZa_Visma_Global_GLBankRecord(oBatch, oPayment, oPayment.VB_ClientNo, sGLAccount, False, sBilagsart)
                                            oFile.WriteLine(sThisLine)
                                            sThisLine = WriteTorreZa_Visma_Global_GLBankRecord(oBatch, oPayment, oPayment.VB_ClientNo, sGLResultsAccount, True, sBilagsart, sDimValue)
                                            oFile.WriteLine(sThisLine)
                                        End If
                                        bBatchExported = True

                                        For Each oLocalPayment In oBatch.Payments
                                            oLocalPayment.Exported = True 'Used for all sorts of output
                                        Next oLocalPayment


                                        ' We will only export one batch with multifiles;
                                        ' to be able to create one file pr client
                                        Exit For

                                    End If
                                End If
                            Next oPayment
                        End If

                    Next oBatch

                End If

            Next oBabelFile

        Catch ex As Exception

            Throw New valdeNia.Payment.PaymentException("Function: WriteTorreZa_Global" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            'Close the text file
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        WriteTorreZa_Global = True

    End Function
    Private Function WriteTorreZa_Visma_Global_GLBankRecord(ByRef oBatch As valdeNia.Batch, ByRef oPayment As valdeNia.Payment, ByRef sClientNo As String, ByRef sGLAccount As String, ByRef bCounterPost As Boolean, ByRef sBilagsArt As String, Optional ByVal sDim1 As String = "") As String

        'Strukturert fil for posting mot general ledger.
        'Bevegelsestype	42
        'Bevegelsestekst	"1"
        'Batchtype	Bilagstype	Ledger kontokode
        'Bilag i systemnummer	Bilag i bilagsnummer	Bilagsdato
        'Periodenummer	Valutakode	Periodenummer
        'Valutadato	Bilagsart	Referanse til hovedbokshendelse
        'Beskrivelse	Kostnadssteder og aktiviteter inkludert 
        'Debet/Kredit indikator	Beløp i valuta kolonne	Ledger kontokode
        'Reskontro type	Bilagstype	Reskontrobilag i systemnummer
        'Reskontrobilagsnummer	Reskontro forfallsdato for betaling	Partnerkode
        'Partnertype	Partnerkode	Forfallsdato
        'Periodenummer	id for fastatt eiendel	Innskytingskode
        'Slettingsindikator	Slettingskode	Debet kredit indikator
        'Beløp i hovedvaluta	Debet kredit indikator	Beløp i alternativ valuta
        'Kostnadssted felt 1	Kostnadssted felt 2	Kostnadssted felt 3
        'Kostnadssted felt 4	Kostnadssted felt 5	Aktivitet felt 1
        'Aktivitet felt 2	Aktivitet felt 3	

        'Ledger account on client/debit sid 3071, creditside Clients skuffekonto 3061
        'This is a bilag in ledger
        'not a reskontrobilag

        Dim sLine As String = ""

        sLine = "1" & ","
        '4. Bilagsdato
        sLine = sLine & VB6.Format(Now, "DD.MM.YYYY") & ","
        'Periodenummer
        sLine = sLine & "0" & ","

        sLine = sLine & VB6.Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "DD.MM.YYYY") & ","
        'Bilagsart
        sLine = sLine & sBilagsArt & ","
        'Referanse til hovedbok Bankref
        If Len(oBatch.REF_Bank) > 40 Then
            sLine = sLine & """Bankref.: " & Left$(oBatch.REF_Bank, 40) & ""","
        Else
            sLine = sLine & """Bankref.: " & Trim$(oBatch.REF_Bank) & ""","
        End If

        sLine = sLine & sDim1 & ","

        'Debet/Kredit indikator
        'Debet
        sLine = sLine & "0" & ","

        If bCounterPost Then
            ' Kredit:
            sLine = sLine & "0" & ","
            'Ledger kontonr
            sLine = sLine & sGLAccount & ","
        Else
            'Ledger account on client/debit side
            'Ledger kontonr
            sLine = sLine & sGLAccount & ","
            'Beløp i valuta kolonne
            'Credit:
            sLine = sLine & "0" & ","
        End If

        'Reskontro type
        'Bilagstype
        sLine = sLine & "0" & ","

        'Reskontro bilag i systemnummer
        'Reskontrobilagsnummer
        sLine = sLine & "0" & ","

        'Reskontro forfallsdat for
        'Partnerkode
        sLine = sLine & "0.000000" & ","

        'Partnertype
        'Partnerkode
        sLine = sLine & "0.000000" & ","

        'Debet kredit indikator
        'Beløp i alternativ valuta
        sLine = sLine & ConvertFromAmountToString(System.Math.Abs(oBatch.MON_InvoiceAmount), , ".") & "0000,"

        'Debet kredit indikator
        sLine = sLine & "0" & ","

        sLine = sLine & VB6.Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "DD.MM.YYYY") & ","

        sLine = sLine & "0" & ","
        sLine = sLine & "0.000000" & ","
        sLine = sLine & """"",1,0,"""",0,0,0,0,0,0,0"

        WriteTorreZa_Visma_Global_GLBankRecord = sLine

    End Function


End Module
