' Builds EDIFACT-style payment segments and writes them to the export file through one shared
' writer. Each segment builder assembles a tagged string and passes it to WriteSegment.
' WriteSegment counts segments in lSegmentCounter, adds the "'" terminator and picks a line layout
' from bWrite80, bWriteWithoutCrLf and eReceivingBank. The 80-column layouts keep a partial line
' in sDnBNOR_INPSString, so callers must end with a WriteSegment call that has
' bWriteTheRestOfTheString set. CreateFreetextSEQAmountArray separately groups oPayment's invoice
' texts into length-limited chunks, each paired with its amount sum.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class CAppAdmExport
	
    ''' <summary>
    ''' Returns columns of (text chunk, amount, cumulative invoice count). The text in row 0 is cut
    ''' to lMaxLength. Example with lMaxLength 10: invoice A has 7 chars of text and amount 100, and
    ''' invoice B has 7 chars and amount 50. B would make 14 chars, so column 0 closes as A's text,
    ''' "100", " 2". Column 1 becomes B's text, "50", " 2".
    ''' </summary>
    Private Function CreateFreetextSEQAmountArray(Optional ByRef lMaxLength As Integer = 1750) As String()
        ' Rows sit in the first dimension and chunks in the second, because ReDim Preserve can
        ' only grow the last dimension.
        Dim aContent(,) As String
        Dim iCounter As Integer = 0
        Dim iLinecounter As Integer = 0
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sFreetext As String
        Dim sLineFreetext As String
        Dim nAmount As Double = 0
        Dim nLineAmount As Double = 0

        sFreetext = ""

        For Each oInvoice In oPayment.Invoices
            iLinecounter = iLinecounter + 1
            nAmount = nAmount + oInvoice.MON_InvoiceAmount
            ' Add Freetext to sLineFreetext
            For Each oFreetext In oInvoice.Freetexts
                sLineFreetext = sLineFreetext & RTrim(oFreetext.Text) & " "
            Next oFreetext
            ' The current invoice's text would overflow the open chunk, so the chunk is closed
            ' without it. Its text and amount are carried into the next chunk.
            If Len(sFreetext) + Len(sLineFreetext) > lMaxLength Then
                nLineAmount = oInvoice.MON_InvoiceAmount
                If Len(sFreetext) = 0 Then
                    sFreetext = sLineFreetext
                    sLineFreetext = ""
                    nLineAmount = 0
                End If
                ReDim Preserve aContent(2, iCounter)
                aContent(0, iCounter) = Left(sFreetext, lMaxLength)
                ' The check covers the running total including the current invoice, not only the
                ' amount written below.
                If nAmount < 0 Then
                    Err.Raise(15135, "CreateFreetext", LRS(15135) & vbCrLf & vbCrLf & LRS(10016))
                End If
                ' Str puts a leading space before non-negative numbers, which Trim removes here.
                aContent(1, iCounter) = Trim(Str(nAmount - nLineAmount))
                aContent(2, iCounter) = Str(iLinecounter)
                sFreetext = sLineFreetext
                sLineFreetext = ""
                iCounter = iCounter + 1
                nAmount = nLineAmount
            Else
                sFreetext = sFreetext & sLineFreetext
                sLineFreetext = ""
            End If

        Next oInvoice
        If Len(sFreetext) > 0 Then
            ReDim Preserve aContent(2, iCounter)
            aContent(0, iCounter) = Left(sFreetext, lMaxLength)
            aContent(1, iCounter) = Trim(Str(nAmount))
            aContent(2, iCounter) = Str(iLinecounter)
            sFreetext = ""
        End If
        ' When no invoice text was gathered at all, one placeholder column with amount "0" is
        ' returned instead of an empty array.
        If Array_IsEmpty(aContent) Then
            ReDim Preserve aContent(2, iCounter)
            aContent(0, iCounter) = ""
            aContent(1, iCounter) = "0"
            aContent(2, iCounter) = Str(iLinecounter)
        End If
        CreateFreetextSEQAmountArray = VB6.CopyArray(aContent)

    End Function
	
	
	''' <summary>
	''' A call with an empty segment and bWriteTheRestOfTheString set writes out the buffered
	''' partial line.
	''' </summary>
	Private Function WriteSegment(ByRef sSegmentString As String,  Optional ByRef bWriteTheRestOfTheString As Boolean = False) As Boolean
		If Not EmptyString((sSegmentString)) Or (bWriteTheRestOfTheString And Not EmptyString(sDnBNOR_INPSString)) Then

            ' UNA segments and buffer flushes are left out of lSegmentCounter.
            If Left(sSegmentString, 3) <> "UNA" Then
                If (bWriteTheRestOfTheString = False) Then
                    lSegmentCounter = lSegmentCounter + 1
                End If
            End If
			If Not EmptyString((sSegmentString)) Then
				sSegmentString = sSegmentString & "'"
			End If
			
			If RunTime() = False And False Then
				'File is written to disk in this part of the function
				oFile.WriteLine((sSegmentString))
			Else
				If bWrite80 Then
					If bWriteTheRestOfTheString Then
						oFile.WriteLine((sDnBNOR_INPSString))
					Else
						sDnBNOR_INPSString = sDnBNOR_INPSString & sSegmentString
						' Only one 80-character line is written per call. Any remainder stays
						' buffered for the next segment or the final flush.
						If Len(sDnBNOR_INPSString) > 80 Then
							oFile.WriteLine((Left(sDnBNOR_INPSString, 80)))
							sDnBNOR_INPSString = Mid(sDnBNOR_INPSString, 81)
						End If
					End If
				Else
                    If bWriteWithoutCrLf Then
                        oFile.Write(sSegmentString)
                    Else
                        ' SEB_NO output gets no line breaks at all, the same as bWriteWithoutCrLf.
                        If eReceivingBank = BabelFiles.Bank.SEB_NO Then
                            'No \r\n in the file
                            oFile.Write(sSegmentString)
                        Else
                            If eReceivingBank = BabelFiles.Bank.DnBNOR_INPS Or eReceivingBank = BabelFiles.Bank.ZenmeTro Or eReceivingBank = BabelFiles.Bank.BBS Then
                                'Write with \r\n
                                If bWriteTheRestOfTheString Then
                                    oFile.WriteLine((sDnBNOR_INPSString))
                                Else
                                    sDnBNOR_INPSString = sDnBNOR_INPSString & sSegmentString
                                    If Len(sDnBNOR_INPSString) > 80 Then
                                        oFile.WriteLine((Left(sDnBNOR_INPSString, 80)))
                                        sDnBNOR_INPSString = Mid(sDnBNOR_INPSString, 81)
                                    End If
                                End If
                            Else
                                ' For other banks, each segment goes on its own line.
                                oFile.WriteLine((sSegmentString))
                            End If
                        End If
                    End If
				End If
				
			End If
			
		End If
		
	End Function
	
	''' <summary>
	''' Example: ("I", "X", "") gives "BUS++IN++X". sAdditionalCode is appended without a separator,
	''' so the caller supplies any it needs.
	''' </summary>
	Private Function WriteBUSSegment(ByRef sPaymentType As String,  Optional ByRef sPayCode As String = "", Optional ByRef sAdditionalCode As String = "") As Boolean
		Dim sSegmentString As String
		sSegmentString = "BUS++"
		If sPaymentType = "I" Then
			sSegmentString = sSegmentString & "IN"
		Else
			sSegmentString = sSegmentString & "DO"
		End If
		If Not EmptyString((sPayCode)) Then
			sSegmentString = sSegmentString & ("++" & sPayCode)
		End If
		If Not EmptyString((sAdditionalCode)) Then
			sSegmentString = sSegmentString & sAdditionalCode
		End If
		WriteSegment(sSegmentString)
		
	End Function
	Private Function WriteCNTSegment() As Boolean
		Dim sSegmentString As String
		
		' Uses the LIN count accumulated elsewhere. A count of 12 gives "CNT+LIN:12".
		sSegmentString = "CNT+LIN:" & Trim(Str(lLINCounter))
		WriteSegment(sSegmentString)
		
	End Function
	
	
	''' <summary>
	''' Example: ("NOK", "EUR", "9.5") gives "CUX+2:NOK+3:EUR+9.5". With only a transfer currency,
	''' the first element stays empty, as in "CUX++3:EUR".
	''' </summary>
	Private Function WriteCUXSegment(ByRef sInvoiceCurrency As String, ByRef sTransferCurrency As String,  Optional ByRef sExchangeRate As String = "") As Boolean
		
		Dim sSegmentString As String
		
		sSegmentString = "CUX+"
		If Not EmptyString((sInvoiceCurrency)) Then
			sSegmentString = sSegmentString & "2:" & sInvoiceCurrency
			If Not EmptyString((sTransferCurrency)) Then
				sSegmentString = sSegmentString & "+3:" & sTransferCurrency
			End If
		ElseIf Not EmptyString((sTransferCurrency)) Then 
			sSegmentString = sSegmentString & "+3:" & sTransferCurrency
		End If
		
		If sExchangeRate <> "" Then
			' With Option Strict Off, the string is converted to a number for this test, so a rate
			' of "0" is skipped.
			If sExchangeRate <> 0 Then
				sSegmentString = sSegmentString & "+" & sExchangeRate
			End If
		End If
		' "CUX+" is 4 characters, so the segment is written only when something was appended.
		If Len(sSegmentString) > 4 Then
			WriteSegment(sSegmentString)
		End If
		
	End Function
	
	Private Function WriteDOCSegment(ByRef sQualifier As String, ByRef sReference As String,  Optional ByRef iMaxLength As Short = 35) As Boolean
		Dim sSegmentString As String
		
		sSegmentString = "DOC+" & sQualifier
		
		If Not EmptyString((sReference)) Then
			' The reference is passed through CheckForSeperators and right-trimmed before being
			' cut to iMaxLength, which defaults to 35.
			sSegmentString = sSegmentString & "+" & Left(RTrim(CheckForSeperators(sReference)), iMaxLength)
		End If
		
		If Len(sSegmentString) > 4 Then
			WriteSegment(sSegmentString)
		End If
		
	End Function
	
	Private Function WriteDTMSegment(ByRef sQualifier As String, ByRef sDate As String, ByRef sFormat As String, Optional ByRef bNotEarlierThanToday As Boolean = False) As Boolean
		Dim sSegmentString As String
		
		sSegmentString = ""
		
		' sDate is ByRef, so a past date is also replaced in the caller's variable by today's
		' date.
		If bNotEarlierThanToday Then
			If StringToDate(sDate) < Now Then
                sDate = DateToString(Now)
			End If
		End If
		
		' Only format 102 produces output, as "DTM+<qualifier>:YYYYMMDD:102". Any other format
		' writes no segment.
		Select Case sFormat
			Case "102"
				sSegmentString = "DTM+" & sQualifier & ":" & VB6.Format(StringToDate(sDate), "YYYYMMDD") & ":" & sFormat
			Case Else
		End Select
		
		If Len(sSegmentString) > 0 Then
			WriteSegment(sSegmentString)
		End If
		
	End Function
	
	''' <summary>
	''' Outgoing payments map to code 15 when both charge flags are set, 14 for domestic only, and
	''' 13 otherwise. Incoming payments map to 13 when both are set, 14 for domestic only, and 15
	''' otherwise.
	''' </summary>
	Private Function WriteFCASegment(ByVal bChargeMeDomestic As Boolean, ByVal bChargeMeAbroad As Boolean, ByVal bOutgoingPayment As Boolean) As Boolean
		Dim sSegmentString As String
		
		sSegmentString = "FCA+"
		
		If bOutgoingPayment Then
			If bChargeMeDomestic Then
				If bChargeMeAbroad Then
					sSegmentString = sSegmentString & "15"
				Else
					sSegmentString = sSegmentString & "14"
				End If
			Else
				sSegmentString = sSegmentString & "13"
			End If
		Else
			If bChargeMeDomestic Then
				If bChargeMeAbroad Then
					sSegmentString = sSegmentString & "13"
				Else
					sSegmentString = sSegmentString & "14"
				End If
			Else
				sSegmentString = sSegmentString & "15"
			End If
		End If
		
		If Len(sSegmentString) > 4 Then
			WriteSegment(sSegmentString)
		End If
		
	End Function

End Class
