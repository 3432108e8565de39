Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Scripting
Imports VB = Microsoft.VisualBasic
Partial Public Class Batch
	
	' **********************************************************************
	' *    All colFunctions for reading and splitting batches into payments
	' **********************************************************************
	
	' Added 21.06.2006
	Private Function Read_Renberex_UK() As String
		' Read Renberex_UK = Salary for England
		Dim bLastBatch As Boolean
		Dim oPayment As Payment
		bLastBatch = False
		
		sFormatType = "Renberex_UK"
		
		Do 
			If VB.Left(sImportLineBuffer, 3) = "01," Then
				' Header logo record
				sImportLineBuffer = Trim(sImportLineBuffer)
				' Header record "01,". Fields 9, 6, 10 and 3 are read with quotes stripped. The
				' payment date is built from field 4 as its last four characters, then two from
				' position 4, then its first two, so 21/06/2006 becomes 20060621. Field 11 has its
				' hyphens removed.
				oCargo.E_Name = xDelim(sImportLineBuffer, ",", 9, """", "", "")
				' Account
				oCargo.I_Account = xDelim(sImportLineBuffer, ",", 6, """", "", "")
				'UPGRADE_WARNING: Couldn't resolve default property of object Mid(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-A58B-4F1D-AC05-0EEE06677AC1"'
				'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-A58B-4F1D-AC05-0EEE06677AC1"'
				oCargo.DATE_Payment = VB.Right(xDelim(sImportLineBuffer, ",", 4, "", "", ""), 4) & Mid(xDelim(sImportLineBuffer, ",", 4, "", "", ""), 4, 2) & VB.Left(xDelim(sImportLineBuffer, ",", 4, "", "", ""), 2)
				' E_Account
				oCargo.E_Account = xDelim(sImportLineBuffer, ",", 10, """", "", "")
				' TEMP = E_No = No in RENBEREX
				'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-A58B-4F1D-AC05-0EEE06677AC1"'
				oCargo.Temp = Replace(xDelim(sImportLineBuffer, ",", 11, "", "", ""), "-", "")
				' Get the text
				oCargo.FreeText = xDelim(sImportLineBuffer, ",", 3, """", "", "")
				' Read a record on the end of each invoice
				sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))
				
				' The line after a header must be a "02," record. Otherwise BabelImportError is
				' called with code 10010-001.
				If Not VB.Left(sImportLineBuffer, 3) = "02," Then
					'UPGRADE_WARNING: Couldn't resolve default property of object oCargo. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
					BabelError.BabelImportError("Read_Renberex_UK", oCargo.FilenameIn, sImportLineBuffer, "10010-001", "", "", "", 0)
				End If
			End If
			
			' Each pass makes a new payment. Payment.Import reads its records from oFile and
			' returns the first line it did not use, which starts the next pass. If that line is
			' another "01," header, it refreshes oCargo before the next payment.
			oPayment = oPayments.Add("")
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile
			oPayment.ImportFormat = iImportFormat
			oPayment.StatusCode = sStatusCode
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			
			' Changed 22.10.2007
			bLastBatch = True
			' The loop ends only when Import returns an empty buffer, so every remaining record in
			' the file goes into this one batch.
			If Len(sImportLineBuffer) = 0 Then
				Exit Do
			End If
		Loop 
		
		'UPGRADE_NOTE: Object oPayment may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		
		' Add amounts to Batch
		AddInvoiceAmountOnBatch()
		
		' Always empty here, since the loop can only exit on an empty buffer.
		Read_Renberex_UK = sImportLineBuffer
		' End Renberex_UK
	End Function
	''' <summary>
	''' No header handling here. The line passed in is handed straight to Payment.Import, and the
	''' loop runs until Import returns an empty buffer, as in Read_Renberex_UK.
	''' </summary>
	Private Function Read_VelreTec_BACS() As String
		Dim bLastBatch As Boolean
		Dim oPayment As Payment
		bLastBatch = False
		sFormatType = "VelreTec_BACS"
		Do 
			' je nyttig siden regnes med en ny payment..
			' Create Payment-object
			oPayment = oPayments.Add("")
			' Based on information in Profile.cls, find the accounting information
			' regarding account on bank, bank's charges, etc.
			' Find client info, based on information in Company.cls and ClientNo
			' and set to used in payment
			' Populate the payment object with data
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile
			oPayment.ImportFormat = iImportFormat
			oPayment.StatusCode = sStatusCode
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			' Changed 22.10.2007
			bLastBatch = True
			If Len(sImportLineBuffer) = 0 Then
				Exit Do
			End If
		Loop 
		' Add amounts to Invoice
		AddInvoiceAmountOnBatch()
		Read_VelreTec_BACS = sImportLineBuffer
	End Function
	''' <summary>
	''' Same loop as Read_VelreTec_BACS; only the format name differs.
	''' </summary>
	Private Function ReadSage_UK_Bacs() As String
		' For English Sage Bacs
		Dim bLastBatch As Boolean
		Dim oPayment As Payment
		bLastBatch = False
		sFormatType = "Sage_UK_Bacs"
		Do 
			' je nyttig siden regnes med en ny payment..
			' Create Payment-object
			oPayment = oPayments.Add("")
			' Based on information in Profile.cls, find the accounting information
			' regarding account on bank, bank's charges, etc.
			' Find client info, based on information in Company.cls and ClientNo
			' and set to used in payment
			' Populate the payment object with data
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile
			oPayment.ImportFormat = iImportFormat
			oPayment.StatusCode = sStatusCode
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			' Changed 22.10.2007
			bLastBatch = True
			If Len(sImportLineBuffer) = 0 Then
				Exit Do
			End If
		Loop 
		' Add amounts to Invoice
		AddInvoiceAmountOnBatch()
		ReadSage_UK_Bacs = sImportLineBuffer
	End Function
	Private Function ReadTormefenSingaporeSalary() As String
		Dim bLastBatch As Boolean
		Dim bContinue As Boolean
		Dim oPayment As Payment
		bLastBatch = False
		' The format name ends with a space, and it is saved that way in the FormatType column.
		sFormatType = "TormefenSingaporeSalary "
		
		Do 
			' je nyttig siden regnes med en ny payment..
			' Create Payment-object
			oPayment = oPayments.Add("")
			' Based on information in Profile.cls, find the accounting information
			' regarding account on bank, bank's charges, etc.
			' Find client info, based on information in Company.cls and ClientNo
			' and set to used in payment
			' Populate the payment object with data
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile
			oPayment.ImportFormat = iImportFormat
			oPayment.StatusCode = sStatusCode
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			' Changed 22.10.2007
			bLastBatch = True
			If Len(sImportLineBuffer) = 0 Then
				Exit Do
			End If
		Loop 
		
		' Add amounts to Invoice
		bContinue = AddInvoiceAmountOnBatch()
		'UPGRADE_NOTE: Object oPayment may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		
		ReadTormefenSingaporeSalary = sImportLineBuffer
	End Function
	Private Function ReadZalroMexSingaporeSalary() As String
		Dim bLastBatch As Boolean
		Dim bContinue As Boolean
		Dim oPayment As Payment
		bLastBatch = False
		' This format name also ends with a space, and it is saved as is.
		sFormatType = "ZalroMexSingaporeSalary "
		
		Do 
			' je nyttig siden regnes med en ny payment..
			' Create Payment-object
			oPayment = oPayments.Add("")
			' Based on information in Profile.cls, find the accounting information
			' regarding account on bank, bank's charges, etc.
			' Find client info, based on information in Company.cls and ClientNo
			' and set to used in payment
			' Populate the payment object with data
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile
			oPayment.ImportFormat = iImportFormat
			oPayment.StatusCode = sStatusCode
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			
			' Changed 22.10.2007
			bLastBatch = True
			If Len(sImportLineBuffer) = 0 Then
				Exit Do
			End If
		Loop 
		
		' Add amounts to Invoice
		bContinue = AddInvoiceAmountOnBatch()
		'UPGRADE_NOTE: Object oPayment may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		
		ReadZalroMexSingaporeSalary = sImportLineBuffer
		
	End Function
	''' <summary>
	''' Same loop as the other salary readers. This format name has no trailing space.
	''' </summary>
	Private Function ReadCydazoSG_Salary() As String
		Dim bLastBatch As Boolean
		Dim bContinue As Boolean
		Dim oPayment As Payment
		bLastBatch = False
		
		sFormatType = "CydazoSG_Salary"
		
		Do 
			' je nyttig siden regnes med en ny payment..
			' Create Payment-object
			oPayment = oPayments.Add("")
			' Based on information in Profile.cls, find the accounting information
			' regarding account on bank, bank's charges, etc.
			' Find client info, based on information in Company.cls and ClientNo
			' and set to used in payment
			' Populate the payment object with data
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile
			oPayment.ImportFormat = iImportFormat
			oPayment.StatusCode = sStatusCode
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			
			' Changed 22.10.2007
			bLastBatch = True
			If Len(sImportLineBuffer) = 0 Then
				Exit Do
			End If
		Loop 
		
		' Add amounts to Invoice
		bContinue = AddInvoiceAmountOnBatch()
		'UPGRADE_NOTE: Object oPayment may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		
		ReadCydazoSG_Salary = sImportLineBuffer
	End Function
	' ***************************************************
	' * Property name: Import                           *
	' ***************************************************
	' * Type:          PROC                             *
	' * Brief desc:    Import of files.                 *
	' ***************************************************
	Friend Function Import(ByRef sData As Object) As String
		Dim i As Integer
		
		Import = ""
		
		' sData is the line already read by the caller. It becomes the first line the format
		' reader works on.
		sImportLineBuffer = CStr(sData)
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		' A FileSetup_ID of -1 marks the batch as not using the profile, and this is saved in the
		' ProfileInUse column.
		If i = -1 Then
			bProfileInUse = False
		End If
		
		Import = ReadFile()
		
		' The batch drops its text stream after reading. Each payment keeps the stream it was
		' given in objFile.
		oFile = Nothing
		
	End Function
	' ***************************************************
	' * Property name: ImportEDI                        *
	' ***************************************************
	' * Type:          PROC                             *
	' * Brief desc:    Import file in EDI.              *
	' ***************************************************
	Friend Function ImportEDI(ByRef oLIN As MSXML2.IXMLDOMNode, ByRef oEDIMapping As MSXML2.IXMLDOMElement, ByVal iFilesetup_ID As Integer) As Boolean
		Dim i As Integer
		
		ImportEDI = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		' This reader takes its data from the XML nodes passed in, so the batch's text stream is
		' cleared first.
		oFile = Nothing
		
		i = iImportFormat
		
		ImportEDI = ReadEDIFile(oLIN, oEDIMapping, iFilesetup_ID)
		
		'UPGRADE_NOTE: Object oFile may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
	End Function
	''' <summary>
	''' Each XML wrapper below follows the same steps: check FileSetup_ID, clear oFile, then return
	''' the result of the matching reader. False is returned only if that reader returns False.
	''' </summary>
	Friend Function ImportINS2000(ByRef nodBatch As System.Xml.XmlNode) As Boolean
		Dim i As Integer
		
		ImportINS2000 = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportINS2000 = ReadINS2000(nodBatch)
		
	End Function
	Friend Function ImportBambora_XML(ByRef nodBatch As System.Xml.XmlNode) As Boolean
		Dim i As Integer
		
		ImportBambora_XML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportBambora_XML = ReadBambora_XML(nodBatch)
		
	End Function
	Friend Function ImportKlarna_XML(ByRef nodBatch As System.Xml.XmlNode) As Boolean
		Dim i As Integer
		
		ImportKlarna_XML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportKlarna_XML = ReadKlarna_XML(nodBatch)
		
	End Function
	Friend Function ImportAdyen_XML(ByRef nodBatch As System.Xml.XmlNode) As Boolean
		Dim i As Integer
		
		ImportAdyen_XML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportAdyen_XML = ReadAdyen_XML(nodBatch)
		
	End Function
	Friend Function ImportPayex_XML(ByRef nodBatch As System.Xml.XmlNode, nsMgr As System.Xml.XmlNamespaceManager) As Boolean
		Dim i As Integer
		
		ImportPayex_XML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportPayex_XML = ReadPayex_XML(nodBatch, nsMgr)
		
	End Function
	Friend Function ImporteFaktura_e2b(ByRef nodBatch As System.Xml.XmlNode, nsMgr As System.Xml.XmlNamespaceManager) As Boolean
		Dim i As Integer
		
		ImporteFaktura_e2b = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImporteFaktura_e2b = ReadeFaktura_e2b(nodBatch, nsMgr)
		
	End Function
	Friend Function ImporteGlobal(ByVal nodBatch As MSXML2.IXMLDOMNode) As Boolean
		Dim i As Integer
		
		ImporteGlobal = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImporteGlobal = ReadeGlobal(nodBatch)
		
	End Function
	Friend Function ImportTellerXML(ByRef nodMerchant As MSXML2.IXMLDOMNode) As Boolean
		Dim i As Integer
		
		ImportTellerXML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportTellerXML = ReadTellerXML(nodMerchant)
		
	End Function
	Friend Function ImportTellerXMLNew(ByRef nodMerchant As MSXML2.IXMLDOMNode) As Boolean
		Dim i As Integer
		
		ImportTellerXMLNew = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportTellerXMLNew = ReadTellerXMLNew(nodMerchant)
		
	End Function
	Friend Function ImportTellerXMLNew_2015(ByVal nodMerchant As MSXML2.IXMLDOMNode) As Boolean
		Dim i As Integer
		
		ImportTellerXMLNew_2015 = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportTellerXMLNew_2015 = ReadTellerXMLNew_2015(nodMerchant)
		
	End Function
	Friend Function ImportTellerCardXML(ByVal nodMerchant As System.Xml.XmlNode) As Boolean
		Dim i As Integer
		
		ImportTellerCardXML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportTellerCardXML = ReadTellerCardXML(nodMerchant)
		
	End Function
	Friend Function ImportCyveNia_XML_Nets(ByVal nodMerchant As System.Xml.XmlNode) As Boolean
		Dim i As Integer
		
		ImportCyveNia_XML_Nets = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportCyveNia_XML_Nets = ReadCyveNia_XML_Nets(nodMerchant)
		
	End Function
	Friend Function ImportVippsXML(ByVal nodPaymentInfo As System.Xml.XmlNode) As Boolean
		Dim i As Integer
		
		ImportVippsXML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportVippsXML = ReadVippsXML(nodPaymentInfo)
		
	End Function
	Friend Function ImportSIXML(ByVal nodPaymentList As System.Xml.XmlNodeList, nsMgr As System.Xml.XmlNamespaceManager) As Boolean
		Dim i As Integer
		
		ImportSIXML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportSIXML = ReadSIXML(nodPaymentList, nsMgr)
		
	End Function
	Friend Function ImportValrobexJDE_Basware_XML(ByVal nodInvoice As MSXML2.IXMLDOMNode) As Boolean
		Dim i As Integer
		
		ImportValrobexJDE_Basware_XML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportValrobexJDE_Basware_XML = ReadValrobexJDE_Basware_XML(nodInvoice)
		
	End Function
	Friend Function ImportValrobexJDE_Basware_GL02_XML(ByVal nodInvoice As System.Xml.XmlNode) As Boolean
		Dim i As Integer
		
		ImportValrobexJDE_Basware_GL02_XML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportValrobexJDE_Basware_GL02_XML = ReadValrobexJDE_Basware_GL02_XML(nodInvoice)
		
	End Function
	Friend Function ImportValrobexJDE_Xledger_Accounts_XML(ByVal nodInvoices As System.Xml.XmlNodeList) As Boolean
		Dim i As Integer
		
		ImportValrobexJDE_Xledger_Accounts_XML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportValrobexJDE_Xledger_Accounts_XML = ReadValrobexJDE_XLedger_Accounts_XML(nodInvoices)
		
	End Function
	Friend Function ImportValrobexJDE_Xledger_Costcenters_XML(ByVal nodInvoices As System.Xml.XmlNodeList) As Boolean
		Dim i As Integer
		
		ImportValrobexJDE_Xledger_Costcenters_XML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportValrobexJDE_Xledger_Costcenters_XML = ReadValrobexJDE_XLedger_Costcenters_XML(nodInvoices)
		
	End Function
	Friend Function ImportValrobexJDE_Xledger_Underregnskap_XML(ByVal nodInvoices As System.Xml.XmlNodeList) As Boolean
		Dim i As Integer
		
		ImportValrobexJDE_Xledger_Underregnskap_XML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportValrobexJDE_Xledger_Underregnskap_XML = ReadValrobexJDE_XLedger_Underregnskap_XML(nodInvoices)
		
	End Function
	Friend Function ImportValrobexJDE_Xledger_Suppliers_XML(ByVal nodInvoices As System.Xml.XmlNodeList) As Boolean
		Dim i As Integer
		
		ImportValrobexJDE_Xledger_Suppliers_XML = False
		
		' Read the second parameter from the menu.ini file
		' This chooses start record.
		i = FileSetup_ID()
		If i = -1 Then
			bProfileInUse = False
		End If
		
		oFile = Nothing
		
		ImportValrobexJDE_Xledger_Suppliers_XML = ReadValrobexJDE_XLedger_Suppliers_XML(nodInvoices)
		
	End Function
	Private Sub Class_Initialize_Renamed()
		' All instancevariables:
		oPayments = New Payments
		' -1 means the sequence numbers were never set. If no reader assigns them, -1 is written
		' to SequenceNoStart and SequenceNoEnd.
		nSequenceNoStart = -1
		nSequenceNoEnd = -1
		sStatusCode = "00"
		sVersion = ""
		sOperatorID = ""
		sFormatType = ""
		sI_EnterpriseNo = ""
		sI_Branch = ""
		'UPGRADE_WARNING: Couldn't resolve default property of object DateSerial(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-A58B-4F1D-AC05-0EEE06677AC1"'
		dDATE_Production = DateSerial("1990", "01", "01")
		'UPGRADE_WARNING: Couldn't resolve default property of object DateSerial(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-A58B-4F1D-AC05-0EEE06677AC1"'
		dDATE_BalanceIN = DateSerial("1990", "01", "01")
		'UPGRADE_WARNING: Couldn't resolve default property of object DateSerial(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-A58B-4F1D-AC05-0EEE06677AC1"'
		dDATE_BalanceOUT = DateSerial("1990", "01", "01")
		' The three dates above start at 1 January 1990, not Nothing. DATE_Production is saved
		' through DateToString, so this default reaches the database when the file gives no date.
		sBatch_ID = ""
		sREF_Own = ""
		sREF_Bank = ""
		' A zero total means "not set yet". The Add...AmountOnBatch methods only sum the payments
		' while the total is still 0.
		nMON_TransferredAmount = 0
		bAmountSetTransferred = False
		nMON_InvoiceAmount = 0
		bAmountSetInvoice = False
		nNo_Of_Transactions = 0
		nNo_Of_Records = 0
		sUNHString = ""
		sBGMString = ""
		sNADString = ""
		sUCIString = ""
		' Stays True unless an Import method finds FileSetup_ID = -1.
		bProfileInUse = True
		iImportFormat = 0
		sVisma_FrmNo = vbNullString
		eVisma_Bank = BabelFiles.Bank.No_Bank_Specified
		sVisma_DatabaseName = vbNullString
		
		sPayType = vbNullString ' Nytt 02.01.06
		bThisIsTBIO = False ' Nytt 26.11.15
		
	End Sub
	Public Sub New()
		MyBase.New()
		' sBUSString is set here, before Class_Initialize_Renamed, which does not touch it.
		sBUSString = ""
		Class_Initialize_Renamed()
	End Sub
	Private Sub Class_Terminate_Renamed()
		oPayments = Nothing
	End Sub
	''' <summary>
	''' Sums the payments' invoice amounts into the batch total, but only while that total is
	''' exactly 0. A total already set from the file is kept, and calling this again never adds the
	''' payments twice. For example, payments of 100.50 and 49.50 give 150, unless the batch already
	''' held a nonzero total. The function always returns True.
	''' </summary>
	Public Overloads Function AddInvoiceAmountOnBatch() As Boolean
		' Must handle ILT-levels
		' and accumulate all ins and outs on grand-batch level
		Dim oPayment As Payment
		Dim iCounter As Integer
		
		
		' If total amount has been set on Payment-level, then total
		' amount has also been set on Batch-level.
		' Only accumulate if amount is not set on Batch-level
		If nMON_InvoiceAmount = 0 Then
			For	Each oPayment In Me.Payments
				nMON_InvoiceAmount = nMON_InvoiceAmount + oPayment.MON_InvoiceAmount
			Next oPayment
		End If
		' The flag is set even when nothing was summed, such as an empty batch or payments that
		' net to zero.
		bAmountSetInvoice = True
		
		oPayment = Nothing
		
		AddInvoiceAmountOnBatch = True
		
	End Function
	''' <summary>
	''' Same rule as AddInvoiceAmountOnBatch, applied to the transferred amounts. It is not called
	''' by the readers in this file.
	''' </summary>
	Public Overloads Function AddTransferredAmountOnBatch() As Boolean
		' Must handle ILT-levels
		' and accumulate all ins and outs on grand-batch level
		Dim oPayment As Payment
		Dim iCounter As Integer
		
		
		' If total amount has been set on Payment-level, then total
		' amount has also been set on Batch-level.
		' Only accumulate if amount is not set on Batch-level
		If nMON_TransferredAmount = 0 Then
			For	Each oPayment In Me.Payments
				nMON_TransferredAmount = nMON_TransferredAmount + oPayment.MON_TransferredAmount
			Next oPayment
		End If
		
		bAmountSetTransferred = True
		
		oPayment = Nothing
		
		AddTransferredAmountOnBatch = True
		
	End Function
	
	Public Function SaveData(ByVal bSQLServer As Boolean, ByRef myBBDBConnectionAccess As System.Data.OleDb.OleDbConnection, ByRef myBBDB_AccessCommand As System.Data.OleDb.OleDbCommand, ByRef bMatchedItemsOnly As Boolean, ByRef lBabelFile_ID As Integer, ByRef lMyID As Integer, ByRef bSaveOnlyThisPayment As Boolean, ByRef bSaveOnlyNameAndAddress As Boolean, ByRef bUseCommitAgainstBBDB As Boolean) As Boolean
		Dim sSQL As String, sErrorString As String
		Dim bReturnValue As Boolean
		Dim iBatchCounter, iPaymentCounter As Integer
		Dim oPayment As Payment
		
		On Error GoTo saveerr
		
		' When bSaveOnlyThisPayment is set, the Batch row is not inserted and only the payments
		' are saved.
		If Not bSaveOnlyThisPayment Then
			sSQL = "INSERT INTO Batch(Company_ID, Babelfile_ID, Batch_ID, "
			sSQL = sSQL & "SequenceNoStart, SequenceNoEnd, StatusCode, "
			sSQL = sSQL & "Version, Operator, FormatType, I_EnterpriseNo, "
			sSQL = sSQL & "I_Branch, DATE_Production, REF_Own, REF_Bank, "
			sSQL = sSQL & "MON_TransferredAmount, MON_InvoiceAmount, AmountSetTransferred, AmountSetInvoice, "
			sSQL = sSQL & "No_Of_Transactions, No_Of_Records, ImportFormat, IsSEPAPaymentSet, ThisIsTBIO, ProfileInUse) "
			' Numbers are joined into the SQL with Str. Str always writes a period as the decimal
			' separator, whatever the culture, and puts a leading space before non-negative
			' values, so Trim is needed. For example, Str(1234.5) gives " 1234.5".
			sSQL = sSQL & "VALUES(" & Trim(Str(oProfile.Company_ID)) & ", " & Trim(Str(lBabelFile_ID))
			sSQL = sSQL & ", " & Trim(Str(lMyID))
			sSQL = sSQL & ", " & Trim(Str(nSequenceNoStart))
			' Only StatusCode through REF_Bank go in as ? parameters. OLE DB binds them by
			' position, not by name, so the AddWithValue calls below must stay in the same order
			' as these nine placeholders.
			sSQL = sSQL & ", " & Trim(Str(nSequenceNoEnd)) & ", ?"
			sSQL = sSQL & ", ?, ?"
			sSQL = sSQL & ", ?, ?"
			sSQL = sSQL & ", ?"
			sSQL = sSQL & ", ?"
			sSQL = sSQL & ", ?, ?"
			' XNET 07.03.2011
			'UPGRADE_WARNING: Couldn't resolve default property of object nMON_TransferredAmount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6B35FFD2-A58B-4F1D-AC05-0EEE06677AC1"'
			sSQL = sSQL & ", " & Trim(Str(nMON_TransferredAmount)) & ", " & Trim(Str(nMON_InvoiceAmount))
			
			If bSQLServer Then
				' In VB True is -1, so -CInt turns the flags into 1 and 0 for SQL Server's bit
				' columns.
				sSQL = sSQL & ", " & CStr(-CInt(bAmountSetTransferred)) & ", " & CStr(-CInt(bAmountSetInvoice))
				sSQL = sSQL & ", " & Trim(Str(nNo_Of_Transactions)) & ", " & Trim(Str(nNo_Of_Records))
				' XNET 14.06.2012
				sSQL = sSQL & ", " & Trim(Str(iImportFormat))
				' XokNET 11.02.2013
				sSQL = sSQL & ", " & CStr(-CInt(bIsSEPAPaymentSet))
				' XNET 26.11.2015
				sSQL = sSQL & ", " & CStr(-CInt(bThisIsTBIO)) & ", " & CStr(-CInt(bProfileInUse))
			Else
				' For Access the flags are passed through Str, which gives the Boolean as text
				' rather than the 1/0 used for SQL Server.
				sSQL = sSQL & ", " & Str(bAmountSetTransferred) & ", " & Str(bAmountSetInvoice)
				sSQL = sSQL & ", " & Trim(Str(nNo_Of_Transactions)) & ", " & Trim(Str(nNo_Of_Records))
				' XNET 14.06.2012
				sSQL = sSQL & ", " & Trim(Str(iImportFormat))
				' XokNET 11.02.2013
				sSQL = sSQL & ", " & Str(bIsSEPAPaymentSet)
				' XNET 26.11.2015
				sSQL = sSQL & ", " & Str(bThisIsTBIO) & ", " & Str(bProfileInUse)
			End If
			sSQL = sSQL & ")"
			
			myBBDB_AccessCommand.CommandText = sSQL
			myBBDB_AccessCommand.Parameters.Clear()
			myBBDB_AccessCommand.Parameters.AddWithValue("@StatusCode", If(sStatusCode, ""))
			' Only the last seven characters of the version are stored.
			myBBDB_AccessCommand.Parameters.AddWithValue("@Version", Right(sVersion, 7))
			myBBDB_AccessCommand.Parameters.AddWithValue("@Operator", If(sOperatorID, ""))
			myBBDB_AccessCommand.Parameters.AddWithValue("@FormatType", If(sFormatType, ""))
			myBBDB_AccessCommand.Parameters.AddWithValue("@I_EnterpriseNo", If(sI_EnterpriseNo, ""))
			' The branch is cleaned with ReplaceIllegalCharactersInString and cut to at most 20
			' characters.
			myBBDB_AccessCommand.Parameters.AddWithValue("@I_Branch", Left(ReplaceIllegalCharactersInString(sI_Branch, False), 20))
			' The If(x, "") calls turn a Nothing string into an empty one, so every placeholder
			' gets a value.
			myBBDB_AccessCommand.Parameters.AddWithValue("@DATE_Production", If(DateToString(dDATE_Production), ""))
			myBBDB_AccessCommand.Parameters.AddWithValue("@REF_Own", If(sREF_Own, ""))
			myBBDB_AccessCommand.Parameters.AddWithValue("@REF_Bank", If(sREF_Bank, ""))
			
			' Exactly one row must be inserted. Any other count raises 14000, which saveerr below
			' turns into a 999 error with the SQL text added.
			If myBBDB_AccessCommand.ExecuteNonQuery() <> 1 Then
				Err.Raise(14000, "Batch", sErrorString & vbCrLf & vbCrLf & "SQL: " & sSQL) ' XokNET 22.03.2013
			Else
				
			End If
			myBBDB_AccessCommand.Parameters.Clear()
			
		Else
		End If
		
		iPaymentCounter = 0
		' Each payment gets its own Index as the counter. The result returned is only the last
		' payment's result, and a batch with no payments returns False.
		For	Each oPayment In Me.Payments
			iPaymentCounter = oPayment.Index
			bReturnValue = oPayment.SaveData(bSQLServer, myBBDBConnectionAccess, myBBDB_AccessCommand, bMatchedItemsOnly, lBabelFile_ID, lMyID, iPaymentCounter, bSaveOnlyThisPayment, bSaveOnlyNameAndAddress, bUseCommitAgainstBBDB)
		Next oPayment
		
		SaveData = bReturnValue
		
		Exit Function
		
saveerr: 
		
		' XokNET 22.03.2013
		If Err.Number = 999 Then
			Err.Raise(Err.Number, Err.Source, Err.Description)
		Else
			Err.Raise(999, "Batch", Err.Description & vbCrLf & vbCrLf & "SQL: " & sSQL)
		End If
		
		SaveData = False
		
		'UPGRADE_NOTE: Object oPayment may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
		
	End Function
End Class
