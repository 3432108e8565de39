Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Math
Imports System.IO
Imports System.Windows.Forms
Imports Scripting
Imports VBLib

Partial Module WriteSpecificERP
	
	Private Function Write_SOLVETRO_VismaInfosoftTotals(ByVal sClientNo As String, ByVal oLocalBabelFiles As valdeNia.BabelFiles, ByVal oFile As Scripting.TextStream, ByVal oClient As valdeNia.Client, ByVal nVoucherNo As String, ByVal sVoucherSerial As String, ByVal sVoucherType As String, ByVal sResultAccount As String, ByVal sAccountCurrency As String) As Boolean
		
		Dim dTotalAmount As Double
		Dim sTmpGLAccountNo As String
		Dim sTmpBankAccountNo As String
		Dim sTmpVoucherNo As String
		Dim sTmpGLAccount As String
		Dim sGLCustomerNo As String
		Dim oBabel As BabelFile
		Dim oBatch As valdeNia.Batch
		Dim oPayment As valdeNia.Payment
		Dim oInvoice As valdeNia.Invoice
		Dim bExportStarted As Boolean
		Dim sTmpPayDate As String
		Dim sLine As String
		Dim sSourceSystem As String ' XNET 08.03.2013
		Dim iCounter As Long

		sSourceSystem = ""
		iCounter = 0 ' Only export 1000 records per loop
		Do
			dTotalAmount = 0
			sTmpGLAccountNo = ""
			sTmpBankAccountNo = ""
			sTmpVoucherNo = ""
			sTmpGLAccount = ""
			sGLCustomerNo = ""
			sTmpPayDate = ""
			sSourceSystem = ""
		
			bExportStarted = False
			For Each oBabel In oLocalBabelFiles
				For Each oBatch In oBabel.Batches
					For Each oPayment In oBatch.Payments
						
						If oPayment.VB_ClientNo = sClientNo Then
							
							' Find correct GLAccount for Totals
							For Each oInvoice In oPayment.Invoices
								' Extra1 marks an invoice as already totalled, so each pass of the
								' Do loop skips invoices that earlier passes summed.
								If xDelim(oInvoice.MyField.ToUpper, "|", 1) = "INFOSOFT" And oInvoice.Extra1 <> "HandledInfosoft" And sSourceSystem <> "Naviga" Then
									If oInvoice.MATCH_Final And oInvoice.MATCH_Matched Then ' Only final matches
										
										sTmpGLAccount = oInvoice.MyField
										' The first unhandled Infosoft invoice sets the key for
										' this pass. MyField is split on "|": field 2 is the GL
										' account, 3 the bank account and 4 the voucher number.
										If sTmpVoucherNo = "" Then
											dTotalAmount = 0
											sTmpGLAccountNo = xDelim(sTmpGLAccount, "|", 2)
											sTmpBankAccountNo = xDelim(sTmpGLAccount, "|", 3)
											sTmpVoucherNo = xDelim(sTmpGLAccount, "|", 4)
											sSourceSystem = "Infosoft"
											sGLCustomerNo = ""
											sTmpPayDate = oPayment.DATE_Payment
											sGLCustomerNo = bb_utils.db_SOLVETRO_KontoTilVisma(sTmpGLAccountNo, sTmpBankAccountNo, sTmpVoucherNo, sClientNo)
										End If
										
										' Only invoices with the same GL account, bank account and
										' voucher number as the first one found in this pass are
										' added. Others stay unmarked and are totalled in a later
										' pass.
										If sTmpGLAccountNo = xDelim(sTmpGLAccount, "|", 2) And sTmpBankAccountNo = xDelim(sTmpGLAccount, "|", 3) And sTmpVoucherNo = xDelim(sTmpGLAccount, "|", 4) Then
											dTotalAmount = dTotalAmount + oInvoice.MON_InvoiceAmount
											oInvoice.Extra1 = "HandledInfosoft"
											bExportStarted = True
										End If
										
									End If
								End If
		                
								' Naviga
								' -------------
								If (oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnCustomer Or (xDelim(oInvoice.MyField.ToUpper, "|", 1) = "NAVIGA" Or IsOCR(oPayment.PayCode))) And xDelim(oInvoice.MyField.ToUpper, "|", 1) <> "INFOSOFT" And oInvoice.Extra1 <> "HandledNaviga" And sSourceSystem <> "Infosoft" Then
									' OCR payments are taken even when the invoice is not a final
									' match.
									If (oInvoice.MATCH_Final And oInvoice.MATCH_Matched) Or (IsOCR(oPayment.PayCode)) Then
										
										'-----16.03.2016 - added next IF
										If oPayment.MON_InvoiceCurrency = sAccountCurrency Then 'Only post total in bank account currency
											' Move the total
											sTmpBankAccountNo = sAccountCurrency
											sGLCustomerNo = "15200"
											sTmpPayDate = oPayment.DATE_Payment
											sSourceSystem = "Naviga"
											' Naviga amounts are totalled in a pass of their own,
											' apart from the Infosoft amounts.
											dTotalAmount = dTotalAmount + oInvoice.MON_InvoiceAmount
											oInvoice.Extra1 = "HandledNaviga"
											bExportStarted = True
										End If
										
									End If
								End If
							Next oInvoice
						End If
					Next oPayment
				Next oBatch
			Next oBabel
		
			' Do export to file when dTotalAmount <> 0
			If dTotalAmount <> 0 Then
				' Each pass writes at most one total line, for the key chosen in that pass.
				sLine = WriteVisma_Business_SOLVETRO_MotpostRecord(dTotalAmount, sTmpPayDate, oClient, nVoucherNo, sVoucherSerial, sVoucherType, sGLCustomerNo, sTmpBankAccountNo, sClientNo, sSourceSystem)
				oFile.WriteLine(sLine)
				iCounter = iCounter + 1
		        
				dTotalAmount = 0
				sTmpGLAccountNo = ""
				sTmpBankAccountNo = ""
				sTmpVoucherNo = ""
				sTmpGLAccount = ""
				sGLCustomerNo = ""
				sTmpPayDate = ""
			End If
			' A pass that marks no invoice means none are left to total, so the loop ends.
			' Invoices in another currency are never marked, so they cannot keep the loop alive.
			If Not bExportStarted Then
				Exit Do
			Else
				' iCounter counts the total lines written, so this cap limits the lines
				' written.
				If iCounter > 1000 Then
					Exit Do
				End If
			End If
		Loop
		
	End Function
    Private Function WriteVisma_Business_Headers() As String
        Dim sLine As String
		
        ' Need different layout on EVRITOR
        If sSpecialHandling = "EVRITOR" Then
            ' These column lists must match, in order, the fields written by the record functions.
            ' EVRITOR adds Am after CurAm.
            sLine = "@WaVo(VoNo,VoDt,ValDt,VoTp,Txt,DbAcNo,CrAcNo,CurAm,Am,InvoNo,AGRef,DbTxCd,CrTxCd,Cur)"
        Else
            sLine = "@WaVo(VoNo,VoDt,ValDt,VoTp,Txt,DbAcNo,CrAcNo,CurAm,InvoNo,AGRef,DbTxCd,CrTxCd,Cur)"
        End If
        ' This is checked after the EVRITOR test, so NO_TAX overrides it and drops both tax code
        ' columns.
        If sSpecialHandling = "NO_TAX" Then
            sLine = "@WaVo(VoNo,VoDt,ValDt,VoTp,Txt,DbAcNo,CrAcNo,CurAm,InvoNo,AGRef,Cur)"
			
        End If
		
        WriteVisma_Business_Headers = sLine


    End Function
    Private Function WriteVisma_Business_HeadersSOLVETRO() As String
        Dim sLine As String

        ' SOLVETRO export from Lønn til Hovedbok
        ' method WriteVisma_Business_SOLVETRO_LonnTilHovedbok_H_, then we have an additional field to the @WaVo ExchangeRate
        sLine = "@WaVo(VoNo,VoDt,ValDt,VoTp,Txt,DbAcNo,CrAcNo,CurAm,InvoNo,AGRef,Cur, ExRt, ExRt2, Cur2)"


        WriteVisma_Business_HeadersSOLVETRO = sLine


    End Function
	
	Private Function WriteVisma_Business_InvoiceRecord(ByRef oPayment As valdeNia.Payment, ByRef oInvoice As valdeNia.Invoice, ByRef oClient As valdeNia.Client, ByRef sFreetext As String, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByVal sSpecial As String) As String
		Dim sLine As String

		Dim iLevel As Short = 0
		Dim sAccount As String = ""
        Dim dInvoiceAmount As Double = 0
		
		sLine = ""
		
		' Str gives a positive number a leading space, for example Str(1234) = " 1234", which Trim
		' removes.
		sLine = sLine & """" & Trim(Str(nVoucherNo)) & """" & sSeparator 'VoNo
        sLine = sLine & """" & VB6.Format(StringToDate((oPayment.DATE_Payment)), "YYYYMMDD") & """" & sSeparator 'VoDt
        sLine = sLine & """" & VB6.Format(StringToDate((oPayment.DATE_Payment)), "YYYYMMDD") & """" & sSeparator 'ValDt
		sLine = sLine & """" & sVoucherType & """" & sSeparator 'VoTp
		If Len(sFreetext) > 0 Then
			sLine = sLine & """" & sFreetext & """" & sSeparator 'Txt
			Else
			sLine = sLine & """" & "Betaling" & """" & sSeparator 'Txt
		End If
		
		' The amount is written unsigned, so the sign is carried by the side the customer account
		' is on. A negative amount puts it in DbAcNo and a positive one in CrAcNo.
		If oInvoice.MON_InvoiceAmount < 0 Then
			' Credit customer
			sLine = sLine & """" & oInvoice.CustomerNo & """" & sSeparator 'DbAcNo
			sLine = sLine & """" & """" & sSeparator 'CrAcNo
		Else
			' Debet the customer
			sLine = sLine & """" & """" & sSeparator 'DbAcNo
			sLine = sLine & """" & oInvoice.CustomerNo & """" & sSeparator 'CrAcNo
		End If
		
		''''''''''''''''''''''''''''''''''''''''''
		' CurAm
        ''''''''''''''''''''''''''''''''''''''''''
		sLine = sLine & """" & ConvertFromAmountToString(Abs(oInvoice.MON_InvoiceAmount), , ".") & """" & sSeparator 'CurAm
		
		If sSpecialHandling = "EVRITOR" Then

            ''''''''''''''''''''''''''''''''''''''''''
            ' AM (Norwegian amount)
            ''''''''''''''''''''''''''''''''''''''''''
            If oInvoice.MON_LocalAmount <> 0 Then
                dInvoiceAmount = oInvoice.MON_LocalAmount
            ElseIf oInvoice.MON_AccountAmount <> 0 Then
                dInvoiceAmount = oInvoice.MON_AccountAmount
            Else
                dInvoiceAmount = oInvoice.MON_InvoiceAmount
            End If

            sLine = sLine & """" & ConvertFromAmountToString(Abs(dInvoiceAmount), , ".") & """" & sSeparator 'Am
		End If
		
		
		' InvoiceRecord - AG-ref = MATCH_ID
		sLine = sLine & """" & oInvoice.InvoiceNo & """" & sSeparator 'InvoNo
		sLine = sLine & """" & oInvoice.MATCH_ID & """" & sSeparator 'AGRef
		
		If sSpecialHandling <> "NO_TAX" Then
			
			' The VAT code goes on the same side as the customer account, and the other side gets
			' "0". An empty code is also written as "0".
			If oInvoice.MON_InvoiceAmount < 0 Then
				' Credit customer
                If EmptyString((oInvoice.MATCH_VATCode)) Then
                    sLine = sLine & """0" & """" & sSeparator 'DbTxCd
                Else
                    sLine = sLine & """" & oInvoice.MATCH_VATCode & """" & sSeparator 'DbTxCd
                End If
				sLine = sLine & """0" & """" & sSeparator 'CrTxCd
			Else
				' Debet the customer
				sLine = sLine & """0" & """" & sSeparator 'DbTxCd
                If EmptyString((oInvoice.MATCH_VATCode)) Then
                    sLine = sLine & """0" & """" & sSeparator 'CrTxCd
                Else
                    sLine = sLine & """" & oInvoice.MATCH_VATCode & """" & sSeparator 'CrTxCd
                End If
			End If
			
		End If
		
		sLine = sLine & """" & oPayment.MON_InvoiceCurrency & """" 'Cur
		
		''''''''''''''''''''''''''''''''''''''''''
		' Check for specials for SOLVETRO
		''''''''''''''''''''''''''''''''''''''''''
        If sSpecial.ToUpper = "SOLVETRO_INNBETALINGER" Then
			' Add some specials at the end of the @WaVo
			' Handle for F14005 and F14025                 
            If InStr("F14005F14025F14035F14036F14037F14038", oPayment.VB_ClientNo) > 0 Then ' added 14037 01.04.2014

                ' Changed 01.02.2017 - ExVat can also be 1 or 0
                If xDelim(oInvoice.MyField, "|", 2) = "1.000000" _
                    Or xDelim(oInvoice.MyField, "|", 2) = "0.000000" _
                    Or xDelim(oInvoice.MyField, "|", 2) = "0" Then

                    sLine = sLine & sSeparator & """" & """" & sSeparator 'InvoNo
                    sLine = sLine & """" & """"
                Else
                    sLine = sLine & sSeparator & """" & xDelim(oInvoice.MyField, "|", 2) & """" & sSeparator 'Set AGRef to ERPPolicy-field in case of SOLVETRO
                    sLine = sLine & """" & xDelim(oInvoice.MyField, "|", 2) & """"
                End If
                sLine = sLine & sSeparator & """47" & """"  'ExRt.    column 13, VAT SlsDed = Salgsfradrag
            Else
                If xDelim(oInvoice.MyField, "|", 2) = "1.000000" _
                    Or xDelim(oInvoice.MyField, "|", 2) = "0.000000" _
                    Or xDelim(oInvoice.MyField, "|", 2) = "0" Then

                    sLine = sLine & sSeparator & """" & """" & sSeparator 'InvoNo
                Else
                    sLine = sLine & sSeparator & """" & xDelim(oInvoice.MyField, "|", 2) & """" & sSeparator 'Set AGRef to ERPPolicy-field in case of SOLVETRO
                End If
                ' The separator keeps the column count equal to the other branch.
                sLine = sLine & sSeparator 'ValDt - VAT SlsDed minus
            End If
		End If

		WriteVisma_Business_InvoiceRecord = sLine

	End Function
	
	Private Function WriteVisma_Business_GLBankRecord(ByRef oBatch As valdeNia.Batch, ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByRef sGLAccount As String, ByRef sAccountCurrency As String, ByVal sSpecial As String) As String
		Dim sLine As String
		
		Dim oInvoice As valdeNia.Invoice
        Dim sTmpInvoiceNo As String
		Dim oGLFreeText As valdeNia.Freetext
        Dim dLocalAmount As Double = 0
        Dim oBatchPayment As valdeNia.Payment
		
		
		sLine = ""
		
		sLine = sLine & """" & Trim(Str(nVoucherNo)) & """" & sSeparator 'VoNo
        sLine = sLine & """" & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """" & sSeparator 'VoDt
        sLine = sLine & """" & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """" & sSeparator 'ValDt
		sLine = sLine & """" & sVoucherType & """" & sSeparator 'VoTp

        If sSpecial.ToUpper = "SOLVETRO_INNBETALINGER" Then
            ' Remove the KID
            For Each oInvoice In oPayment.Invoices
                For Each oGLFreeText In oInvoice.Freetexts
                    ' Every free text of every invoice is added with a leading space, so the Txt
                    ' field starts with a space. It is then cut to 40 characters.
                    sTmpInvoiceNo = sTmpInvoiceNo & " " & Trim(oGLFreeText.Text)
                Next oGLFreeText
            Next oInvoice
            sLine = sLine & """" & Left(sTmpInvoiceNo, 40) & """" & sSeparator 'Txt
        Else
            sLine = sLine & """" & "Bankref.: " & Left(oBatch.REF_Bank, 40) & """" & sSeparator 'Txt
        End If

        ' The bank line always debits the given GL account with the batch total, leaving CrAcNo
        ' empty.
        sLine = sLine & """" & sGLAccount & """" & sSeparator 'DbAcNo
        sLine = sLine & """" & """" & sSeparator 'CrAcNo
		
        sLine = sLine & """" & ConvertFromAmountToString(Abs(oBatch.MON_InvoiceAmount), , ".") & """" & sSeparator 'CurAm - ved bruk av Format forsvinner desimaler i Engl. Format

        If sSpecialHandling = "EVRITOR" Then
            ' The Am column holds the local amounts of the batch's final invoices, as on the invoice lines.
            dLocalAmount = 0
            For Each oBatchPayment In oBatch.Payments
                For Each oInvoice In oBatchPayment.Invoices
                    If Not oInvoice.MATCH_Final Then
                    ElseIf oInvoice.MON_LocalAmount <> 0 Then
                        dLocalAmount = dLocalAmount + oInvoice.MON_LocalAmount
                    ElseIf oInvoice.MON_AccountAmount <> 0 Then
                        dLocalAmount = dLocalAmount + oInvoice.MON_AccountAmount
                    Else
                        dLocalAmount = dLocalAmount + oInvoice.MON_InvoiceAmount
                    End If
                Next oInvoice
            Next oBatchPayment
            sLine = sLine & """" & ConvertFromAmountToString(Abs(dLocalAmount), , ".") & """" & sSeparator 'Am
        End If

        sLine = sLine & """" & """" & sSeparator 'InvoNo
        sLine = sLine & """" & """" & sSeparator 'AGRef

        If sSpecialHandling <> "NO_TAX" Then
            sLine = sLine & """0" & """" & sSeparator & """0" & """" & sSeparator 'DbTxCd, CrTxCd ->
        End If

        sLine = sLine & """" & sAccountCurrency & """" 'Cur
		
		''''''''''''''''''''''''''''''''''''''''''
		' Check for specials for SOLVETRO
		''''''''''''''''''''''''''''''''''''''''''
        If sSpecial.ToUpper() = "SOLVETRO_INNBETALINGER" Then
            ' Add some specials at the end of the @WaVo
            ' Handle for F14005 and F14025
            If InStr("F14005F14025F14035F14036F14037F14038", oPayment.VB_ClientNo) > 0 Then ' added 14037 01.04.2014
                ' This uses the same client list and the same "47" column as the invoice lines, so
                ' the bank and invoice lines keep matching columns.
                sLine = sLine & sSeparator & """0" & """" & sSeparator 'InvoNo AGRef
                sLine = sLine & """0" & """"
                sLine = sLine & sSeparator & """47" & """" 'ExRt.    column 13, VAT SlsDed = Salgsfradrag
            Else
                sLine = sLine & sSeparator & sSeparator & sSeparator 'ValDt  AGRef - SlsDed minus
            End If
        End If
		
		WriteVisma_Business_GLBankRecord = sLine
		
	End Function
End Module
