' Post-processing routines that walk the BabelFiles, Batches, Payments and Invoices hierarchy and
' rewrite fields in place before export. Each routine returns True on success and False when its
' error handler is reached. Some routines adjust references, pay types and account types for one
' account or country: Swedish giro codes and Singapore ACH. One routine merges multi-invoice
' payments into a single invoice whose freetext is cut into 40-character lines. The reporting
' routine groups export rows by client, calls the private mail sender once per client, and then
' hands that client's files to the FTP copy.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Net.Mail

Partial Module TreatSpecial
	
	' local declared variables:
	
	
	
	'********************* START PROCEDURE ************************
	Public Function TreatRecover(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
		' Changes invoice references only for payments to one fixed receiving account, and leaves
		' the rest of the data as it is.
		On Error GoTo ERR_Renamed
		
		Dim iCounter As Short
		Dim sText As String
		Dim bFound As Boolean
		
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					If oPayment.I_Account = "20100504759" Then
						For Each oInvoice In oPayment.Invoices
							' Only 14-character ids are rewritten, to an 11-character reference:
							' "000", then characters 7 to 13, then a check digit from
							' AddCDV10digit. For example "ABCDEF1234567X" gives "0001234567" plus
							' its check digit. Ids of any other length are left unchanged.
							If Len(oInvoice.Unique_Id) = 14 Then
								oInvoice.Unique_Id = "000" & Mid(oInvoice.Unique_Id, 7, 7)
								oInvoice.Unique_Id = oInvoice.Unique_Id & vb_Utils.AddCDV10digit(oInvoice.Unique_Id)
							End If
						Next oInvoice
						
					End If
				Next oPayment
			Next oBatch
		Next oBabelFile
		
		TreatRecover = True
		Exit Function
		
ERR_Renamed: 
		'Feilmelding settes i Sub Felles
		TreatRecover = False
		
	End Function
	'********************* END PROCEDURE *************************
	
	'********************* START PROCEDURE ************************
	Public Function TreatRecoverSE_Return(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
		' Unconditionally turns off return files for every BabelFile and marks every payment as
		' domestic ("D"), whatever its current type.
		On Error GoTo ERR_Renamed
		
		Dim iCounter As Short
		Dim sText As String
		Dim bFound As Boolean
		
		For Each oBabelFile In oBabelFiles
			oBabelFile.UseReturnFiles = False
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					oPayment.PayType = "D"
				Next oPayment
			Next oBatch
		Next oBabelFile
		
		TreatRecoverSE_Return = True
		Exit Function
		
ERR_Renamed: 
		'Feilmelding settes i Sub Felles
		TreatRecoverSE_Return = False
		
	End Function
	'********************* END PROCEDURE *************************
	
	'********************* START PROCEDURE ************************
	Public Function TreatVALMELOR_SWEDEN(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
		On Error GoTo ERR_Renamed
		
		
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					' Only domestic payments are reclassified. The shape of E_Account decides the
					' pay code and the Swedish account type.
					If oPayment.PayType = "D" Then
						'XNET - 18.07.2014 - Changed from IF UCase("kod"... to the following IF
						If Len(oPayment.E_Account) > 1 AndAlso Mid(oPayment.E_Account, Len(oPayment.E_Account) - 1, 1) = "-" Then
							'~~~ This is Bankgirot
							oPayment.PayCode = "190"
							' This branch is taken when the hyphen is the second-to-last
							' character, for example "1234-5", where Len is 6 and position 5 holds
							' "-".
							oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankgiro
						Else
							' Otherwise an empty account gets pay code 160 with no account type,
							' and any other account gets pay code 150 as Plusgiro.
							If EmptyString(oPayment.E_Account) Then
								oPayment.PayCode = "160"
								oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_None
							Else
								oPayment.PayCode = "150"
								oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Plusgiro
							End If
						End If
						' Hyphens are stripped only after classification, because the test above
						' depends on them. "1234-5" becomes "12345".
						oPayment.E_Account = Replace(oPayment.E_Account, "-", "")
						' The invoice currency is forced to SEK for every domestic payment,
						' whatever it was before.
						oPayment.MON_InvoiceCurrency = "SEK"
					End If
				Next oPayment
			Next oBatch
		Next oBabelFile
		
		TreatVALMELOR_SWEDEN = True
		Exit Function
		
ERR_Renamed: 
		'Feilmelding settes i Sub Felles
		TreatVALMELOR_SWEDEN = False
		
	End Function
	


	''' <summary>
	''' Marks qualifying Singapore-dollar payments as domestic ACH and makes sure every invoice
	''' carries at least one freetext line.
	''' </summary>
	Public Function TreatSingaporeACH(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        On Error GoTo ERR_Renamed
		
		
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					'UNFR Sep14 - What about currencies
					If oPayment.MON_InvoiceCurrency = "SGD" And (oPayment.BANK_CountryCode = "SG" Or (Mid(oPayment.BANK_SWIFTCode, 5, 2) = "SG")) Then
						oPayment.PayType = "D"
						oPayment.DnBNORTBIPayType = "ACH"
						oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT
					End If
					
					' The default text is added to invoices of every payment, not only the ones
					' switched to ACH above. Invoices that already have freetext are untouched.
					For Each oInvoice In oPayment.Invoices
                        ' XokNET 28.08.2017 - ACH/FAST must carry text for structured payments. So if no freetext, set it to "WAGES"
                        If oInvoice.Freetexts.Count = 0 Then
                            oFreeText = oInvoice.Freetexts.Add()
                            oFreeText.Text = "WAGES"
                        End If
						
					Next oInvoice
					
				Next oPayment
			Next oBatch
		Next oBabelFile
		
		TreatSingaporeACH = True
		Exit Function
		
ERR_Renamed: 
		'Feilmelding settes i Sub Felles
		TreatSingaporeACH = False
		
	End Function
	
	''' <summary>
	''' Builds and sends one mail per client from the export rows, logs each send when bLog is set,
	''' and copies each client's files via CopyToFTPforQuaneRia. It returns False as soon as any
	''' error is trapped, so clients after the failing one get no mail.
	''' </summary>
	Public Function eMailSG_SaldoAndFakturaHistorikkReporting(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oProfile As valdeNia.Profile, ByRef aExportInformation(,) As String, ByRef oFilesetup As valdeNia.FileSetup, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef sFunction As String) As Boolean
		Dim iNoOfElementsInArray, i As Short
		Dim aExportFilesArray(), aFormatsArray(), aVoucherNoBeforeOCR() As String
		Dim bUseVoucherNo As Boolean
		Dim nErrLevel As Double
		Dim sMsgText As String
		Dim sMsgRecipient As String
		Dim sClientNo As String
		Dim iNoOfClientsAddVoucherNo As Short
		Dim sCopyToFTP As String
		
		On Error GoTo ERR_eMail
        Dim sNotificationAttention As String
        Dim sBCCSupport As String

        ' The client numbers that need a voucher number before OCR come either from the profile's
        ' Custom2Value, as a semicolon-separated list, or, when that is empty, from every client
        ' flagged AddVoucherNoBeforeOCR in the file setup.
        If EmptyString(oProfile.Custom2Value) Then
			' Starts at -1 so the first flagged client lands at index 0. If no client is flagged,
			' the array is never dimensioned.
			iNoOfClientsAddVoucherNo = -1
			For Each oClient In oFilesetup.Clients
				If oClient.AddVoucherNoBeforeOCR Then
					iNoOfClientsAddVoucherNo = iNoOfClientsAddVoucherNo + 1
					ReDim Preserve aVoucherNoBeforeOCR(iNoOfClientsAddVoucherNo)
					aVoucherNoBeforeOCR(iNoOfClientsAddVoucherNo) = oClient.ClientNo
				End If
			Next oClient
		Else
			aVoucherNoBeforeOCR = Split(Trim(oProfile.Custom2Value), ";")
		End If
		' Custom1Value is passed on unchanged to the FTP copy for every client.
		sCopyToFTP = Trim(oProfile.Custom1Value)
		
		' Go through exportarray, and build SaveMsg per client
		sClientNo = ""
		
		' aExportInformation is indexed (field, row): field 9 holds the client number and field 3
		' the export file path. Rows must be grouped by client, because a client that appears
		' again after another client starts a second mail. For example rows A, A, B send A with
		' two files when B is reached, then B after the loop.
		For i = 0 To UBound(aExportInformation, 2)
			If Not aExportInformation(9, i) = sClientNo Then
				' New customer!
				If Not EmptyString(sClientNo) Then
					'Send mail
                    ' The log entry is written only when the mail was sent, so no entry is made
                    ' when no recipient was found.
                    If Send_SaldoAndFakturaHistorikk_eMail_From_QuaneRia(oBabelFiles, aExportFilesArray, aFormatsArray, "", oProfile, sClientNo, sFunction) AndAlso bLog Then
                        ' The heading and event text are Norwegian and name the function type, so
                        ' "SALDO" reports balance files and any other value reports an invoice
                        ' overview.
                        oBabelLog.Heading = "PelnoVik kunde eMail: "
                        oBabelLog.AddLogEvent("eMail med " & IIf(sFunction = "SALDO", "saldofiler", "fakturaoversikt") & " sendt til kunde " & sClientNo, 8)
                    End If
                    ' The FTP copy runs for the finished client whether or not a mail was sent.
                    CopyToFTPforQuaneRia(aVoucherNoBeforeOCR, aExportFilesArray, sClientNo, sCopyToFTP, oBabelLog)
				End If
				'Start a new mail
				sClientNo = aExportInformation(9, i)
				' Both arrays are reset to a single empty slot for the new client.
				ReDim aExportFilesArray(0)
				ReDim aFormatsArray(0)
			End If
			
			' A fresh array's slot 0 is empty, so the first file fills it without growing. Each
			' later file grows both arrays together, keeping files and formats aligned index for
			' index.
			If Not EmptyString(aExportFilesArray(0)) Then
				'Increase the size of the array holding the formats
				ReDim Preserve aExportFilesArray(UBound(aExportFilesArray) + 1)
				ReDim Preserve aFormatsArray(UBound(aFormatsArray) + 1)
			End If
			
			' Store Exportfile and Exportformat
			aExportFilesArray(UBound(aExportFilesArray)) = aExportInformation(3, i)
			sMsgText = "Excel format."
			aFormatsArray(UBound(aFormatsArray)) = sMsgText
		Next i
		'Send the last mail
        If Send_SaldoAndFakturaHistorikk_eMail_From_QuaneRia(oBabelFiles, aExportFilesArray, aFormatsArray, "", oProfile, sClientNo, sFunction) AndAlso bLog Then
            oBabelLog.Heading = "PelnoVik kunde eMail: "
            oBabelLog.AddLogEvent("eMail med " & IIf(sFunction = "SALDO", "saldofiler", "fakturaoversikt") & " sendt til kunde " & sClientNo, 8)
        End If

        ' The FTP copy for the last client runs here, mirroring the one inside the loop.
        CopyToFTPforQuaneRia(aVoucherNoBeforeOCR, aExportFilesArray, sClientNo, sCopyToFTP, oBabelLog)
		
		eMailSG_SaldoAndFakturaHistorikkReporting = True
		
		Exit Function
		
' Reached by any trapped error, including errors raised again by the mail sender. It logs the
' client being processed at that moment.
ERR_eMail: 
		eMailSG_SaldoAndFakturaHistorikkReporting = False
		If bLog Then
			oBabelLog.Heading = "PelnoVik klient eMail: "
			oBabelLog.AddLogEvent("FEIL i sending av saldo-email til klienter " & sClientNo, vbLog.Events.Errors)
		End If

	End Function

    ''' <summary>
    ''' Returns False without sending when no notification address is found for the client.
    ''' Otherwise it returns True after building the mail, and sends it only at run time. Mail
    ''' errors are raised again as error 15011, except a 32001 on the non-SMTP path, which shows a
    ''' message box and returns False.
    ''' </summary>
    Private Function Send_SaldoAndFakturaHistorikk_eMail_From_QuaneRia(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef aFilesArray() As String, ByRef aFormats() As String, ByRef sMsgNote As String, ByRef oProfile As valdeNia.Profile, ByRef sClientNo As String, ByRef sFunction As String) As Boolean
        Dim sMsgRecipient As String
        Dim oMail As New valdeNia.vbMail
        Dim sTmpMsgNote As String
        Dim sErrString As String
        Dim iNoOfElementsInArray, i As Short
        Dim sSubject As String
        Dim sNotificationAttention As String = ""
        Dim sBCCSupport As String
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment

        sTmpMsgNote = ""

        '19.07.2021
        'Finds the first oBabelFile with correct VB_ClientNo
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.VB_ClientNo = sClientNo Then
                        sNotificationAttention = oPayment.NOTI_NotificationAttention
                        Exit For
                    End If
                Next oPayment
                If sNotificationAttention <> "" Then
                    Exit For
                End If
            Next oBatch
            If sNotificationAttention <> "" Then
                Exit For
            End If
        Next oBabelFile


        If Not EmptyString(sNotificationAttention) Then
            ' Send mail to customer, if a recipient is set
            ' -----------------------------------------------------
            If sFunction = "SALDO" Then
                sSubject = "Aldersfordelt saldo vedr. Miderel Finance. Kunde: " & sClientNo & "."
            Else
                sSubject = "Fakturaoversikt vedr. Miderel Finance. Kunde: " & sClientNo & "."
            End If
            ' Mail-teksten (som skal komme frem til kunden):
            sTmpMsgNote = ""

            If sFunction = "SALDO" Then
                sTmpMsgNote = sTmpMsgNote & "Vedlagt ligger saldofiler i tre forskjellige formater:" & vbCrLf & vbCrLf
                sTmpMsgNote = sTmpMsgNote & "Ext:" & vbCrLf
                sTmpMsgNote = sTmpMsgNote & ".csv : Semikolon separert fil. Tallene er med fortegn og desimaler. Filen er lesbar for excel" & vbCrLf
                sTmpMsgNote = sTmpMsgNote & ".dat : Fixed position fil. Basert på gammelt oppsett med absolutt tall og fortegn i egne kolonner." & vbCrLf
                sTmpMsgNote = sTmpMsgNote & ".tab : tab separert fil. Tall uten fortegn og uten desimaler" & vbCrLf & vbCrLf
                sTmpMsgNote = sTmpMsgNote & "Navn på filen er alltid saldokunder000XXXX_YYY.'ext' , XXXX angir kundenummer og YYY angir avtalenummer. " & vbCrLf
                sTmpMsgNote = sTmpMsgNote & "Eksempel saldokunder0000020_001.csv" & vbCrLf & vbCrLf
                sTmpMsgNote = sTmpMsgNote & "Gi tilbakemelding til din kundeansvarlig i Miderel Finance ved problemer." & vbCrLf & vbCrLf
            Else
                sTmpMsgNote = sTmpMsgNote & "Oversender herved filer med fakturaoversikt på debitorer. Transaksjonene gjelder ovenfor nevnte kunde." & vbCrLf & vbCrLf & vbCrLf

            End If
            sTmpMsgNote = sTmpMsgNote & "_____________________________________________" & vbCrLf
            sTmpMsgNote = sTmpMsgNote & "Med vennlig hilsen" & vbCrLf
            sTmpMsgNote = sTmpMsgNote & "Systemdrift Miderel Finance" & vbCrLf
            sTmpMsgNote = sTmpMsgNote & "e -mail: support@company.example"

            ' Add this note to the defaulted msg from Notification
            sMsgNote = sTmpMsgNote & sMsgNote
            ' Send mail with attachements in aFileArray
            ' -----------------------------------------
            If oProfile.EmailSMTP Then
                On Error GoTo ERROR_eMail
                oMail.EMail_SMTP = True
                oMail.EMail_SMTP = True
                oMail.eMailSMTPHost = oProfile.EmailSMTPHost
            Else
                On Error GoTo ERROR_Mail_debug
                oMail.EMail_SMTP = False
            End If

            ' Sender, display name, reply-to address and the support BCC all come from the
            ' profile. The only recipient is the notification address found above.
            oMail.eMailSender = oProfile.EmailSender
            oMail.eMailSenderDisplayName = oProfile.EmailDisplayName
            oMail.AddReceivers(sNotificationAttention, "")
            oMail.eMailReplyTo = oProfile.EmailReplyAdress
            ' XokNET 20.12.2013 new. Send a copy of mail to support
            oMail.AddBCCReceivers(oProfile.EmailCCSupport, "")

            oMail.eMailReplyTo = oProfile.EmailReplyAdress

            oMail.Subject = sSubject

            'Add Attachments
            If Not Array_IsEmpty(aFilesArray) Then
                ' A file is attached only if Dir finds it. Missing files are skipped without an
                ' error, so a mail can go out with fewer attachments than listed.
                For iNoOfElementsInArray = 0 To UBound(aFilesArray)
                    If Len(Dir(aFilesArray(iNoOfElementsInArray))) > 0 Then
                        oMail.AddAttachment(aFilesArray(iNoOfElementsInArray))
                    End If
                Next
            End If

            oMail.Body = sMsgNote
            ' Outside run time the mail is fully built but not sent, and the function still
            ' returns True, so the caller logs it as sent.
            If Not RunTime() Then
                ' Kept for earlier versions, but email is sent directly during GO_eMail_2
                ' DO NOT SEND VIA MS OUTLOOK WHEN IN TEST
                sClientNo = sClientNo
            Else
                oMail.Send()
            End If
            oMail = Nothing
            Send_SaldoAndFakturaHistorikk_eMail_From_QuaneRia = True
        Else
            Return False
        End If 'If Not EmptyString(sNotificationAttention) Then

        Exit Function

ERROR_eMail:

        oMail = Nothing

        sErrString = Err.Description
        Err.Raise(15011, , sErrString)
        Send_SaldoAndFakturaHistorikk_eMail_From_QuaneRia = False

        FileClose(1)

        Exit Function

ERROR_Mail_debug:

        oMail = Nothing

        ' A 32001 error shows a message box and lets the function return False, so the caller goes
        ' on with the next client. Any other error is raised again as 15011.
        If Err.Number = 32001 Then
            'The most common problem is that the outlook is not running
            MsgBox("MAPI Feil: " & Err.Number & " " & Err.Description, MsgBoxStyle.Critical)
        Else
            sErrString = Err.Description
            Err.Raise(15011, , sErrString)
        End If
        Send_SaldoAndFakturaHistorikk_eMail_From_QuaneRia = False

        FileClose(1)

        Exit Function
    End Function

    ''' <summary>
    ''' Collapses a payment's invoices into one when they carry no invoice numbers and their sums
    ''' match the payment. It then rebuilds that invoice's freetext as 40-character lines after
    ''' CheckFreetext has processed it. Errors are raised again to the caller with this function as
    ''' the source.
    ''' </summary>
    Public Function MergeAndTrimFreetext(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef sSpecial As String, ByRef iFormatID As Short) As Boolean

        Dim nAmount, nMON_InvoiceAmount As Double
        Dim nMON_TransferredAmount As Double
        Dim bMergeThisPayment As Boolean
        Dim sInvoiceText, sSWIFTAddress As String
        Dim bOKToAdd As Boolean
        Dim sLastAccount As String
        Dim i, iInvoiceCounter, iFreetextCounter As Integer

        On Error GoTo ERROR_MergeAndTrim

        sLastAccount = ""
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    bMergeThisPayment = False
                    ' A merge needs more than one invoice, pay type "D" or "I", and a PayCode
                    ' outside "301" to "305". PayCode is compared as a string.
                    If oPayment.Invoices.Count > 1 Then
                        If oPayment.PayType = "D" Or oPayment.PayType = "I" Then
                            If oPayment.PayCode < "301" Or oPayment.PayCode > "305" Then ' 301-305 has special rules, see S17 in spec.
                                nMON_InvoiceAmount = 0
                                nMON_TransferredAmount = 0
                                sInvoiceText = ""
                                bMergeThisPayment = True
                                For Each oInvoice In oPayment.Invoices
                                    ' A single invoice with an invoice number cancels the merge
                                    ' for the whole payment.
                                    If Not EmptyString(oInvoice.InvoiceNo) Then
                                        bMergeThisPayment = False
                                        Exit For
                                    End If
                                    nMON_InvoiceAmount = nMON_InvoiceAmount + oInvoice.MON_InvoiceAmount
                                    nMON_TransferredAmount = nMON_TransferredAmount + oInvoice.MON_TransferredAmount
                                    ' Each freetext line is trimmed and joined with one space, so
                                    ' invoice texts "Rent" and "May" become "Rent May ".
                                    For Each oFreeText In oInvoice.Freetexts
                                        sInvoiceText = sInvoiceText & Trim$(oFreeText.Text) & " "
                                    Next oFreeText
                                    sInvoiceText = sInvoiceText
                                Next oInvoice
                                ' Removes the single trailing space left by the join.
                                If Right(sInvoiceText, 1) = " " Then
                                    sInvoiceText = Left(sInvoiceText, Len(sInvoiceText) - 1)
                                End If
                                ' The merge also needs the summed invoice and transferred amounts
                                ' to equal the payment's own amounts. For example a 300.00 payment
                                ' with invoices of 100.00 and 200.00 qualifies.
                                If Not IsEqualAmount(oPayment.MON_InvoiceAmount, nMON_InvoiceAmount) Then
                                    bMergeThisPayment = False
                                End If
                                If Not IsEqualAmount(oPayment.MON_TransferredAmount, nMON_TransferredAmount) Then
                                    bMergeThisPayment = False
                                End If
                            End If 'If oPayment.PayCode < "301" Or oPayment.PayCode > "305" Then
                        End If 'If oPayment.PayType = "D" Or
                    End If 'If oPayment.Invoices.Count > 1 Then
                    ' Find if this account for this SG-client is to be checked for remittance length
                    If bMergeThisPayment Then
                        ' Check how many invoices i have, shrink down to 1
                        nAmount = oPayment.Invoices.Count

                        ' Invoices are removed from the highest index down to 2, so the remaining
                        ' indexes stay valid. Index 1 is kept as the surviving invoice.
                        For i = nAmount To 2 Step -1
                            oPayment.Invoices.Remove(i)
                        Next
                        ' set amount to the one invoice
                        oInvoice = oPayment.Invoices.Item(1)
                        oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = oPayment.MON_TransferredAmount
                        ' delete all freetext
                        ' NB ! Problems if lenght of unit = 0
                        iFreetextCounter = oInvoice.Freetexts.Count

                        ' All freetext of the kept invoice is removed, again from the end, before
                        ' the merged text is written back.
                        For iInvoiceCounter = iFreetextCounter To 1 Step -1
                            oInvoice.Freetexts.Remove((iInvoiceCounter))
                        Next
                        ' Find the account
                        If Trim$(oPayment.I_Account) <> sLastAccount Then
                            bOKToAdd = False
                            sLastAccount = Trim$(oPayment.I_Account)
                            ' find clientnumber and account for this SG-client
                            bOKToAdd = False
                            For Each oClient In oPayment.VB_Profile.FileSetups(iFormatID).Clients
                                For Each oaccount In oClient.Accounts
                                    ' An account matches on Account or on trimmed
                                    ' ConvertedAccount. Exit For leaves only the account loop, so
                                    ' a match in a later client overwrites sSWIFTAddress.
                                    If oaccount.Account = oPayment.I_Account Or Trim$(oaccount.ConvertedAccount) = oPayment.I_Account Then
                                        sSWIFTAddress = Trim$(oaccount.SWIFTAddress)
                                        bOKToAdd = True
                                        Exit For
                                    End If
                                Next oaccount
                            Next oClient
                        End If
                        ' When no configured account matches, the Else branch raises error 15701
                        ' with the account number, and the handler below passes it on.
                        If bOKToAdd Then
                            'Handle unique text for Singapore
                            CheckFreetext(sSpecial, sSWIFTAddress, sInvoiceText)
                            ' If the text comes back from CheckFreetext as the cancel marker, the
                            ' function returns False at once. By then the invoices are already
                            ' reduced to one and its freetext is empty.
                            If sInvoiceText = "##CANCELLED##" Then
                                Return False
                            End If

                            ' The text is split into 40-character lines, so a 95-character text
                            ' becomes lines of 40, 40 and 15 characters. An empty text adds no
                            ' line.
                            Do While Len(sInvoiceText) > 0
                                oFreeText = oInvoice.Freetexts.Add()
                                If Len(sInvoiceText) > 40 Then ' Was 43 for Factoring
                                    oFreeText.Text = Left(sInvoiceText, 40)
                                    sInvoiceText = Mid$(sInvoiceText, 41)
                                Else
                                    oFreeText.Text = Mid$(sInvoiceText, 1, Len(sInvoiceText))
                                    sInvoiceText = ""
                                End If
                            Loop
                        Else
                            ' Picked accountno not found within PelnoVik ?
                            Err.Raise(15701, "MergeAndTrimFreetext", LRS(15701, sLastAccount))
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        MergeAndTrimFreetext = True

        On Error GoTo 0
        Exit Function

ERROR_MergeAndTrim:

        ' Raises the trapped error again under this function's name, so the caller sees the
        ' original number and description.
        Err.Raise(Err.Number, "MergeAndTrimFreetext", Err.Description)
        MergeAndTrimFreetext = False

    End Function

End Module
