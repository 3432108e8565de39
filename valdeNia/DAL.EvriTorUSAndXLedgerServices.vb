' Both methods of the partial DAL class run a lookup against an external ERP web service for one
' matching rule and leave the answer in a new ReaderWCF held in readerWCF. When that reader has
' records, they set the shared flags bReader_HasRows, bFirstRecordRead and bLastRecordRead so that
' later record reads start before the first row. The sWCF argument is a comma-separated spec with
' double-quote text qualifiers: field 1 picks the query, field 2 the field searched, field 3 the
' value, and later fields carry an expected amount or a client number. RunWCF_EvriTorUS reads
' invoice items through a SOAP page client and writes its own Returns/Result XML. RunWCF_XLedger
' logs on once, can turn a nested customer lookup into a list of values, then queries transactions
' or exchange rates for each value and merges the replies under one root. With Option Compare
' Text, every string "=" test and Select Case match here ignores case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.ServiceModel
Imports System.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Xml.Serialization

Imports valdeNia.BabelFileCoreLib
Partial Public Class DAL


    'Variables for XLedgers WCF

    Friend Function RunWCF_EvriTorUS(ByVal sNameOfRule As String, ByVal sWCF As String) As Boolean

        ' Expects a spec of the form No,Function,Value[,ExpectedCents], and only the
        ' BBGet_InvoiceItems query is handled; any other sNo leaves readerWCF new and empty and
        ' leaves bReader_HasRows as it was. The sNAV variables hold one returned item at a time
        ' while its Result element is written.
        Dim sNo As String = ""
        Dim sFunction As String = ""
        Dim sWCFField As String = ""
        Dim sXMLString As String = ""
        Dim lCounter As Long = 0

        ' Used for storing return fields
        Dim sNAVInvoiceNo As String = ""
        Dim sNAVAmount As String = ""
        Dim sNAVCustomerNo As String = ""
        Dim sNAVName As String = ""
        Dim sNAVAddress As String = ""
        Dim sNAVZip As String = ""
        Dim sNAVCity As String = ""
        Dim sMACCRET_Due_Date As String = ""
        Dim sNAVCurrency As String = ""
        Dim sNAVMatchID As String = ""
        Dim bNAVFilter As Boolean = True
        Dim sNAVOrgPmt_Disc_Possible As String = ""
        Dim sNAVPmt_Discount_Date As String = ""
        Dim dNAVPmt_Discount_Date As DateTime
        Dim dNAVOrgPmt_Disc_Possible As Double = 0
        Dim sNAVDimension1 As String = ""
        Dim sNAVYourReference As String = ""
        Dim sMyField As String = ""
        Dim sRemaining_Amount As String = ""
        Dim bThisPayment As Boolean = True

        Try

            Dim oReq As EvriTorUS.BB_GetInvoiceItems
            Dim oReqF As EvriTorUS.BB_GetInvoiceItems_Filter
            Dim aFilters As EvriTorUS.BB_GetInvoiceItems_Filter()
            Dim BBGet_InvoiceItemsResult As EvriTorUS.BB_GetInvoiceItems()

            Dim PortClient As EvriTorUS.BB_GetInvoiceItems_PortClient

            Dim sURL As String
            sNo = vb_Utils.xDelim(sWCF, ",", 1, """", "", "")
            sFunction = vb_Utils.xDelim(sWCF, ",", 2, """", "", "")
            sWCFField = vb_Utils.xDelim(sWCF, ",", 3, """", "", "")


            ' XOKNET 27.01.2021
            ' Certain limited Remaining amount used only
            If sFunction = "Remaining_Amount" Then
                ' A remaining amount may arrive as a fraction such as 12345/100, which is divided
                ' out to 123.45. A comma decimal separator produced by the current culture is
                ' turned into a point, so the criteria text does not depend on the culture.
                If sWCFField.IndexOf("/") > -1 Then
                    sWCFField = (CDbl(vb_Utils.xDelim(sWCFField, "/", 1, "", "", "")) / CDbl(vb_Utils.xDelim(sWCFField, "/", 2, "", "", ""))).ToString
                    sWCFField = sWCFField.Replace(",", ".")
                End If
            End If

            ' XNET 22.12.2021
            ' Fjerne unødvendige paranteser
            sWCFField = sWCFField.Replace("(", "").Replace(")", "")

            ' A new reader is created on every call, so records from an earlier lookup are dropped
            ' even when this query finds nothing.
            readerWCF = New ReaderWCF()

            readerWCF.NameOfCompany = sCompanyName

            lCounter = 0

            Select Case sNo

                Case "BBGet_InvoiceItems"

                    oReq = New EvriTorUS.BB_GetInvoiceItems()
                    oReqF = New EvriTorUS.BB_GetInvoiceItems_Filter()
                    readerWCF.LoadXMLDefintions(sNo)


                    ' ONLY ONE Field at a time
                    Select Case sFunction
                        ' Only one filter field is set per call; a remaining-amount search filters
                        ' GrossAmount with the divided value from above.
                        Case "Remaining_Amount"
                            oReqF.Field = EvriTorUS.BB_GetInvoiceItems_Fields.GrossAmount
                        Case "Document_No"
                            oReqF.Field = EvriTorUS.BB_GetInvoiceItems_Fields.Document_No

                        Case "Customer_Name"
                            oReqF.Field = EvriTorUS.BB_GetInvoiceItems_Fields.Name

                            ' Remove parts not in search, AS or AS1234567
                            ' XNET 22.12.2021
                            sWCFField = sWCFField.ToUpper() & " "
                            ' The trailing space lets a legal-form word at the end of the name
                            ' match its " XX " pattern. For example "Acme Ltd" becomes "ACME LTD
                            ' ", then "ACME", then the criteria "@*ACME*". A form word in the
                            ' middle also removes both surrounding spaces, so "NORD AS TRADING"
                            ' becomes "NORDTRADING". A form word at the very start has no leading
                            ' space and is kept.
                            sWCFField = Replace(sWCFField, " AS ", "")

                            ' SLETTE INFO I DENNE VARIABELEN OM GMBH, AS, INC, Ltd, ETC. FOR Å FÅ EN TRÅLING
                            sWCFField = Replace(sWCFField, " A/S ", "")
                            sWCFField = Replace(sWCFField, " LTD ", "")
                            sWCFField = Replace(sWCFField, " LIMITED ", "")
                            sWCFField = Replace(sWCFField, " GMBH ", "")
                            sWCFField = Replace(sWCFField, " OY ", "")
                            sWCFField = Replace(sWCFField, " OYJ ", "")
                            sWCFField = Replace(sWCFField, " & CO ", "")
                            sWCFField = Replace(sWCFField, " &CO ", "")
                            sWCFField = Replace(sWCFField, " SRL ", "")
                            sWCFField = Replace(sWCFField, " AB ", "")
                            sWCFField = Replace(sWCFField, " OG ", "")

                            sWCFField = Replace(sWCFField, " INC ", "")
                            sWCFField = Replace(sWCFField, " INC. ", "")
                            sWCFField = Replace(sWCFField, " AG ", "")
                            sWCFField = Replace(sWCFField, " APS ", "")

                            'Trim
                            sWCFField = "@*" + Trim(sWCFField) + "*"

                        Case "Customer_Address"
                            oReqF.Field = EvriTorUS.BB_GetInvoiceItems_Fields.Address

                            ' The address value is upper-cased and wrapped in the same @*...*
                            ' pattern as the name, but no words are stripped from it.
                            sWCFField = "@*" + sWCFField.ToUpper + "*"
                        Case "Customer_No"
                            oReqF.Field = EvriTorUS.BB_GetInvoiceItems_Fields.Customer_No
                        Case "ExternalDocumentNo"
                            oReqF.Field = EvriTorUS.BB_GetInvoiceItems_Fields.ExternalDocumentNo

                        ' DCCaseNo and any unknown function clear the value, and oReqF.Field is
                        ' left at its default, so the request carries an empty criteria.
                        Case "DCCaseNo"
                            ' not in BB_GetInvoiceItems
                            sWCFField = ""
                        Case "YourReference"
                            oReqF.Field = EvriTorUS.BB_GetInvoiceItems_Fields.YourReference
                        Case Else
                            sWCFField = ""

                    End Select
                    oReqF.Criteria = sWCFField
                    ' oFilter.Criteria is set to empty just before the test, so the request is
                    ' sent with the single filter oReqF.
                    Dim oFilter As New EvriTorUS.BB_GetInvoiceItems_Filter()
                    oFilter.Field = EvriTorUS.BB_GetInvoiceItems_Fields.Document_No
                    oFilter.Criteria = ""
                    If oFilter.Criteria = "" Then
                        aFilters = New EvriTorUS.BB_GetInvoiceItems_Filter() {oReqF}
                    Else
                        aFilters = New EvriTorUS.BB_GetInvoiceItems_Filter() {oReqF, oFilter}
                    End If

                    ' ERPServiceURL receives a default page address, and its result is used as the
                    ' endpoint.
                    sURL = ERPServiceURL("https://bcsoap.example:7047/NA-BC-SOAP/WS/Company%20US/Page/BB_GetInvoiceItems")

                    ' The client uses a transport credential-only binding with the stored ERP user
                    ' name and password.
                    PortClient = GetNotificationsPortClient_US(GetBindingTransportCredentialOnly(), sURL, sERPUID, sERPPWD)

                    ' ReadMultiple asks for up to 100 items from the start of the set, since no
                    ' bookmark is given. A Nothing reply becomes an empty array: the loop then
                    ' runs zero times (upper bound -1) and an empty Returns document is loaded.
                    BBGet_InvoiceItemsResult = PortClient.ReadMultiple(aFilters, Nothing, 100)
                    PortClient.Close()
                    If BBGet_InvoiceItemsResult Is Nothing Then
                        BBGet_InvoiceItemsResult = New EvriTorUS.BB_GetInvoiceItems() {}
                    End If

                    'Convert the result to XML

                    sXMLString = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & "<Returns>" & vbCrLf
                    ' Each item yields at most one Result element; all of its fields are gathered
                    ' first, and then the YourReference check decides whether the element is
                    ' written.
                    For lCounter = 0 To BBGet_InvoiceItemsResult.GetUpperBound(0)

                        sNAVCustomerNo = BBGet_InvoiceItemsResult(lCounter).Customer_No
                        sNAVInvoiceNo = SecurityElement.Escape(BBGet_InvoiceItemsResult(lCounter).Document_No)
                        ' Amounts arrive as text. A "C" marker becomes a minus sign and "D" is
                        ' dropped, so credit amounts turn negative in the CDbl calls below.
                        sNAVAmount = BBGet_InvoiceItemsResult(lCounter).GrossAmount
                        ' XNET 28.04.2015

                        sNAVAmount = sNAVAmount.Replace("C", "-").Replace("D", "")

                        ' The match ID is the same escaped document number as the invoice number.
                        sNAVMatchID = SecurityElement.Escape(BBGet_InvoiceItemsResult(lCounter).Document_No)
                        sNAVCurrency = BBGet_InvoiceItemsResult(lCounter).Currency_Code
                        ' XNET 26.10.2020
                        If vb_Utils.EmptyString(sNAVCurrency) Then
                            sNAVCurrency = "USD"
                        End If

                        ' Name and address are cleaned of characters that would break the XML
                        ' built below. City, zip, invoice number and dimension are escaped. The
                        ' other fields are inserted as received.
                        sNAVName = RemoveIllegalXMLCharacters(BBGet_InvoiceItemsResult(lCounter).Name)
                        sNAVAddress = RemoveIllegalXMLCharacters(BBGet_InvoiceItemsResult(lCounter).Address)
                        sNAVCity = SecurityElement.Escape(BBGet_InvoiceItemsResult(lCounter).City)
                        sNAVZip = SecurityElement.Escape(BBGet_InvoiceItemsResult(lCounter).PostCode)

                        ' The due date uses the current culture's default DateTime text, while the
                        ' discount date is fixed to the dd.MM.yy format.
                        sMACCRET_Due_Date = BBGet_InvoiceItemsResult(lCounter).Due_Date.ToString()
                        ' The item's Open flag is written later as BBRET_Filter, 1 for open and 0
                        ' otherwise.
                        bNAVFilter = BBGet_InvoiceItemsResult(lCounter).Open
                        sNAVOrgPmt_Disc_Possible = BBGet_InvoiceItemsResult(lCounter).Original_Pmt_Disc_Possible
                        ' XNET 28.04.2015
                        sNAVOrgPmt_Disc_Possible = sNAVOrgPmt_Disc_Possible.Replace("C", "-").Replace("D", "")

                        dNAVPmt_Discount_Date = BBGet_InvoiceItemsResult(lCounter).Pmt_Discount_Date
                        ' 27.03.2019
                        ' If the discount date is passed by more than 5 days, the discount is set to 0

                        sNAVDimension1 = SecurityElement.Escape(BBGet_InvoiceItemsResult(lCounter).GlobalDimension1)
                        ' YourReference is passed through CheckForValidCharacters before it
                        ' becomes BBRET_MyField.
                        sMyField = bb_utils.CheckForValidCharacters(BBGet_InvoiceItemsResult(lCounter).YourReference, True, True, True, True, "", False, "", False)

                        ' The discount is kept until five days after its date. A discount date
                        ' exactly five days ago gives today, which is not before today, so the
                        ' discount stays. A date six days ago gives yesterday, so the discount is
                        ' zeroed and the net amount equals the gross.
                        If DateAdd(DateInterval.Day, 5, dNAVPmt_Discount_Date) < Date.Today Then
                            sNAVOrgPmt_Disc_Possible = 0

                        End If

                        ' XNET 22.12.2021
                        bThisPayment = True
                        ' With a single result the item is always written; with several results,
                        ' only a YourReference search narrows them. The fourth spec field holds
                        ' the expected amount in cents and is compared as text with the rounded
                        ' net cents. For example, gross 1000.00 with discount 20.00 gives "98000",
                        ' which must match exactly, so "98000.00" or a leading zero in the spec
                        ' would not match.
                        If BBGet_InvoiceItemsResult.GetUpperBound(0) > 0 Then
                            ' More than one result
                            ' find current payment in the returned list
                            ' Is only valid when searching on YourReference
                            If sFunction = "YourReference" Then
                                sRemaining_Amount = vb_Utils.xDelim(sWCF, ",", 4, """", "", "")

                                If Math.Round((CDbl(sNAVAmount) - CDbl(sNAVOrgPmt_Disc_Possible)) * 100, 0).ToString = sRemaining_Amount Then
                                    ' Wanted payment, do nothing
                                    bThisPayment = True
                                Else
                                    bThisPayment = False
                                End If
                            End If
                        End If
                        If bThisPayment Then
                            ' Elements are joined by string concatenation. BBRET_Amount is the net
                            ' amount in whole cents, rounded by Math.Round's default banker's
                            ' rounding, so an exact half cent goes to the even cent. Brutto and
                            ' KRabatt keep decimal figures with group separators.
                            sXMLString = sXMLString & "<Result>" & vbCrLf
                            ' Not following standard search-method, therefore filtering is done here

                            ' Make a result


                            sXMLString = sXMLString & "    <BBRET_InvoiceNo>" & sNAVInvoiceNo & "</BBRET_InvoiceNo>" & vbCrLf
                            ' Amount = total minus discount
                            sXMLString = sXMLString & "    <BBRET_Amount>" & Math.Round((CDbl(sNAVAmount) - CDbl(sNAVOrgPmt_Disc_Possible)) * 100, 0).ToString & "</BBRET_Amount>" & vbCrLf
                            ' Brutto
                            sXMLString = sXMLString & "    <Brutto>" & Format(CDbl(sNAVAmount), "##,##0.00") & "</Brutto>" & vbCrLf
                            ' KRabatt shows the discount after the five-day rule above, so an
                            ' expired discount appears as 0.00 even though RabattDato still shows
                            ' its date.
                            sXMLString = sXMLString & "    <KRabatt>" & Format(CDbl(sNAVOrgPmt_Disc_Possible), "##,##0.00") & "</KRabatt>" & vbCrLf
                            sXMLString = sXMLString & "    <RabattDato>" & Format(dNAVPmt_Discount_Date, "dd.MM.yy") & "</RabattDato>" & vbCrLf
                            sXMLString = sXMLString & "    <BBRET_Currency>" & sNAVCurrency & "</BBRET_Currency>" & vbCrLf
                            sXMLString = sXMLString & "    <FORFALLSDATO>" & sMACCRET_Due_Date & "</FORFALLSDATO>" & vbCrLf ' 12.05.2017
                            sXMLString = sXMLString & "    <BBRET_CustomerNo>" & sNAVCustomerNo & "</BBRET_CustomerNo>" & vbCrLf
                            sXMLString = sXMLString & "    <BBRET_Name>" & sNAVName & "</BBRET_Name>" & vbCrLf
                            sXMLString = sXMLString & "    <BBRET_Address>" & sNAVAddress & "</BBRET_Address>" & vbCrLf
                            sXMLString = sXMLString & "    <BBRET_Zip>" & sNAVZip & "</BBRET_Zip>" & vbCrLf
                            sXMLString = sXMLString & "    <BBRET_City>" & sNAVCity & "</BBRET_City>" & vbCrLf
                            sXMLString = sXMLString & "    <BBRET_Filter>" & IIf(bNAVFilter = True, "1", "0") & "</BBRET_Filter>" & vbCrLf
                            sXMLString = sXMLString & "    <BBRET_MatchID>" & sNAVMatchID & "</BBRET_MatchID>" & vbCrLf
                            ' BBRET_Dim2 is filled from the item's GlobalDimension1.
                            sXMLString = sXMLString & "    <BBRET_Dim2>" & sNAVDimension1 & "</BBRET_Dim2>" & vbCrLf
                            sXMLString = sXMLString & "    <BBRET_MyField>" & sMyField & "</BBRET_MyField>" & vbCrLf
                            sXMLString = sXMLString & "</Result>" & vbCrLf
                        End If

                    Next
                    ' The closed document is loaded with the ISO-prefixed XPath. Only a non-empty
                    ' result sets the row flags, which are fields shared with the class's
                    ' record-reading code.
                    sXMLString = sXMLString & "</Returns>"

                    readerWCF.LoadFromXMLString(sXMLString, "/ISO:Returns/ISO:Result")
                    If readerWCF.RecordCount > 0 Then
                        bReader_HasRows = True
                        'Position us before firstrecord
                        bFirstRecordRead = False
                        bLastRecordRead = False
                    End If

            End Select

            Exit Function

        Catch ex As Exception
            ' Any failure, including text that CDbl cannot parse, is raised again as error 11151
            ' with the exception message and the XML built up to that point.
            Err.Raise(11151, "DAL.RunWCF_MiteMexUS", "Message: " & ex.Message & vbCrLf & "sXMLString: " & sXMLString)
        End Try
    End Function

    Friend Function RunWCF_XLedger(ByVal sNameOfRule As String, ByVal sWCF As String) As Boolean

        ' Expects a spec of the form No,Function,Value,Content,ClientNo, where Value may open a
        ' parenthesised nested lookup. The nested lookup runs first, and its results become the
        ' list of values for the main query named by No.
        Dim sNo As String = ""
        Dim sFunction As String = ""
        Dim sWCFField As String = ""
        Dim sWCFFieldContent As String = ""
        Dim sDimString As String = ""
        Dim sDim1WCFField As String = ""
        Dim sDim2WCFField As String = ""
        Dim sDim3WCFField As String = ""
        Dim sExludeString As String = ""

        Dim lCounter As Long = 0
        Dim sNumerator As String = ""
        Dim sDenominator As String = ""

        ' sURL stays the fixed text "XLEDGER" and is passed to the logon and to every export call
        ' together with the user and the logon key.
        Dim iERPClientno As Integer = 3252
        Dim sURL As String = "XLEDGER"
        Dim aXLedgerDetails() As String

        Dim oExportSoapClient As XLedger_Export.ExportSoapClient
        Dim sCriteria As String = ""
        Dim sReturnXML As String = ""
        Dim sTmpString As String = ""
        Dim sCurrencyToCode As String = ""

        ' db is Static, so the logon key from the first call is kept for later calls on the same
        ' DAL instance. LogonKey runs again only while the kept key is empty.
        Static db As String = ""
        Dim dNavDate As Date
        Dim iDayCount As Integer


        Try

            ' The client number is taken from sERPClientNo, then from the fifth spec field, then
            ' from a fixed default. Val turns non-numeric text into 0, so each empty or
            ' non-numeric source falls through to the next. Client 3389 converts rates to GBP;
            ' every other client converts to NOK.
            iERPClientno = Val(sERPClientNo)
            If iERPClientno = 0 Then
                iERPClientno = Val(vb_Utils.xDelim(sWCF, ",", 5, """", "", ""))
                If iERPClientno = 0 Then
                    iERPClientno = 38263
                End If
            End If
            If iERPClientno = 3389 Then
                sCurrencyToCode = "GBP"
            Else
                sCurrencyToCode = "NOK"
            End If

            sNo = vb_Utils.xDelim(sWCF, ",", 1, """", "", "")
            sFunction = vb_Utils.xDelim(sWCF, ",", 2, """", "", "")
            sWCFField = vb_Utils.xDelim(sWCF, ",", 3, """", "", "")
            sWCFFieldContent = vb_Utils.xDelim(sWCF, ",", 4, """", "", "")

            ' XOKNET 28.06.2013
            If InStr(sWCFField, "(", CompareMethod.Text) > 0 Then
                ' The nested part contains its own commas, so it is taken from the whole spec
                ' starting at the first "(" and all parentheses are removed. For example,
                ' GetCustomerTransactionsData,CustomerNo,(GetCustomers2,Name,LIKE Acme,Code) gives
                ' sDimString GetCustomers2, dim1 Name, dim2 "LIKE Acme" and dim3 Code.
                sWCFField = Mid(sWCF, InStr(sWCF, "(", CompareMethod.Text))
                ' XOKNET 03.01.2014
                sWCFField = Replace(Replace(sWCFField, ")", "", , , CompareMethod.Text), "(", "", , , CompareMethod.Text)
                sDimString = vb_Utils.xDelim(sWCFField, ",", 1, """", "", "")
                sDim1WCFField = vb_Utils.xDelim(sWCFField, ",", 2, """", "", "")
                sDim2WCFField = vb_Utils.xDelim(sWCFField, ",", 3, """", "", "")
                sDim3WCFField = vb_Utils.xDelim(sWCFField, ",", 4, """", "", "")
            End If

            readerWCF = New ReaderWCF()

            readerWCF.NameOfCompany = sCompanyName

            If vb_Utils.EmptyString(db) Then
                Static oAuthClient As XLedger_Authentication.AuthenticationSoapClient
                oAuthClient = New XLedger_Authentication.AuthenticationSoapClient
                db = oAuthClient.LogonKey(sERPUID, sERPPWD, sURL)
            End If

            If Not vb_Utils.EmptyString(sDimString) Then

                ' GetCustomers2 is the only nested lookup handled. Any other name leaves
                ' aXLedgerDetails as Nothing, so the main query below sends no requests.
                Select Case sDimString

                    Case "GetCustomers2"

                        readerWCF.LoadXMLDefintions(sDimString)

                        ' Every export client is given the certificate from ChkCert's CtrW before
                        ' it is called.
                        oExportSoapClient = New XLedger_Export.ExportSoapClient()
                        Dim sCert As New ChkCert
                        oExportSoapClient.ClientCredentials.ClientCertificate.Certificate = sCert.CtrW.Certificate

                        If InStr(sWCFField, "-/-", CompareMethod.Text) > 0 Then
                            sNumerator = vb_Utils.xDelim(sWCFField, "/", 1, "", "", "")
                            sDenominator = vb_Utils.xDelim(sWCFField, "/", 2, "", "", "")
                            ' XOKNET 03.01.2014
                            sWCFField = Replace((CDbl(sNumerator) / CDbl(sDenominator)).ToString, ",", ".")
                        End If

                        ' If "LIKE" appears anywhere in the nested text, the word is removed from
                        ' dim2 and the criteria becomes [Name] LIKE "Acme". Otherwise an exact
                        ' test [Name] = "Acme" is built.
                        If InStr(sWCFField, "LIKE", CompareMethod.Text) > 0 Then
                            sCriteria = "[" & sDim1WCFField & "] LIKE """ & Replace(sDim2WCFField, "LIKE", "").Trim() & """"
                        Else
                            sCriteria = "[" & sDim1WCFField & "] = """ & sDim2WCFField & """"
                        End If

                        ' The customer export asks for all matching customers, not only open ones.
                        sReturnXML = oExportSoapClient.GetCustomers2Data(sERPUID, db, sURL, iERPClientno, "", sCriteria, XLedger_Export.DataOption.All)
                        oExportSoapClient.Close()

                        ' A reply of 50 characters or fewer counts as no customers. In that case
                        ' aXLedgerDetails stays Nothing and the main query is skipped.
                        If Len(sReturnXML) > 50 Then
                            readerWCF.LoadFromXMLString(sReturnXML, "/ISO:Customers/ISO:Customer2")
                            If readerWCF.RecordCount > 0 Then
                                bReader_HasRows = True
                                'Position us before firstrecord
                                bFirstRecordRead = False
                                bLastRecordRead = False
                            End If
                            ' Each customer read through Reader_ReadRecord adds its dim3 field:
                            ' the first fills slot 0 and each later one grows the array by one, so
                            ' three customers give three values to query. Afterwards the reader is
                            ' replaced and bReader_HasRows is cleared, so the customer records are
                            ' not taken as the final result.
                            ReDim aXLedgerDetails(0)

                            Do While Reader_ReadRecord()
                                sWCFField = readerWCF.GetString(sDim3WCFField)
                                If aXLedgerDetails(0) Is Nothing Then
                                    aXLedgerDetails(0) = sWCFField
                                Else
                                    ReDim Preserve aXLedgerDetails(aXLedgerDetails.GetUpperBound(0) + 1)
                                    aXLedgerDetails(aXLedgerDetails.GetUpperBound(0)) = sWCFField
                                End If

                            Loop
                            readerWCF = New ReaderWCF()
                            readerWCF.NameOfCompany = sCompanyName
                            bReader_HasRows = False
                        Else
                            sWCFField = ""
                        End If

                End Select

            Else

                ' One result only
                ReDim aXLedgerDetails(0)
                ' Without a nested lookup, the third spec field on its own is the single value to
                ' query.
                aXLedgerDetails(0) = sWCFField

            End If

            ' Actions with the totalresult
            Select Case sNo

                ' On the first pass the definitions and one export client are set up, and the
                ' client is closed on the last pass. The reply for each value is collected in
                ' sTmpString.
                Case "GetCustomerTransactionsData"
                    If Not aXLedgerDetails Is Nothing Then

                        For lCounter = 0 To aXLedgerDetails.GetUpperBound(0)

                            sWCFField = aXLedgerDetails(lCounter)

                            If lCounter = 0 Then
                                readerWCF.LoadXMLDefintions(sNo)
                                oExportSoapClient = New XLedger_Export.ExportSoapClient()
                                Dim sCert As New ChkCert
                                oExportSoapClient.ClientCredentials.ClientCertificate.Certificate = sCert.CtrW.Certificate
                            End If

                            ' A value with "/" is divided out, so 12345/100 becomes 123.45 with a
                            ' point as decimal; invoice numbers also lose all their spaces.
                            If InStr(sWCFField, "/", CompareMethod.Text) > 0 Then
                                sNumerator = vb_Utils.xDelim(sWCFField, "/", 1, "", "", "")
                                sDenominator = vb_Utils.xDelim(sWCFField, "/", 2, "", "", "")
                                sWCFField = Replace((CDbl(sNumerator) / CDbl(sDenominator)).ToString, ",", ".")
                            End If

                            If sFunction = "InvoiceNo" Then
                                sWCFField = Replace(sWCFField, " ", "")
                            End If

                            ' The criteria limits transactions to source codes SO, GL and AR,
                            ' tests the field named by sFunction for equality, and asks only for
                            ' open transactions.
                            sCriteria = "([trsourceCode] = ""SO"" OR  [trsourceCode] =""GL"" OR [trsourceCode] = ""AR"") AND  [" & sFunction & "] = """ & sWCFField & """"
                            ' have to be searched in all 3
                            sReturnXML = oExportSoapClient.GetCustomerTransactionsData(sERPUID, db, sURL, iERPClientno, "", sCriteria, XLedger_Export.DataOption.Open)
                            ' If sReturnXML starts with "Error:" then raise an error
                            If Left(sReturnXML, 6) = "Error:" Then
                                ' These errors are raised inside the Try, so the Catch at the end
                                ' raises them again as 11151 with this text inside ex.Message.
                                Err.Raise(11251, "DAL.RunWCF_XLedger", "Message: " & vbCrLf & "sXMLString: " & sReturnXML)
                            End If
                            ' XOKNET 22.10.2018
                            If sReturnXML = "Invalid User Access" Or sReturnXML = "Ikke tilgang til rolle" Then
                                Err.Raise(11251, "DAL.RunWCF_XLedger", "Message: " & vbCrLf & "sXMLString: " & sReturnXML & vbCrLf & " - PelnoVik is not allowed to logon to XLedger")
                            End If
                            ' Replies under 50 characters are dropped. The others lose their root
                            ' tags so they can be joined: two replies with one CustomerTransaction
                            ' each end up as one CustomerTransactions root holding two.
                            If Len(sReturnXML) < 50 Then
                                sReturnXML = ""
                            End If
                            sReturnXML = Replace(Replace(sReturnXML, "<CustomerTransactions>", "", , , CompareMethod.Text), "</CustomerTransactions>", "", , , CompareMethod.Text)
                            sTmpString = sTmpString & sReturnXML

                            ' The joined text is wrapped and loaded only on the last value. If
                            ' every reply was dropped, an empty root is loaded and no row flags
                            ' are set.
                            If lCounter = aXLedgerDetails.GetUpperBound(0) Then
                                oExportSoapClient.Close()
                                ' Make sure the last big XMLstring is correct
                                sTmpString = "<CustomerTransactions>" & sTmpString
                                sTmpString = sTmpString & "</CustomerTransactions>"
                                readerWCF.LoadFromXMLString(sTmpString, "/ISO:CustomerTransactions/ISO:CustomerTransaction")
                                If readerWCF.RecordCount > 0 Then
                                    bReader_HasRows = True
                                    'Position us before firstrecord
                                    bFirstRecordRead = False
                                    bLastRecordRead = False
                                End If
                            End If

                        Next

                    End If

                Case "GetExchangeRateData"
                    ' XOKNET 09.12.2016
                    If Not aXLedgerDetails Is Nothing Then

                        For lCounter = 0 To aXLedgerDetails.GetUpperBound(0)

                            sWCFField = aXLedgerDetails(lCounter)
                            ' Each value has the form CUR/yyyyMMdd. The date part is rewritten as
                            ' yyyy-MM-dd, and the currency code stays in sWCFField.
                            sDim2WCFField = vb_Utils.xDelim(sWCFField, "/", 2, "", "", "")

                            'strings containts date as 'yyyyMMDD'
                            sDim2WCFField = Left(sDim2WCFField, 4) & "-" + Mid(sDim2WCFField, 5, 2) & "-" & Right(sDim2WCFField, 2)
                            ' XOKNET 20.03.2019
                            sWCFField = vb_Utils.xDelim(sWCFField, "/", 1, "", "", "")

                            If lCounter = 0 Then
                                readerWCF.LoadXMLDefintions(sNo)
                                oExportSoapClient = New XLedger_Export.ExportSoapClient()
                                Dim sCert As New ChkCert
                                oExportSoapClient.ClientCredentials.ClientCertificate.Certificate = sCert.CtrW.Certificate
                            End If

                            ' Missing days
                            iDayCount = 0
                            Do
                                Dim lRet As DateInterval = DateInterval.Day
                                Dim xx As Double = -1
                                ' The interval is a day, so each pass moves the date back
                                ' one day, and the first date queried is already the day before
                                ' the one supplied. The query asks for rates dated on or after
                                ' that day.
                                dNavDate = DateAdd(lRet, xx, vb_Utils.StringToDate(Replace(sDim2WCFField, "-", "")))
                                sDim2WCFField = vb_Utils.DateToString(dNavDate)
                                'strings containts date as 'yyyyMMDD'
                                sDim2WCFField = Left(sDim2WCFField, 4) & "-" + Mid(sDim2WCFField, 5, 2) & "-" & Right(sDim2WCFField, 2)

                                ' Rates are asked from the given currency into the client's target
                                ' currency, GBP or NOK, dated on or after the day being tried.
                                sCriteria = "[CurrencyFromCode] = """ & sWCFField & """ AND [CurrencyToCode] = """ & sCurrencyToCode & """ AND [DateFrom] >= """ & sDim2WCFField & """"

                                sReturnXML = oExportSoapClient.GetExchangeRateData(sERPUID, db, sURL, iERPClientno, "", "", sCriteria, XLedger_Export.DataOption.Open)

                                ' If sReturnXML starts with "Error:" then raise an error
                                If Left(sReturnXML, 6) = "Error:" Then
                                    Err.Raise(11251, "DAL.RunWCF_XLedger", "Message: " & vbCrLf & "sXMLString: " & sReturnXML)
                                End If
                                ' XOKNET 22.10.2018
                                If sReturnXML = "Invalid User Access" Then
                                    Err.Raise(11251, "DAL.RunWCF_Xledger", "Message: " & vbCrLf & "sXMLString: " & sReturnXML & vbCrLf & "PelnoVik is not allowed to logon to XLedger")
                                End If
                                ' 04.03.2020
                                If Len(sReturnXML) > 20 Then
                                    ' we have to do this, because XLedger returns an empty string if today has no rate, even if it has a rate from yesterday
                                    Exit Do
                                End If
                                ' iDayCount counts empty replies. The loop stops at the first
                                ' reply longer than 20 characters or after the 31st empty reply,
                                ' when iDayCount reaches -31. The earliest day tried is therefore
                                ' 31 days before the supplied date.
                                iDayCount = iDayCount - 1
                                If iDayCount < -30 Then
                                    ' can't be missing a full month
                                    Exit Do
                                End If
                            Loop

                            ' A reply that ended the loop but is still under 50 characters is
                            ' dropped, as is the last empty reply, before the replies are joined.
                            If Len(sReturnXML) < 50 Then
                                sReturnXML = ""
                            End If
                            sReturnXML = Replace(Replace(sReturnXML, "<GetExchangeRateData>", "", , , CompareMethod.Text), "</GetExchangeRateData>", "", , , CompareMethod.Text)
                            sTmpString = sTmpString & sReturnXML

                            If lCounter = aXLedgerDetails.GetUpperBound(0) Then
                                oExportSoapClient.Close()
                                ' Make sure the last big XMLstring is correct
                                sTmpString = "<GetExchangeRateData>" & sTmpString
                                sTmpString = sTmpString & "</GetExchangeRateData>"
                                ' Each joined reply keeps its own ExchangeRates element under the
                                ' single new root, and the XPath collects the ExchangeRate records
                                ' from all of them.
                                readerWCF.LoadFromXMLString(sTmpString, "/ISO:GetExchangeRateData/ISO:ExchangeRates/ISO:ExchangeRate")
                                If readerWCF.RecordCount > 0 Then
                                    bReader_HasRows = True
                                    'Position us before firstrecord
                                    bFirstRecordRead = False
                                    bLastRecordRead = False
                                End If
                            End If

                        Next

                    End If

            End Select

        Catch ex As Exception
            ' Any failure, including the service errors raised above, is raised as 11151 with the
            ' last service reply attached.
            Err.Raise(11151, "DAL.RunWCF_XLedger", "Message: " & ex.Message & vbCrLf & "sXMLString: " & sReturnXML)
        End Try

    End Function

End Class
