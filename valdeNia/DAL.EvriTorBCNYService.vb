' Looks up open invoice items on a SOAP page, using a comma-separated rule string that names the
' service function, the field to filter on and the search value. The rows that come back are
' turned into an XML text of Result elements and loaded into a fresh ReaderWCF, so the rest of DAL
' can read them as records. RunWCF_EvriTor_BCNY builds the filter and gets a client from
' GetNotificationsPortClient_EU, whose binding comes from GetBindingTransportCredentialOnly. The
' port client reads the rows. It then sets the class's reader flags only when at least one record
' was loaded.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO
Imports System
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Imports valdeNia.BabelFiles
Imports valdeNia.DAL


#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
Partial Public Class DAL

		Private dd As XLedger_Authentication.AuthenticationSoapClient

#Region "WCF ZaldeRo BC_NY"

	''' <summary>
	''' No return value is ever assigned, so callers always get False; the outcome lives in
	''' readerWCF and the bReader_HasRows/bFirstRecordRead/bLastRecordRead fields.
	''' </summary>
	Friend Function RunWCF_EvriTor_BCNY(ByVal sNameOfRule As String, ByVal sWCF As String) As Boolean

		Dim sFunction As String = ""
		Dim sField As String
		Dim sValue As String = ""
		Dim sOperator As String = ""
		Dim sXMLString As String = ""

		Dim lCounter As Long = 0
		Dim sCustomerNo As String = ""
		Dim sInvoiceNo As String = ""
		Dim sAmount As String = ""
		Dim sMatchID As String = ""
		Dim sCurrencyCode As String = ""
		Dim sName As String = ""
		Dim sAddress As String = ""
		Dim sCity As String = ""
		Dim sZip As String = ""
		Dim dtDueDate As String = ""
		Dim bFilter As Boolean = True
		Dim sOriginalPmtTermLastDate As String = ""
		Dim sOriginalPmtTermPossible As String = ""
		Dim dDateValue As Date
		Dim dPmtDiscount As Double = 0
		Dim sDefaultDim2 As String = ""
		Dim sDim2 As String = ""
		Dim sMyField As String = ""
		Dim sReference As String = ""

		Dim bSelected As Boolean = True

		Try
			' sWCF is read by position: part 1 picks the service call, part 2 the field, part 3
			' the criteria, and part 4 is either the decimal part of an amount or, for
			' YourReference, the expected amount.
			sFunction = xDelim(sWCF, ",", 1, """", "", "")
			sValue = xDelim(sWCF, ",", 2, """", "", "")
			sOperator = xDelim(sWCF, ",", 3, """", "", "")
			sField = xDelim(sWCF, ",", 4, """", "", "")

			' A decimal comma splits an amount over parts 3 and 4, so they are joined again with a
			' dot, e.g. "...,Remaining_Amount,1250,50" gives "1250.50".
			If sValue = "Remaining_Amount" Then
				sOperator = sOperator & "." & sField
				If sOperator.IndexOf("/") > -1 Then
					sOperator = Replace(sOperator, ".", ",")
					'Calculate the Value
					sOperator = (CDbl(xDelim(sOperator, "/", 1, "", "", "")) / CDbl(xDelim(sOperator, "/", 2, "", "", ""))).ToString
				End If
				sOperator = sOperator.Replace(",", ".")
			End If
			' Parentheses are removed from every criteria, whatever the field.
			sOperator = sOperator.Replace("(", "").Replace(")", "")

			' A new reader is made on each call, so rows from an earlier call are dropped even if
			' this one fails.
			readerWCF = New ReaderWCF
			readerWCF.NameOfCompany = sCompanyName

			Select Case sFunction

				Case "BBGet_InvoiceItems"
					Dim objBC_NY_Service1 As New EvriTorBC_Ny.BB_GetInvoiceItems
					Dim objBC_NY_Filter1 As New EvriTorBC_Ny.BB_GetInvoiceItems_Filter

					readerWCF.LoadXMLDefintions(sFunction)

					' Maps the rule's field name to the service filter field; the criteria text is
					' adjusted per field to the page's filter syntax.
					Select Case sValue
						Case "Remaining_Amount"
							objBC_NY_Filter1.Field = EvriTorBC_Ny.BB_GetInvoiceItems_Fields.GrossAmount
						Case "Document_No"
							objBC_NY_Filter1.Field = EvriTorBC_Ny.BB_GetInvoiceItems_Fields.Document_No
						Case "Customer_Name"
							objBC_NY_Filter1.Field = EvriTorBC_Ny.BB_GetInvoiceItems_Fields.Name
							' A trailing space is added so a legal-form suffix at the end of the
							' name matches, e.g. "Nordic Trade AS" becomes "NORDIC TRADE AS " and
							' then "NORDIC TRADE". A suffix at the very start has no leading space
							' and is kept.
							sOperator = sOperator.ToUpper & " "

							sOperator = Replace(sOperator, " AS ", "")
							sOperator = Replace(sOperator, " A/S ", "")
							sOperator = Replace(sOperator, " LTD ", "")
							sOperator = Replace(sOperator, " LIMITED ", "")
							sOperator = Replace(sOperator, " GMBH ", "")
							sOperator = Replace(sOperator, " OY ", "")
							sOperator = Replace(sOperator, " OYJ ", "")
							sOperator = Replace(sOperator, " & CO ", "")
							sOperator = Replace(sOperator, " &CO ", "")
							sOperator = Replace(sOperator, " SRL ", "")
							sOperator = Replace(sOperator, " AB ", "")
							sOperator = Replace(sOperator, " OG ", "")
							sOperator = Replace(sOperator, " INC ", "")
							sOperator = Replace(sOperator, " AG ", "")
							sOperator = Replace(sOperator, " APS ", "")

							' "@" makes the match case-insensitive and the stars allow any text
							' around the name.
							sOperator = "@*" & Trim(sOperator) & "*"

						Case "Customer_Address"
							objBC_NY_Filter1.Field = EvriTorBC_Ny.BB_GetInvoiceItems_Fields.Address
							sOperator = "@*" & sOperator.ToUpper & "*"

						Case "Customer_No"
							objBC_NY_Filter1.Field = EvriTorBC_Ny.BB_GetInvoiceItems_Fields.Customer_No

						Case "ExternalDocumentNo"
							objBC_NY_Filter1.Field = EvriTorBC_Ny.BB_GetInvoiceItems_Fields.ExternalDocumentNo
						' For DCCaseNo and any unknown field, no filter is sent.
						Case "DCCaseNo"
							'No filtering for DC or other approaches
							sOperator = ""
						Case "YourReference"
							objBC_NY_Filter1.Field = EvriTorBC_Ny.BB_GetInvoiceItems_Fields.YourReference

						Case Else
							sOperator = ""

					End Select

					objBC_NY_Filter1.Criteria = sOperator

					' Get all rows
					Dim objBC_NY_Filter2 As New EvriTorBC_Ny.BB_GetInvoiceItems_Filter
					' This second filter never has criteria, so the If below always sends a
					' one-element array holding only the field filter.
					objBC_NY_Filter2.Field = EvriTorBC_Ny.BB_GetInvoiceItems_Fields.Document_No
					objBC_NY_Filter2.Criteria = ""
					Dim objBC_NY_Filter As EvriTorBC_Ny.BB_GetInvoiceItems_Filter()
					If objBC_NY_Filter2.Criteria = "" Then
						ReDim objBC_NY_Filter(0)
						objBC_NY_Filter(0) = objBC_NY_Filter1
					Else
						ReDim objBC_NY_Filter(1)
						objBC_NY_Filter(0) = objBC_NY_Filter1
						objBC_NY_Filter(1) = objBC_NY_Filter2
					End If
					Dim BaseURL As String = ERPServiceURL("https://erp.example:7047/EU-BC-SOAP/WS/Company/Page/BB_GetInvoiceItems")

					Dim objBC_NY_Service As EvriTorBC_Ny.BB_GetInvoiceItems_PortClient = GetNotificationsPortClient_EU(GetBindingTransportCredentialOnly(), BaseURL, sERPUID, sERPPWD)

					Dim objBC_NY_Item() As EvriTorBC_Ny.BB_GetInvoiceItems
					Try
						' Nothing is passed as the bookmark and 100 as the size, so at most the
						' first 100 matching rows are read. The client is closed on success and
						' aborted on failure before the error is rethrown to the outer Catch.
						objBC_NY_Item = objBC_NY_Service.ReadMultiple(objBC_NY_Filter, Nothing, 100)
						objBC_NY_Service.Close()
					Catch
						objBC_NY_Service.Abort()
						Throw
					End Try
					' An empty array makes GetUpperBound return -1, so the loop is skipped and an
					' XML text with an empty Returns element is loaded.
					If objBC_NY_Item Is Nothing Then
						objBC_NY_Item = New EvriTorBC_Ny.BB_GetInvoiceItems() {}
					End If

					sXMLString = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf
					sXMLString = sXMLString & "<Returns>" & vbCrLf

					For lCounter = 0 To objBC_NY_Item.GetUpperBound(0)
						sCustomerNo = objBC_NY_Item(lCounter).Customer_No
						sInvoiceNo = System.Security.SecurityElement.Escape(objBC_NY_Item(lCounter).Document_No) 'Her bruker vi DocumentNo som fakturanr, ikke Ext_Doc_No
						sAmount = objBC_NY_Item(lCounter).GrossAmount
						' A trailing "C" marks a credit and becomes a minus sign; a "D" is
						' dropped.
						sAmount = sAmount.Replace("C", "-").Replace("D", "")

						'Må hente ut MatchID for første faktura som må inn i 300 og 14 post
						sMatchID = System.Security.SecurityElement.Escape(objBC_NY_Item(lCounter).Document_No)

						sCurrencyCode = objBC_NY_Item(lCounter).Currency_Code
						' An empty currency code is reported as NOK.
						If EmptyString(sCurrencyCode) Then
							sCurrencyCode = "NOK"
						End If

						' Name and address go through RemoveIllegalXMLCharacters, while city, zip,
						' document number and dimension are entity-escaped; customer number and
						' currency go in unchanged.
						sName = RemoveIllegalXMLCharacters(objBC_NY_Item(lCounter).Name)
						sAddress = RemoveIllegalXMLCharacters(objBC_NY_Item(lCounter).Address)
						sCity = System.Security.SecurityElement.Escape(objBC_NY_Item(lCounter).City)
						sZip = System.Security.SecurityElement.Escape(objBC_NY_Item(lCounter).PostCode)
						dtDueDate = objBC_NY_Item(lCounter).Due_Date.ToString
						bFilter = objBC_NY_Item(lCounter).Open

						sOriginalPmtTermPossible = objBC_NY_Item(lCounter).Original_Pmt_Disc_Possible
						sOriginalPmtTermPossible = sOriginalPmtTermPossible.Replace("C", "-").Replace("D", "")
						dDateValue = objBC_NY_Item(lCounter).Pmt_Discount_Date
						sDim2 = System.Security.SecurityElement.Escape(objBC_NY_Item(lCounter).GlobalDimension1)

						sMyField = bb_utils.CheckForValidCharacters(objBC_NY_Item(lCounter).YourReference, True, True, True, True, "", False, "", False)
						' Once the discount date is more than five days past, the discount is
						' dropped, e.g. a date of the 1st gives the 6th, which is before the 7th,
						' so the discount becomes 0 on the 7th; on the 6th it is kept.
						If DateAdd(DateInterval.Day, 5, dDateValue) < DateTime.Today Then
							sOriginalPmtTermPossible = 0
						End If
						bSelected = True
						' The amount check runs only when more than one row came back; a single
						' row is always kept.
						If objBC_NY_Item.GetUpperBound(0) > 0 Then
							If sValue = "YourReference" Then
								sReference = xDelim(sWCF, ",", 4, """", "", "")
								' A row is kept when its net amount in hundredths equals part 4 of
								' sWCF; Math.Round rounds halves to the even number.
								If Math.Round((CDbl(sAmount) - CDbl(sOriginalPmtTermPossible)) * 100, 0).ToString = sReference Then
									bSelected = True
								Else
									bSelected = False
								End If
							End If
						End If

						If bSelected Then
							sXMLString = sXMLString & "<Result>" & vbCrLf
							sXMLString = sXMLString & "    <BBRET_InvoiceNo>" & sInvoiceNo & "</BBRET_InvoiceNo>" & vbCrLf
							' Net amount in hundredths, e.g. gross 1250.50 less discount 25 gives
							' 122550.
							sXMLString = sXMLString & "    <BBRET_Amount>" & Math.Round((CDbl(sAmount) - CDbl(sOriginalPmtTermPossible)) * 100, 0).ToString & "</BBRET_Amount>" & vbCrLf
							' Brutto and KRabatt use the current culture's group and decimal
							' signs, while BBRET_Amount has no separators.
							sXMLString = sXMLString & "    <Brutto>" & Format(CDbl(sAmount), "##,##0.00") & "</Brutto>" & vbCrLf
							sXMLString = sXMLString & "    <KRabatt>" & Format(CDbl(sOriginalPmtTermPossible), "##,##0.00") & "</KRabatt>" & vbCrLf
							sXMLString = sXMLString & "    <RabattDato>" & Format(dDateValue, "dd.MM.yy") & "</RabattDato>" & vbCrLf
							sXMLString = sXMLString & "    <BBRET_Currency>" & sCurrencyCode & "</BBRET_Currency>" & vbCrLf
							' The due date uses the default Date.ToString format of the current
							' culture, unlike RabattDato.
							sXMLString = sXMLString & "    <FORFALLSDATO>" & dtDueDate & "</FORFALLSDATO>" & vbCrLf
							sXMLString = sXMLString & "    <BBRET_CustomerNo>" & sCustomerNo & "</BBRET_CustomerNo>" & vbCrLf
							sXMLString = sXMLString & "    <BBRET_Name>" & sName & "</BBRET_Name>" & vbCrLf
							sXMLString = sXMLString & "    <BBRET_Address>" & sAddress & "</BBRET_Address>" & vbCrLf
							sXMLString = sXMLString & "    <BBRET_Zip>" & sZip & "</BBRET_Zip>" & vbCrLf
							sXMLString = sXMLString & "    <BBRET_City>" & sCity & "</BBRET_City>" & vbCrLf
							sXMLString = sXMLString & "    <BBRET_Filter>" & IIf(bFilter, "1", "0") & "</BBRET_Filter>" & vbCrLf
							sXMLString = sXMLString & "    <BBRET_MatchID>" & sMatchID & "</BBRET_MatchID>" & vbCrLf
							sXMLString = sXMLString & "    <BBRET_Dim2>" & sDim2 & "</BBRET_Dim2>" & vbCrLf
							sXMLString = sXMLString & "    <BBRET_MyField>" & sMyField & "</BBRET_MyField>" & vbCrLf

							sXMLString = sXMLString & "</Result>" & vbCrLf
						End If

					Next

					sXMLString = sXMLString & "</Returns>"

					' Each Result element under Returns becomes one reader record.
					readerWCF.LoadFromXMLString(sXMLString, "/ISO:Returns/ISO:Result")

					' With no records the flags are left as they were.
					If readerWCF.RecordCount > 0 Then
						bReader_HasRows = True
						bFirstRecordRead = False
						bLastRecordRead = False
					End If
				Case Else

			End Select


		Catch ex As Exception

			' The message includes the XML built so far, which shows how far the row loop got
			' before the error.
			Err.Raise(11151, "DAL.RunWCF_EvriTor_BCNY", "Message: " & ex.Message & vbCrLf & "sXMLString: " & sXMLString)
		End Try

	End Function
	''' <summary>
	''' Builds an EU page client for the given binding and address and sets the user name and
	''' password used for Basic authentication; client is typed Object, so its members are bound at
	''' run time.
	''' </summary>
	Private Function GetNotificationsPortClient_EU(navWSBinding As ServiceModel.BasicHttpBinding, baseURL As String, userAccount As String, passWord As String) As EvriTorBC_Ny.BB_GetInvoiceItems_PortClient

		Dim client As Object = New EvriTorBC_Ny.BB_GetInvoiceItems_PortClient(navWSBinding, New ServiceModel.EndpointAddress(baseURL))

		client.ClientCredentials.UserName.UserName = userAccount
		client.ClientCredentials.UserName.Password = passWord

		GetNotificationsPortClient_EU = client

	End Function
	''' <summary>
	''' Same as the EU version but for the EvriTorUS page client type.
	''' </summary>
	Private Function GetNotificationsPortClient_US(navWSBinding As ServiceModel.BasicHttpBinding, baseURL As String, userAccount As String, passWord As String) As EvriTorUS.BB_GetInvoiceItems_PortClient

		Dim client As Object = New EvriTorUS.BB_GetInvoiceItems_PortClient(navWSBinding, New ServiceModel.EndpointAddress(baseURL))

		client.ClientCredentials.UserName.UserName = userAccount
		client.ClientCredentials.UserName.Password = passWord

		GetNotificationsPortClient_US = client

	End Function
	''' <summary>
	''' Transport mode means the endpoint address must use https, and Basic sends the client's user
	''' name and password in the HTTP header over that channel.
	''' </summary>
	Protected Function GetBindingTransportCredentialOnly() As ServiceModel.BasicHttpBinding
		Dim Binding As Object = New ServiceModel.BasicHttpBinding()
		Binding.Security.Mode = ServiceModel.BasicHttpSecurityMode.Transport
		Binding.Security.Transport.ClientCredentialType = ServiceModel.HttpClientCredentialType.Basic

		GetBindingTransportCredentialOnly = Binding
	End Function
#End Region ' WCF EvriTor_BC-NY


End Class
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
