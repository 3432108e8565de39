' Builds and sends one email per client about its OCR payments, and separately drops payments
' whose invoice numbers fall in two fixed ranges. SendeMailFromQuaneRia first scans every payment
' for the client's OCR date span, then uses it in both the body and the subject. Delivery settings
' come from the profile, and only files present on disk are listed or attached. TreatLannevo
' changes the payment collections in place, and the two functions share no state.
Option Strict Off
Option Explicit On

Imports System.IO
Imports vbLog.LogFuncs
Imports Microsoft.VisualBasic.Compatibility

Partial Module TreatSpecial
	
    '20167837 - Legger til en sub som vi kan ta i bruk til å sende epost fra
	
	Private Function SendeMailFromQuaneRia(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef aeMailAddresses() As String, ByRef aFilesArray() As String, _
    ByRef aFormats() As String, ByRef sMsgNote As String, ByRef oProfile As valdeNia.Profile, ByRef sClientNo As String) As Boolean
		Dim e_Mail As New valdeNia.vbMail
		Dim sMsgDisplayNewFiles As String
		Dim sErrString As String
		Dim i As Short
        ' The bounds start inverted so the first matching payment replaces both; if no OCR payment
        ' matches the client, the period prints with a later start than end.
        Dim dMinDate As Date = vb_Utils.StringToDate("20991231")
        Dim dMaxDate As Date = vb_Utils.StringToDate("19900101")
		Dim oBabelFile As valdeNia.BabelFile
		Dim oBatch As valdeNia.Batch
		Dim oPayment As valdeNia.Payment
		
        'Set startdate and enddate for this file with the start date and enddate of all OCR-payments
        '------------------------------------------------------------------------------------------
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Only OCR payments for the given client count toward the period.
                    If IsOCR(oPayment.PayCode) Then
                        'Only OCR have invoice/statusdates
                        If oPayment.VB_ClientNo = sClientNo Then
                            If StringToDate(oPayment.DATE_Payment) < dMinDate Then
                                dMinDate = StringToDate(oPayment.DATE_Payment)
                            End If

                            If StringToDate(oPayment.DATE_Payment) > dMaxDate Then
                                dMaxDate = StringToDate(oPayment.DATE_Payment)
                            End If
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

		' Without recipients no text is built, sMsgNote is left unchanged and the function returns
		' False.
		If Not Array_IsEmpty(aeMailAddresses) Then
			sMsgDisplayNewFiles = ""

            sMsgDisplayNewFiles = sMsgDisplayNewFiles & "Periode: " & VB6.Format(dMinDate, "dd.mm.yy") & " - " & VB6.Format(dMaxDate, "dd.mm.yy") & vbCrLf
            sMsgDisplayNewFiles = sMsgDisplayNewFiles & "Oversender herved innbetalinger og andre bevegelser på kunder. Transaksjonene gjelder ovenfor nevnte kunde." & vbCrLf
            sMsgDisplayNewFiles = sMsgDisplayNewFiles + vbCrLf & vbCrLf

			If Not Array_IsEmpty(aFilesArray) Then
				For i = 0 To UBound(aFilesArray)
					' Paths that Dir does not find are left out of the text. aFormats is read at
					' the same index, so it must be at least as long as aFilesArray. The "ANDRE"
					' test checks the full path, folders included.
					If Not EmptyString(Dir(aFilesArray(i))) Then
						If InStr(aFilesArray(i), "ANDRE") > 0 Then
							sMsgDisplayNewFiles = sMsgDisplayNewFiles & "Filen " & Mid(aFilesArray(i), InStrRev(aFilesArray(i), "\") + 1) & _
							  " inneholder andre bevegelser i " & aFormats(i) & vbCrLf
						Else
							sMsgDisplayNewFiles = sMsgDisplayNewFiles & "Filen " & Mid(aFilesArray(i), InStrRev(aFilesArray(i), "\") + 1) & _
							  " inneholder betalinger/bevegelser i " & aFormats(i) & vbCrLf
						End If
					End If

				Next i
			End If

			sMsgDisplayNewFiles = sMsgDisplayNewFiles & "_____________________________________________" & vbCrLf & vbCrLf

			If Not EmptyString(oProfile.Custom3Value) Then
				sMsgDisplayNewFiles = sMsgDisplayNewFiles & Trim(oProfile.Custom3Value) & vbCrLf & vbCrLf
			End If

            sMsgDisplayNewFiles = sMsgDisplayNewFiles & "Med vennlig hilsen" & vbCrLf
			sMsgDisplayNewFiles = sMsgDisplayNewFiles & "Systemdrift Contoso Factoring" & vbCrLf
			sMsgDisplayNewFiles = sMsgDisplayNewFiles & "e -mail: support@contoso-factoring.example"
			' sMsgNote is ByRef, so the caller gets back the generated text with its own note
			' appended after it.
			sMsgNote = sMsgDisplayNewFiles & sMsgNote
			
			' The error handler that takes effect depends on the transport chosen here.
			If oProfile.EmailSMTP = True Then
On Error GoTo ERR_EMAIL_SMTP
				e_Mail.EMail_SMTP = True
				e_Mail.EMail_SMTP = True
				e_Mail.eMailSMTPHost = oProfile.EmailSMTPHost
			Else
On Error GoTo ERR_EMAIL_MAPI
				e_Mail.EMail_SMTP = False
			End If
			e_Mail.eMailSender = oProfile.EmailSender
			e_Mail.eMailSenderDisplayName = oProfile.EmailDisplayName
			
			' The profile's automatic receiver is added ahead of each caller-supplied address.
			e_Mail.AddReceivers(oProfile.EmailAutoReceiver, "")
			
			For i = 0 To UBound(aeMailAddresses)
				e_Mail.AddReceivers(aeMailAddresses(i), "")
			Next i
			
			e_Mail.eMailReplyTo = oProfile.EmailReplyAdress
			e_Mail.AddBCCReceivers(oProfile.EmailCCSupport, "")
			e_Mail.eMailReplyTo = oProfile.EmailReplyAdress
			
			'Subject
            e_Mail.Subject = "Innbetalinger vedr. Contoso Factoring. Kunde: " & sClientNo & ". Periode: " & VB6.Format(dMinDate, "dd.mm.yy") & " - " & VB6.Format(dMaxDate, "dd.mm.yy")
			
			' Fill attachmentlist
			If Not Array_IsEmpty(aFilesArray) Then
				For i = 0 To UBound(aFilesArray)
					' This uses the same existence check as the body text, so the listed files and
					' the attached files match.
					If Len(Dir(aFilesArray(i))) > 0 Then
						e_Mail.AddAttachment(aFilesArray(i))
					End If
				Next i
			End If
			
			e_Mail.Body = sMsgNote
			
			' Outside RunTime the mail is built but not sent, and the function still returns True.
			If Not RunTime() Then
				sMsgDisplayNewFiles = ""
			Else
				e_Mail.Send()
			End If
			e_Mail = Nothing

            SendeMailFromQuaneRia = True
            Exit Function
			
		Else
			' no mailaddress
			SendeMailFromQuaneRia = False
			Exit Function
			
		End If
		
' An SMTP failure is raised again as error 15011 with the original description, which passes it to
' the caller.
ERR_EMAIL_SMTP: 
		e_Mail = Nothing
		sErrString = Err.Description
		Err.Raise(15011, , sErrString)
		
		SendeMailFromQuaneRia = False
		FileClose(1)
		Exit Function
		
ERR_EMAIL_MAPI: 
		e_Mail = Nothing
		' MAPI error 32001 is shown in a message box instead of being raised, and the function
		' returns its default False.
		If Not Err.Number = 32001 Then
			sErrString = Err.Description
			Err.Raise(15011, , sErrString)
		Else
			MsgBox("MAPI Feil: " & CStr(Err.Number) & " " & Err.Description, MsgBoxStyle.Critical)
		End If
		FileClose(1)
		Exit Function
		
	End Function
	
	Public Function TreatLannevo(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
		Dim lcounter As Integer
		Dim bDeletePaymnt As Boolean
		
		On Error GoTo ErrorLannevo
		
		For	Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				' The loop runs backwards so that removing a payment by index does not shift the
				' payments still to be visited.
				For lCounter = oBatch.Payments.Count To 1 Step -1
					bDeletePaymnt = False
					
					For Each oInvoice In oBatch.Payments.Item(lCounter).Invoices
						
						' The bounds are exclusive: invoice 300001 marks its payment for removal,
						' while 300000 and 349999 do not. Non-numeric numbers give Val 0 and never
						' match. One matching invoice is enough to remove the payment.
						If (Val(oInvoice.InvoiceNo) > 300000 And Val(oInvoice.InvoiceNo) < 349999) Or (Val(oInvoice.InvoiceNo) > 900000 And Val(oInvoice.InvoiceNo) < 999999) Then
							'Delete this Payment
							bDeletePaymnt = True
							Exit For 'exit the For Each oInvoice ....
						End If
					Next oInvoice
					
					If bDeletePaymnt Then
						oBatch.Payments.Remove(lCounter)
					End If
					
				Next lCounter
			Next oBatch
		Next oBabelFile
		
		TreatLannevo = True
		Exit Function
		
' Any error returns False, and payments already removed stay removed.
ErrorLannevo: 
		TreatLannevo = False
		
	End Function
	
End Module
