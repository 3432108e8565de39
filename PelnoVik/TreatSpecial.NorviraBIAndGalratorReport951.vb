Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Partial Module TreatSpecial
    ' Read by TreatNorviraBI; nothing in this program sets it, so it stays False.
    Private gbAnnotatedOutput As Boolean
	' XNET 25.10.2011
	
	''' <summary>
	''' Marks each OCR payment OLD or NEW by the trimmed KID length. Any error is logged and the
	''' function returns False.
	''' </summary>
	Friend Function TreatNorviraBI(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oProfile As valdeNia.Profile, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef oOwnerForm As System.Windows.Forms.Form, ByRef bSilent As Boolean) As Boolean

        ' Sjekk lengden på KID. Hvis 15, sett Payment.VB_ClientNo = "OLD", ellers "NEW"
        ' Benytt VB_ClientNo til å legge ut 2 manBatch med de 2 filene.

		On Error GoTo ERR_TREAT_SPECIAL
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					'We are only interested in OCR-payments
                    If vb_Utils.IsOCR(oPayment.PayCode) Then
                        For Each oInvoice In oPayment.Invoices
                            ' The value is overwritten for every invoice, so the last invoice of
                            ' the payment decides. A 15-character trimmed Unique_Id gives OLD, any
                            ' other length (including empty) gives NEW.
                            If Len(Trim$(oInvoice.Unique_Id)) = 15 Then
                                oPayment.VB_ClientNo = "OLD"
                            Else
                                oPayment.VB_ClientNo = "NEW"
                            End If
                        Next oInvoice
                    Else
                        ' set exported to true for autogiros and avtalegiros
                        If gbAnnotatedOutput Then
                            oPayment.Exported = True 'Avoid posting manually
                        End If
                    End If
				Next
			Next
		Next oBabelFile
		
		TreatNorviraBI = True
		
		Exit Function
		
ERR_TREAT_SPECIAL: 
        TreatNorviraBI = False
        oBabelLog.AddLogEvent(LRSCommon(11063, "TreatSpecial") & ErrorToString(Err.Number), vbLog.vbLogEventType.LOGERROR)
	End Function
	
	''' <summary>
	''' Returns a (field, row) array with one row per DESCRIPTION under the matching ACCOUNT. Fields
	''' 0-8 are KIDLENGTH, BY_ACCTNO start/length, CL_ACCTNO start/length, ITEM_ID_NO start/length,
	''' CDV and PATTERN. Field 9 is only filled when no account matches.
	''' </summary>
	Private Function RalnoFenGetKIDDescriptions(ByRef sAccount As String) As String(,)
		' XNET 26.11.2011
		' Reads from a XMLfile;
		' the different descriptions we look for when checking lengths and weights on Clients SigningKey
		'
		' Note: File should reside in BB's root folder! Filename: RalnoFen_Descriptions.xml
		
        Dim oXMLDoc As New Xml.XmlDocument
        Dim oNode As Xml.XmlNode
        Dim oSubNodes As Xml.XmlNodeList
        Dim oSubNode As Xml.XmlNode
        Dim oNodes As Xml.XmlNode
        Dim oClientNode As Xml.XmlNode
        Dim sXPath As String
        Dim i As Integer
        Dim aDescriptions(,) As String
		
		Try
			oXMLDoc.Load(My.Application.Info.DirectoryPath & "\RalnoFen_Descriptions.xml")
			
			' Get the root node;
			oNode = oXMLDoc.DocumentElement

			oClientNode = oNode.SelectSingleNode("//ACCOUNT")

			' Find specific client;
			sXPath = "ACCOUNT[@ACCOUNTNO = '" & sAccount & "']"
			oClientNode = oNode.SelectSingleNode(sXPath)

			If Not oClientNode Is Nothing Then
				' find subnodes (rules)
				oSubNodes = oClientNode.SelectNodes("DESCRIPTION")
				' get the descriptions
				For i = 0 To oSubNodes.Count - 1
					oSubNode = oSubNodes(i)
					' ReDim Preserve can only grow the last dimension, which is why rows are the
					' second index and fields the first.
					ReDim Preserve aDescriptions(9, i)
					
					' KIDLength;
					oNodes = oSubNode.SelectSingleNode("KIDLENGTH")
					' If an element is missing, SelectSingleNode returns Nothing and InnerText
					' raises an error. The Catch rethrows it with the function name added.
					aDescriptions(0, i) = oNodes.InnerText
					
					' By Account, StartPos og Length BY_ACCTNO/STARTPOS og BY_ACCTNO/LENGTH
					' -----------------------------
					oNodes = oSubNode.SelectSingleNode("BY_ACCTNO/STARTPOS")
					aDescriptions(1, i) = oNodes.InnerText
					oNodes = oSubNode.SelectSingleNode("BY_ACCTNO/LENGTH")
					aDescriptions(2, i) = oNodes.InnerText
					' Client Account, StartPos og Length CL_ACCTNO/STARTPOS og CL_ACCTNO/LENGTH
					' -----------------------------
					oNodes = oSubNode.SelectSingleNode("CL_ACCTNO/STARTPOS")
					aDescriptions(3, i) = oNodes.InnerText
					oNodes = oSubNode.SelectSingleNode("CL_ACCTNO/LENGTH")
					aDescriptions(4, i) = oNodes.InnerText
					' KID, StartPos og Length ITEM_ID_NO/STARTPOS og ITEM_ID_NO/LENGTH
					' -----------------------------
					oNodes = oSubNode.SelectSingleNode("ITEM_ID_NO/STARTPOS")
					aDescriptions(5, i) = oNodes.InnerText
					oNodes = oSubNode.SelectSingleNode("ITEM_ID_NO/LENGTH")
					aDescriptions(6, i) = oNodes.InnerText
					' CDV;
					' -----------------------------
					oNodes = oSubNode.SelectSingleNode("CDV")
					aDescriptions(7, i) = oNodes.InnerText
					' pattern for extracting from Invoicetext
					oNodes = oSubNode.SelectSingleNode("PATTERN")
					aDescriptions(8, i) = oNodes.InnerText

				Next i
			Else
				' No account found;
				ReDim aDescriptions(9, 0)
				' With no matching account, a single row of "-1" values is returned, with an empty
				' pattern.
				aDescriptions(0, 0) = "-1"
				aDescriptions(1, 0) = "-1"
				aDescriptions(2, 0) = "-1"
				aDescriptions(3, 0) = "-1"
				aDescriptions(4, 0) = "-1"
				aDescriptions(5, 0) = "-1"
				aDescriptions(6, 0) = "-1"
				aDescriptions(7, 0) = "-1"
				aDescriptions(8, 0) = ""
				' Assigning False to a String element stores the text "False".
				aDescriptions(9, 0) = False 'Used for checking if client has own specialcheckings
			End If

		Catch ex As Exception
			Throw New Exception("Function: RalnoFenGetKIDDescriptions" & vbCrLf & ex.Message, ex)

		Finally
			If Not oNodes Is Nothing Then
				oNodes = Nothing
			End If
			If Not oSubNode Is Nothing Then
				oSubNode = Nothing
			End If
			If Not oSubNodes Is Nothing Then
				oSubNode = Nothing
			End If
			If Not oClientNode Is Nothing Then
				oClientNode = Nothing
			End If
			If Not oNode Is Nothing Then
				oNode = Nothing
			End If
			If Not oXMLDoc Is Nothing Then
				oXMLDoc = Nothing
			End If
		End Try

		' The caller gets a copy of the array.
		Return VB6.CopyArray(aDescriptions)

    End Function
	''' <summary>
	''' Returns the text of each DESCRIPTION under the first INVOICE node. With no INVOICE node the
	''' error is rethrown as a PaymentException. With no DESCRIPTION nodes the array is never
	''' dimensioned.
	''' </summary>
	Private Function RalnoFenGetInvDescriptions(ByRef sAccount As String) As String()
		' XNET 26.11.2011
		' Reads from a XMLfile;
		' the different descriptions we look for when checking lengths and weights on Clients SigningKey
		'
		' Note: File should reside in BB's root folder! Filename: RalnoFen_Descriptions.xml
		
		Dim oXMLDoc As New Xml.XmlDocument
        Dim oNode As Xml.XmlNode
        Dim oNodes As Xml.XmlNodeList
        Dim oSubNode As Xml.XmlNode
        Dim oInvoiceNode As Xml.XmlNode
		Dim sTmp As String
		Dim i As Integer
		Dim aDescriptions() As String
		
		Try
			oXMLDoc.Load(My.Application.Info.DirectoryPath & "\RalnoFen_Descriptions.xml")
			
			' Get the root node;
			oNode = oXMLDoc.DocumentElement

			oInvoiceNode = oNode.SelectSingleNode("//INVOICE")
			oNodes = oInvoiceNode.SelectNodes("DESCRIPTION")
			
			For i = 0 To oNodes.Count - 1
				oSubNode = oNodes(i)
				ReDim Preserve aDescriptions(i)
				aDescriptions(i) = oSubNode.InnerText
			Next i

		Catch ex As Exception
			Throw New valdeNia.Payment.PaymentException("Function: RalnoFenGetInvDescriptions" & vbCrLf & ex.Message, ex)

		Finally
			If Not oSubNode Is Nothing Then
				oSubNode = Nothing
			End If
			If Not oNodes Is Nothing Then
				oSubNode = Nothing
			End If
			If Not oInvoiceNode Is Nothing Then
				oInvoiceNode = Nothing
			End If
			If Not oNode Is Nothing Then
				oNode = Nothing
			End If
			If Not oXMLDoc Is Nothing Then
				oXMLDoc = Nothing
			End If
		End Try

		Return VB6.CopyArray(aDescriptions)

    End Function
	Friend Function TreatPelrevexSG(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
		' BAL UTEN BIC eller konto. start med land | BIC | konto (dette er kun for Singapore-kunder?)
		
		On Error GoTo ERR_TREAT_SPECIAL
		
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					' An empty SWIFT code makes InStr return 1. Replace with an empty search
					' string then leaves the account unchanged.
					If InStr(oPayment.E_Account, oPayment.BANK_SWIFTCode) > 0 Then
						oPayment.E_Account = Replace(oPayment.E_Account, oPayment.BANK_SWIFTCode, "")
					End If
					' Characters 5-6 of a BIC are its country code, so a Singapore BIC also
					' qualifies when BANK_CountryCode is not SG.
					If oPayment.MON_InvoiceCurrency = "SGD" And (oPayment.BANK_CountryCode = "SG" Or Mid(oPayment.BANK_SWIFTCode, 5, 2) = "SG") Then
						' With a branch number already entered, the payment is sent as ACH. The
						' name is cut to 20 characters, and the invoice number becomes the
						' freetext only when the invoice has none.
						If (oPayment.PayType = "D") And Not EmptyString(oPayment.BANK_BranchNo) Then
							' have entered bankbranchcode;
							oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SGCode
							oPayment.E_Name = Left(oPayment.E_Name, 20)
							For Each oInvoice In oPayment.Invoices
								If oInvoice.Freetexts.Count = 0 Then
									' add invoicenumer as freetext
									oFreeText = oInvoice.Freetexts.Add("")
									oFreeText.Text = Trim(oInvoice.InvoiceNo)
								End If
							Next
							oPayment.DnBNORTBIPayType = "ACH" ' Local Payment Code
						ElseIf (oPayment.PayType = "D" Or oPayment.PayType = "S") Then
							' old;
							oPayment.PayType = "D"
							oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SGCode
							' XNET 20.12.2012
							oPayment.BANK_BranchNo = Mid(oPayment.E_Account, 1, 7)
							oPayment.E_Account = Mid(oPayment.E_Account, 8)
							oPayment.E_Name = Left(oPayment.E_Name, 20)
							For Each oInvoice In oPayment.Invoices
							Next
							oPayment.DnBNORTBIPayType = "ACH" ' Local Payment Code
						End If
						
					End If
				Next oPayment
			Next oBatch
		Next oBabelFile
		
		TreatPelrevexSG = True
		
		Exit Function
		
ERR_TREAT_SPECIAL: 
		TreatPelrevexSG = False
	End Function
	''' <summary>
	''' There is no error handler here, so any error reaches the caller instead of returning False.
	''' </summary>
	Friend Function TreatLanneDor(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short, ByRef sSpecial As String) As Boolean
		'Payments dated before today get todays date, and all payments are set as domestic (paycode 150).
		'A freetext starting with "Z" followed by digits is used as KID.
		'Invoices with a KID get paycode 301. If the KID does not start with "01", "73" or "75",
		'the freetexts of the invoice are removed.
		'If the receivers country is the same as the one in the BIC, the payment is set as domestic (PayType D).
		Dim sI_Account As String
		Dim sOwnText As String
		Dim sStr As String
        Dim iCounter As Integer

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    'Sett DATE_Payment til dagens dato hvis den er tidligere
                    If Val(oPayment.DATE_Payment) < Val(Year(Now()) & Right("0" & Month(Now()), 2) & Right("0" & DateAndTime.Day(Now()), 2)) Then
                        oPayment.DATE_Payment = Year(Now()) & Right("0" & Month(Now()), 2) & Right("0" & DateAndTime.Day(Now()), 2) 'set to today
                    End If

                    oPayment.PayCode = "150"  ' Set to domestic payment code
                    For Each oInvoice In oPayment.Invoices
                        For Each oFreeText In oInvoice.Freetexts
                            sOwnText = oFreeText.Text
                            ' Only characters 2-9 must be numeric. Everything after the Z is kept
                            ' as KID, trimmed. If several freetexts match, the last one wins.
                            If Left(sOwnText, 1) = "Z" And vb_Utils.vbIsNumeric(Mid(sOwnText, 2, 8), "") Then
                                'skip the Z in the KID and remove blanks
                                oInvoice.Unique_Id = Trim(Mid(sOwnText, 2))
                            End If
                        Next
                        ' set as QR-payments
                        If oInvoice.Unique_Id <> "" Then
                            oPayment.PayCode = "301"
                            ' The first two characters of the KID decide whether its freetexts are
                            ' kept.
                            Select Case Left(oInvoice.Unique_Id, 2) ' de 2 første er 01,73 eller 75
                                Case "01", "73", "75"
                                    ' shoud be OK, leave it to be TBI
                                Case Else
                                    ' remove all freetexts
                                    For iCounter = oInvoice.Freetexts.Count To 1 Step -1
                                        oInvoice.Freetexts.Remove(iCounter)
                                    Next iCounter
                            End Select
                        End If
                    Next oInvoice

                    'Hvis MON_TransferCurrency = NN eller MON_TransferCurrency= NS_> oPayment.MON_TransferCurrency = NOK
                    Select Case Trim(UCase(oPayment.MON_TransferCurrency))
                        ' Only NN and NS map to NOK. Every other value, including empty, becomes
                        ' DKK for both transfer and invoice currency.
                        Case "NN", "NS"
                            oPayment.MON_TransferCurrency = "NOK"
                        Case Else
                            ' ellers betales det i DKK
                            oPayment.MON_TransferCurrency = "DKK"
                            oPayment.MON_InvoiceCurrency = "DKK"
                    End Select

                    'Sett BANK_BranchType til SwiftAddress
                    ' NB! No fallback on Sending bank swift
                    sI_Account = ""
                    ' sI_Account is reset before each lookup so a BIC found for the previous
                    ' payment is not reused.
                    bb_utils.FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sI_Account, True, "", "")

                    ' Characters 5-6 of the BIC give the country; an empty BIC gives an empty
                    ' country code.
                    sStr = Mid(sI_Account, 5, 2) ' Set Country equal to the one in BIC
                    oPayment.I_CountryCode = sStr
                    oPayment.BANK_I_SWIFTCode = sI_Account
                    oPayment.BANK_I_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT

                    ' Samme land som mottaker => innenlandsk
                    If oPayment.I_CountryCode = oPayment.E_CountryCode Then
                        oPayment.PayType = "D"
                    End If

                Next
            Next
        Next

        TreatLanneDor = True
		
	End Function
	
	Friend Function TreatTelnoFen_Solmelin(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
		Dim sKID As String

		On Error GoTo ERR_TREAT_SPECIAL


		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					'We are only concerned about OCR-payments to this account
                    If oPayment.I_Account = "16440865058" And vb_Utils.IsOCR(oPayment.PayCode) Then
                        oPayment.PayCode = "150"  ' Set to domestic payment code
                        oPayment.Exported = False
                        'KID sendes i kommentarfelt, sammen med GI MED HJERTET.
                        For Each oInvoice In oPayment.Invoices
                            sKID = Trim(oInvoice.Unique_Id)

                            oInvoice.Unique_Id = ""
                            oFreeText = oInvoice.Freetexts.Add()
                            oFreeText.Text = "KID: " & sKID

                            oFreeText = oInvoice.Freetexts.Add()
                            oFreeText.Text = "GI MED HJERTET!"

                        Next oInvoice

                    End If

                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatTelnoFen_Solmelin = True

        Exit Function
		
ERR_TREAT_SPECIAL: 
		TreatTelnoFen_Solmelin = False
		
	End Function
	''' <summary>
	''' Builds report rows as (column, row), again growing only the last dimension. Only payments to
	''' the client's first account are counted. Full and partial repayments are listed in separate
	''' sections with their own sums and a grand total.
	''' </summary>
	Friend Function TreatGalratorSpecialReport951(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oBabelReport As valdeNia.BabelReport, ByRef oReport As valdeNia.Report, ByRef oClient As valdeNia.Client) As Boolean
		Dim aReportArray(,) As Object
		Dim iCounter As Integer
		Dim dSupplemental As Double
		Dim dReversing As Double
		Dim sTmp, sTmp2 As String

		On Error GoTo ERR_Galrator_951

		iCounter = 0
		dSupplemental = 0
        dReversing = 0

		ReDim aReportArray(5, iCounter)

        ' First row must be client ! (used in query to report)
        aReportArray(0, iCounter) = "Klient " & oClient.ClientNo & " " & oClient.Name
        aReportArray(1, iCounter) = "&M"
        iCounter = iCounter + 1
        ReDim Preserve aReportArray(5, iCounter)

        ' heading Fullinnfrielse
        aReportArray(0, iCounter) = "Fullinnfrielse"
        aReportArray(1, iCounter) = "&M"

        ' First collect values for fullinnfrielse
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.I_Account = oClient.Accounts.Item(1).Account Then
                        For Each oInvoice In oPayment.Invoices
                            ' New 30.03.2011 added pad to get CodeOther (fullinnfr/delinnfr) as PartOne-PartTwo;
                            If vb_Utils.xDelim(oInvoice.MyField, "-", 2, "", "", "") = "FULLINNFRIELSE" Then
                                ' Getting only values we want for Fullinnfrielse;
                                ' Accountnumber
                                iCounter = iCounter + 1
                                ReDim Preserve aReportArray(5, iCounter)
                                aReportArray(0, iCounter) = "Lånenr: " & oInvoice.InvoiceNo
                                ' Dato (DATE_Payment)
                                aReportArray(1, iCounter) = StringToDate((oPayment.DATE_Payment))
                                ' Amount (MON_InvoiceAmount)
                                aReportArray(2, iCounter) = VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00")
                                dSupplemental = dSupplemental + (oInvoice.MON_InvoiceAmount / 100)
                                ' Name
                                aReportArray(3, iCounter) = vb_Utils.PadRight(oPayment.E_Name, 30, " ")
                                aReportArray(4, iCounter) = ""
                            End If
                        Next oInvoice
                    End If
                Next
            Next
        Next

		' New empty rows;
		iCounter = iCounter + 1
		ReDim Preserve aReportArray(5, iCounter)
		iCounter = iCounter + 1
		ReDim Preserve aReportArray(5, iCounter)
		aReportArray(0, iCounter) = "&B"
		aReportArray(1, iCounter) = "Sum fullinnfrielse:"
        aReportArray(2, iCounter) = VB6.Format(dSupplemental, "##,##0.00")
        aReportArray(3, iCounter) = ""
        aReportArray(4, iCounter) = ""
		
		' heading Delinnfrielse
		iCounter = iCounter + 1
		ReDim Preserve aReportArray(5, iCounter)
		aReportArray(0, iCounter) = "Delinnfrielse"
		aReportArray(1, iCounter) = "&M"
		' Then collect values for delinnfrielse
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					If oPayment.I_Account = oClient.Accounts.Item(1).Account Then
                        For Each oInvoice In oPayment.Invoices
                            ' New 30.03.2011 added pad to get CodeOther (fullinnfr/delinnfr) as PartOne-PartTwo;
                            If vb_Utils.xDelim(oInvoice.MyField, "-", 2, "", "", "") = "DELINNFRIELSE" Then
								
								' Getting only values we want for Delinnfrielse;
								' Accountnumber
								iCounter = iCounter + 1
								ReDim Preserve aReportArray(5, iCounter)
								aReportArray(0, iCounter) = "Lånenr: " & oInvoice.InvoiceNo
								' Dato (DATE_Payment)
                                aReportArray(1, iCounter) = StringToDate((oPayment.DATE_Payment))
                                ' Amount (MON_InvoiceAmount)
								aReportArray(2, iCounter) = VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00")
								dReversing = dReversing + (oInvoice.MON_InvoiceAmount / 100)
                                ' Name
                                aReportArray(3, iCounter) = oPayment.E_Name
                                aReportArray(4, iCounter) = ""
							End If
						Next oInvoice
					End If
				Next
			Next
		Next
		
		' New empty rows;
		iCounter = iCounter + 1
		ReDim Preserve aReportArray(5, iCounter)
		iCounter = iCounter + 1
		ReDim Preserve aReportArray(5, iCounter)
		aReportArray(0, iCounter) = "&B"
		aReportArray(1, iCounter) = "Sum delinnfrielse:"
        aReportArray(2, iCounter) = VB6.Format(dReversing, "##,##0.00")
        aReportArray(3, iCounter) = ""
        aReportArray(4, iCounter) = ""
		
		' Empty lines;
		iCounter = iCounter + 1
        ReDim Preserve aReportArray(5, iCounter)
        aReportArray(0, iCounter) = ""
        aReportArray(1, iCounter) = ""
        aReportArray(2, iCounter) = ""
        aReportArray(3, iCounter) = ""
        aReportArray(4, iCounter) = ""
		
		' new row
		iCounter = iCounter + 1
        ReDim Preserve aReportArray(5, iCounter)
		aReportArray(0, iCounter) = "&B"
		aReportArray(1, iCounter) = "Sum total:"
		aReportArray(2, iCounter) = VB6.Format(dSupplemental + dReversing, "##,##0.00")
        aReportArray(3, iCounter) = ""
        aReportArray(4, iCounter) = ""

        oReport.ReportNo = "951"
        oReport.Heading = "Innfrielser"

		' Make sure the todays date is always in the filename.
		' So if there are reports on different days some days back/earlier,
		' we still have todays date/time at the end of the filename.

        ' Build new name;
        sTmp = oReport.ExportFilename
        If Len(oReport.ExportType) > 0 Then
            sTmp2 = oReport.ExportFilename
            ' The new name keeps the folder of the existing export filename and replaces the file
            ' part. For example "folder\old.pdf" becomes "folder\Innfrielser_<date-time>.pdf", and
            ' then £ and §§§ are replaced by the client name and number.
            sTmp2 = Left(sTmp2, InStrRev(sTmp2, "\")) & oReport.Heading & "_%YMD_hms%." & oReport.ExportType
            sTmp2 = vb_Utils.ReplaceDateTimeStamp(sTmp2, False)
            sTmp2 = Replace(sTmp2, "£", oClient.Name)
            sTmp2 = Replace(sTmp2, "§§§", oClient.ClientNo)
            oReport.ExportFilename = sTmp2
        End If

		'Report 950 is detailed down to account
		'Report 951 is at total level
		
        oReport.DetailLevel = 1
		
        ' ReportNo and ExportFilename are set back to 950 and the name held before the rename.
        oReport.ReportNo = "950"
        oReport.ExportFilename = sTmp
		
		' Both parameters are ByRef, so this also clears the caller's references.
		oBabelReport = Nothing
		oReport = Nothing
		
		TreatGalratorSpecialReport951 = True
		
		Exit Function
		
ERR_Galrator_951: 
		TreatGalratorSpecialReport951 = False
        ' A failed run negates the report number. sTmp2 is still empty if the error happened
        ' before the filename was built.
        oReport.ReportNo = oReport.ReportNo * -1
        oReport.ExportFilename = sTmp2
		oBabelReport = Nothing
		oReport = Nothing
		
	End Function
	
End Module
