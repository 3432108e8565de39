' Looks up open items in two remote accounting web services and turns the reply into records in
' readerWCF. Each lookup reads a comma-separated spec, builds a filter from it, and calls the
' service with HTTP Basic credentials taken from sERPUID and sERPPWD. It then writes each returned
' record as a Result element in a small XML document and loads that document into a fresh
' readerWCF. RunWCF_Evdemex sends an OData-style filter in a GET query and splits the reply with
' EvdeMex_ParseManually and EvdeMex_ExtractFieldInfo. RunWCF_Naviga posts form fields and splits
' the reply with the ZENRITEC helpers. Option Compare Text makes every = and Select Case string
' test here case-insensitive, so "Debug" or "VOUCHERNO" in the spec also match.
Option Compare Text

Imports valdeNia.DataAccess
Imports System.Data.SqlClient
Imports valdeNia.BabelFiles
Imports System.Configuration

Partial Public Class DAL

#Region " Declaration "
    ' Public Constants:
#End Region

    ''' <summary>
    ''' Runs one search rule against the Unit4 objects service. sWCF is comma separated: 1
    ''' object name, 2 filter field, 3 value, 4 second value (only used by documentNo+amount), 5
    ''' "debug" to show message boxes. Only the objects evvipelnovikhistrs and evvipelnoviks
    ''' are handled; any other name leaves readerWCF unloaded.
    ''' </summary>
    Friend Function RunWCF_Evdemex(ByVal sNameOfRule As String, sWCF As String, ByVal sCompanyName As String) As Boolean
        'New function 20180122

        Dim sTmp As String = ""
        Dim sFieldNameOfSelect As String = ""
        Dim sFieldNameOfOrderID As String = ""
        Dim sValueOfAmount As String = ""
        Dim nIndex As Long = 0
        Dim sAparID As String = ""
        Dim sVoucherNo As String = ""
        Dim sRestamount As String = ""
        Dim sValueOfAmount2 As String = ""
        Dim sAmount As String = ""
        Dim sExtRef As String = ""
        Dim sCurrency As String = ""
        Dim sName As String = ""
        Dim sAddress As String = ""
        Dim sPlace As String = ""
        Dim sBankAccount As String = ""
        Dim sSoknadsnr As String = ""
        Dim sDueDate As String = ""
        Dim sOrderId As String = ""
        Dim sPaymentType As String = ""
        Dim sArAccount As String = ""
        Dim bIncludeMe As Boolean = True
        Dim aResult() As String
        ' Cleared only for an empty bankAccount value; the web call and XML building are then
        ' skipped, so readerWCF stays empty and the row flags keep their earlier values.
        Dim bDoRecord As Boolean = True
        Dim bDebug As Boolean = False

        Try
            Dim sSelectString As String = ""
            Dim sResultString As String = ""
            Dim sCompanyID As String = "P1"
            ' Fields are read by position. For example, "evvipelnoviks,voucherNo,12345" gives the
            ' object, the filter field and the value, and leaves fields 4 and 5 empty.
            sFieldNameOfSelect = xDelim(sWCF, ",", 1, """", "", "")
            sFieldNameOfOrderID = xDelim(sWCF, ",", 2, """", "", "")
            sValueOfAmount = xDelim(sWCF, ",", 3, """", "", "")
            sValueOfAmount2 = xDelim(sWCF, ",", 4, """", "", "")

            If xDelim(sWCF, ",", 5, """", "", "") = "debug" Then
                bDebug = True
            End If

            ' For the two numeric amount fields, a decimal comma becomes a point, so "1250,50" is
            ' sent as 1250.50.
            If sFieldNameOfOrderID = "restAmount" Or sFieldNameOfOrderID = "amount" Then
                sValueOfAmount = sValueOfAmount.Replace(",", ".")
            End If
            ' Parentheses are removed from every value. Single quotes are then doubled so a quoted
            ' OData literal is not ended early: O'Neil becomes 'O''Neil'.
            sValueOfAmount = sValueOfAmount.Replace("(", "").Replace(")", "")
            sValueOfAmount = sValueOfAmount.Replace("'", "''")

            ' A new reader replaces the previous one on every call, so results from an earlier
            ' rule never carry over.
            readerWCF = New ReaderWCF
            readerWCF.NameOfCompany = sCompanyName

            Select Case sFieldNameOfSelect
                Case "evvipelnovikhistrs", "evvipelnoviks"
                    ' The object name picks the field definitions and later also forms the last
                    ' path segment of the request URL.
                    readerWCF.LoadXMLDefintions(sFieldNameOfSelect) ' evvipelnovikhistrs

                    ' An unrecognised field name leaves sSelectString empty, so the request goes
                    ' out with an empty filter.
                    Select Case sFieldNameOfOrderID

                        Case "voucherNo"
                            ' Numeric fields (voucherNo, documentno, restAmount, amount) are
                            ' written unquoted. Text fields are wrapped in single quotes.
                            sSelectString = "voucherNo eq " & sValueOfAmount
                        Case "orderId"
                            sSelectString = "orderId eq '" & sValueOfAmount & "'"
                        Case "soknadsnr"
                            sSelectString = "soknadsnr eq '" & sValueOfAmount & "'"
                        Case "documentNo+amount"
                            ' Field 3 is matched against documentno and field 4 against amount.
                            ' Field 4 goes through none of the comma or quote handling applied to
                            ' field 3.
                            sSelectString = "documentno eq " & sValueOfAmount & " and amount eq " & sValueOfAmount2
                        Case "restAmount"
                            sSelectString = "restAmount eq " & sValueOfAmount
                        Case "amount"
                            sSelectString = "amount eq " & sValueOfAmount
                        Case "bankAccount"
                            sSelectString = "bankAccount eq '" & sValueOfAmount & "'"
                            If sValueOfAmount = "" Then
                                bDoRecord = False
                            End If
                        Case "extInvRef"
                            sSelectString = "extInvRef eq '" & sValueOfAmount & "'"
                        Case "aparName"
                            ' contains() makes the name and address lookups substring matches
                            ' rather than exact matches.
                            sSelectString = "contains(aparName , '" & sValueOfAmount & "')"
                        Case "address"
                            sSelectString = "contains(address , '" & sValueOfAmount & "')"
                        Case "aparId"
                            sSelectString = "aparId eq '" & sValueOfAmount & "'"
                        Case "kid"
                            sSelectString = "kid eq '" & sValueOfAmount & "'"

                    End Select
                    ' The filter is encoded before "?filter=" is added, so the prefix itself is
                    ' never changed. CR and LF are dropped from values pasted in from payment
                    ' text.
                    sSelectString = Uri.EscapeDataString(sSelectString.Replace(vbLf, "").Replace(vbCr, ""))
                    ' The encoding turns spaces into %20, so "voucherNo eq 12345" becomes
                    ' "?filter=voucherNo%20eq%2012345".
                    sSelectString = "?filter=" & sSelectString

                    If bDoRecord Then
                        ' ************* Download data from Unit4 cloud *************
                        Dim sURL
                        sURL = "https://erp.tenant.example/tenant_prod_webapi/v1/objects/evvipelnovikhistrs?companyId=" & sCompanyID & sSelectString

                        ' The object name is appended straight after the objects path, so one code
                        ' path serves both objects.
                        sURL = "https://erp.tenant.example/tenant_prod_webapi/v1/objects/" & sFieldNameOfSelect & sSelectString

                        Dim sTempURL As String = ""
                        ' When the Patent_Fase1URL setting is present, it replaces the built-in
                        ' base. The object name and filter are appended with no separator, so the
                        ' setting must end with the path separator.
                        sTempURL = System.Configuration.ConfigurationSettings.AppSettings("Patent_Fase1URL")
                        If Not EmptyString(sTempURL) Then
                            'Get url from config.xml(XPay)
                            sURL = sTempURL & sFieldNameOfSelect & sSelectString
                        End If

                        ' The message boxes block until they are dismissed, so the debug flag only
                        ' suits interactive runs.
                        If bDebug Then
                            MsgBox("url: " & sURL)
                        End If

                        ' -------------------------------------------
                        Dim client As New System.Net.WebClient()
                        ' Basic credentials are "user:password" as ASCII, then Base64. Characters
                        ' outside ASCII are not kept as typed.
                        Dim sUserauth As String = System.Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(sERPUID & ":" & sERPPWD))

                        ' The reply is decoded as UTF-8 so that non-ASCII letters in names and
                        ' addresses come through intact.
                        client.Encoding = System.Text.Encoding.UTF8
                        client.Headers.Clear()
                        client.Headers.Add(Net.HttpRequestHeader.Authorization, String.Format("Basic {0}", sUserauth))
                        ' HTTP failures throw here and end in the handler below, which re-raises
                        ' them as error 11151.
                        sResultString = client.DownloadString(New Uri(sURL))

                        If bDebug Then
                            MsgBox("sResult: " & sResultString)
                        End If

                        ' Replies of five characters or fewer are treated as no data, and no XML
                        ' is loaded into the reader.
                        If sResultString.Length > 5 Then
                            ' aResult is Nothing when the reply lacks the expected record markers.
                            ' The document then holds only an empty Returns element.
                            aResult = EvdeMex_ParseManually(sResultString)

                            ' Opprett en XML-streng som har elementer som feltene våre
                            ' E F T E R F Y L L I N G A V E N S K E M A, må vi bruke namespace (ISO) ved henting av feltverdier
                            sTmp = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf & _
                                "<Returns>" & vbCrLf

                            If Not aResult Is Nothing Then
                                For nIndex = 0 To aResult.GetUpperBound(0)
                                    sAparID = EvdeMex_ExtractFieldInfo(aResult(nIndex), "aparId")
                                    sVoucherNo = EvdeMex_ExtractFieldInfo(aResult(nIndex), "voucherNo")
                                    ' The point is swapped for a comma before CDbl, which parses
                                    ' with the current culture. Under a decimal-comma culture,
                                    ' "150.5" reads as 150.5, and multiplying by 100 (the string
                                    ' is converted back to a number) gives 15050 in hundredths.
                                    sRestamount = EvdeMex_ExtractFieldInfo(aResult(nIndex), "restAmount").Replace(".", ",")
                                    sRestamount = CStr(CDbl(sRestamount) * CStr(100))
                                    sAmount = EvdeMex_ExtractFieldInfo(aResult(nIndex), "amount").Replace(".", ",")
                                    sAmount = CStr(CDbl(sAmount) * CStr(100))
                                    ' valgte å sette sammen referanseXXXX og SekvensNR
                                    sExtRef = EvdeMex_ExtractFieldInfo(aResult(nIndex), "extInvRef") & "-" & EvdeMex_ExtractFieldInfo(aResult(nIndex), "sequenceNo")
                                    sCurrency = EvdeMex_ExtractFieldInfo(aResult(nIndex), "currency")
                                    ' Only name and address pass through
                                    ' RemoveIllegalXMLCharacters before they are placed into the
                                    ' XML text.
                                    sName = RemoveIllegalXMLCharacters(EvdeMex_ExtractFieldInfo(aResult(nIndex), "aparName"))
                                    sAddress = RemoveIllegalXMLCharacters(EvdeMex_ExtractFieldInfo(aResult(nIndex), "address"))
                                    sPlace = EvdeMex_ExtractFieldInfo(aResult(nIndex), "place")
                                    sBankAccount = EvdeMex_ExtractFieldInfo(aResult(nIndex), "bankAccount")
                                    ' Substring throws when the value is shorter than
                                    ' constBBRET_Address2 characters, which sends the whole call
                                    ' to the error handler. Dashes are removed from the part that
                                    ' is kept.
                                    sDueDate = EvdeMex_ExtractFieldInfo(aResult(nIndex), "dueDate").Substring(0, constBBRET_Address2).Replace("-", "")
                                    sSoknadsnr = EvdeMex_ExtractFieldInfo(aResult(nIndex), "soknadsnr")
                                    sPaymentType = EvdeMex_ExtractFieldInfo(aResult(nIndex), "type")
                                    sArAccount = EvdeMex_ExtractFieldInfo(aResult(nIndex), "arAccount")
                                    sOrderId = EvdeMex_ExtractFieldInfo(aResult(nIndex), "orderId")

                                    ' Every parsed record is written as a Result element. The
                                    ' paying type is carried in BBRET_Filter instead.
                                    bIncludeMe = True
                                    ' Lag returstreng (XML med fornuftige tagger) og legg inn i en readerWCF
                                    If bIncludeMe Then
                                        sTmp = sTmp & "<Result>" & vbCrLf
                                        sTmp = sTmp & "    <voucherNo>" & sVoucherNo & "</voucherNo>" & vbCrLf
                                        ' The value is already in hundredths here, so 15050 is
                                        ' written as "15050".
                                        sTmp = sTmp & "    <restAmount>" & Math.Round(CDbl(sRestamount), 2).ToString & "</restAmount>" & vbCrLf
                                        sTmp = sTmp & "    <amount>" & Math.Round(CDbl(sAmount), 2).ToString & "</amount>" & vbCrLf
                                        sTmp = sTmp & "    <currency>" & sCurrency & "</currency>" & vbCrLf
                                        sTmp = sTmp & "    <dueDate>" & sDueDate & "</dueDate>" & vbCrLf
                                        sTmp = sTmp & "    <aparId>" & sAparID & "</aparId>" & vbCrLf
                                        sTmp = sTmp & "    <aparName>" & sName & "</aparName>" & vbCrLf
                                        sTmp = sTmp & "    <address>" & sAddress & "</address>" & vbCrLf
                                        sTmp = sTmp & "    <place>" & sPlace & "</place>" & vbCrLf
                                        sTmp = sTmp & "    <extInvRef>" & sExtRef & "</extInvRef>" & vbCrLf
                                        sTmp = sTmp & "    <soknadsnr>" & sSoknadsnr & "</soknadsnr>" & vbCrLf
                                        sTmp = sTmp & "    <bankAccount>" & sBankAccount & "</bankAccount>" & vbCrLf
                                        ' CBool turns 1 or 0 into "True" or "False", so type "B"
                                        ' writes True and any other type writes False.
                                        sTmp = sTmp & "    <BBRET_Filter>" & CStr(CBool(IIf(sPaymentType = "B", 1, 0))) & "</BBRET_Filter>" & vbCrLf
                                        sTmp = sTmp & "    <BBRET_MyField>" & sArAccount & "</BBRET_MyField>" & vbCrLf
                                        sTmp = sTmp & "    <orderId>" & sOrderId & "</orderId>" & vbCrLf '(New line(to get orderID when answer is from XPay))
                                        sTmp = sTmp & "</Result>" & vbCrLf
                                    End If

                                Next nIndex
                            End If

                            sTmp = sTmp & "</Returns>"
                            ' The XPath names the Result elements as the records of the reader.
                            readerWCF.LoadFromXMLString(sTmp, "/ISO:Returns/ISO:Result")

                        End If

                        ' The row flags are set only when records were loaded. An empty result
                        ' leaves them as they were.
                        If readerWCF.RecordCount > 0 Then
                            bReader_HasRows = True
                            bFirstRecordRead = False
                            bLastRecordRead = False
                        End If

                        System.Net.WebRequest.GetSystemWebProxy()

                    End If ' If bDoRecord Then

            End Select

        Catch ex As Exception

            ' The partial XML in sTmp is added to the message, which shows how far record building
            ' got before the failure.
            If Not ex.InnerException Is Nothing Then
                Err.Raise(11151, "DAL.RunWCF_Evdemex", "Message: " & ex.Message & vbCrLf & "Inner exception: " & ex.InnerException.ToString & vbCrLf & "sXMLString: " & sTmp)
            Else
                Err.Raise(11151, "DAL.RunWCF_Evdemex", "Message: " & ex.Message & vbCrLf & "sXMLString: " & sTmp)
            End If

        End Try

    End Function

    'NEW FUNCTION 03.01.2019
    Friend Function RunWCF_Naviga(ByVal sNameOfRule As String, sWCF As String, ByVal sCompanyName As String) As Boolean

        ' Looks up invoices through a form-posted search and builds the same kind of Result XML,
        ' with amounts in hundredths and a balance-based filter flag.
        Dim sTmp As String = ""
        Dim sVendorNo As String
        Dim sFieldNameOfSelect As String = ""
        Dim sFieldNameOfOrderID As String = ""
        Dim sValueOfAmount2 As String = ""
        Dim sValueOfAmount As String = ""
        Dim nIndex As Long = 0
        Dim sCurrency As String = ""
        Dim bIncludeMe As Boolean = True
        Dim aResult() As String
        Dim bDoRecord As Boolean = True
        Dim bDebug As Boolean = False
        '**********************************************************
        Dim sTmp1 As String = ""
        Dim sVouchNo As String = ""
        Dim sCustName As String = ""
        Dim sDueDate As String = ""
        Dim bHandleThisItem As Boolean = True
        Dim nBalance As Double = 0
        Dim nTotalAmount As Double = 0
        Dim sCustomerAddress As String = ""
        Dim sReference As String = ""

        Try
            Dim sSelectString As String = ""
            Dim sResultString As String = ""

            ' The spec has the same positional layout as in RunWCF_Evdemex, but here only the
            ' object "invoices" is handled.
            sFieldNameOfSelect = xDelim(sWCF, ",", 1, """", "", "")
            sFieldNameOfOrderID = xDelim(sWCF, ",", 2, """", "", "")
            sValueOfAmount = xDelim(sWCF, ",", 3, """", "", "")
            sValueOfAmount2 = xDelim(sWCF, ",", 4, """", "", "")

            If xDelim(sWCF, ",", 5, """", "", "") = "debug" Then
                bDebug = True
            End If

            ' Fields 3 and 4 are joined as whole and decimal parts, and the result is divided by
            ' 100. For example, "12345" with an empty field 4 gives 123.45; a comma decimal from
            ' ToString is then turned back into a point.
            If sFieldNameOfOrderID = "Amount" Then
                If Not EmptyString(sValueOfAmount2) Then
                    sValueOfAmount = sValueOfAmount & "." & sValueOfAmount2
                End If
                sValueOfAmount = (CDbl(sValueOfAmount) / 100).ToString
                sValueOfAmount = sValueOfAmount.Replace(",", ".")
            End If
            sValueOfAmount = sValueOfAmount.Replace("(", "").Replace(")", "")

            readerWCF = New ReaderWCF
            readerWCF.NameOfCompany = sCompanyName

            Select Case sFieldNameOfSelect
                Case "invoices"
                    readerWCF.LoadXMLDefintions(sFieldNameOfSelect)

                    readerWCF.LoadXMLDefintions(sFieldNameOfSelect) ' invoices
                    ' The value is percent-encoded because it travels in a form-urlencoded body,
                    ' so "Main Street 5" becomes "Main%20Street%205".
                    sValueOfAmount = Uri.EscapeDataString(sValueOfAmount)

                    ' Each filter field maps to one form field of the search. An unknown field
                    ' sends an empty body.
                    Select Case sFieldNameOfOrderID

                        Case "Amount"
                            sSelectString = "InvoiceBalanceValue=" & sValueOfAmount
                        Case "InvoiceID"
                            sSelectString = "InvoiceID=" & sValueOfAmount
                        Case "Name"
                            sSelectString = "NameSearchString=" & sValueOfAmount
                        Case "Address"
                            sSelectString = "AddressSearchString=" & sValueOfAmount
                        Case "CustomerID"
                            sSelectString = "CustomerID=" & sValueOfAmount
                        Case "KID"
                            sSelectString = "ExternalRef=" & sValueOfAmount

                    End Select


                    ' ************* Download data from Naviga *************
                    If bDoRecord Then

                        ' get from config.xml(XPay)
                        Dim sURL As String = ""
                        ' The WEBSERVICE_URL setting, when present, is the base, with the object
                        ' name and "/search" appended. Without it, a built-in base is used.
                        sURL = ConfigurationManager.AppSettings()("WEBSERVICE_URL")

                        If EmptyString(sURL) Then
                            sURL = "https://tenant.navigahub.example/ElanWebPlatform/TENANT/api/accounting/" & sFieldNameOfSelect & "/search"
                        Else
                            sURL = sURL & sFieldNameOfSelect & "/search"
                        End If

                        If bDebug Then
                            MsgBox("url: " & sURL)
                        End If

                        ' -------------------------------------------
                        Dim client As New System.Net.WebClient()
                        Dim sUserAuth As String = System.Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(sERPUID & ":" & sERPPWD))

                        client.Headers.Clear()
                        ' The content type makes the server read a body such as "InvoiceID=123" as
                        ' form fields.
                        client.Headers("content-type") = "application/x-www-form-urlencoded"
                        ' Add an Accept header for the request.
                        client.Headers("accept") = "*/*"
                        client.Headers.Add(Net.HttpRequestHeader.Authorization, String.Format("Basic {0}", sUserAuth))
                        ' 20200115 - we use UploadString instead
                        sResultString = client.UploadString(sURL, sSelectString) ' filter

                        If bDebug Then
                            MsgBox("sResult: " & sResultString)
                        End If

                        ' Unlike RunWCF_Evdemex, the reply is parsed without any length check.
                        aResult = ZENRITEC_ParseManually(sResultString)

                        ' Opprett en XML-streng som har elementer som feltene våre
                        ' E F T E R F Y L L I N G A V E N S K E M A, må vi bruke namespace (ISO) ved henting av feltverdier
                        sTmp = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf & _
                            "<Returns>" & vbCrLf

                        If Not aResult Is Nothing Then
                            For nIndex = 0 To aResult.GetUpperBound(0)

                                sVendorNo = ZENRITEC_ExtractFieldInfo(aResult(nIndex), "CustomerNo")
                                sCustName = Trim(RemoveIllegalXMLCharacters(ZENRITEC_ExtractFieldInfo(aResult(nIndex), "CustomerName")))
                                sVouchNo = ZENRITEC_ExtractFieldInfo(aResult(nIndex), "ID")
                                sReference = ZENRITEC_ExtractFieldInfo(aResult(nIndex), "ExternalRef")
                                ' Point becomes comma before CDbl, as in RunWCF_Evdemex. A blank
                                ' or non-numeric balance makes CDbl throw, which ends the call in
                                ' the handler.
                                sTmp1 = Trim(ZENRITEC_ExtractFieldInfo(aResult(nIndex), "Balance").Replace(".", ","))
                                nBalance = CDbl(sTmp1)
                                sTmp1 = Trim(ZENRITEC_ExtractFieldInfo(aResult(nIndex), "TotalAmount").Replace(".", ","))
                                nTotalAmount = CDbl(sTmp1)
                                ' Left only cuts to constBBRET_Address2 characters and does not
                                ' throw on shorter values.
                                sDueDate = Trim(Left(ZENRITEC_ExtractFieldInfo(aResult(nIndex), "DueDate"), constBBRET_Address2))
                                sCurrency = ZENRITEC_ExtractFieldInfo(aResult(nIndex), "CurrencyCode")
                                sCustomerAddress = RemoveIllegalXMLCharacters(ZENRITEC_ExtractFieldInfo(aResult(nIndex), "Address"))

                                bHandleThisItem = True

                                ' Fully paid invoices are still written out, but they are marked
                                ' with a filter value of 0.
                                If nBalance = 0 Then bHandleThisItem = False

                                'Now, set up the XML-string for this item
                                bIncludeMe = True
                                If bIncludeMe Then

                                    sTmp = sTmp & "<Result>" & vbCrLf
                                    sTmp = sTmp & "    <SYS>NAV</SYS>" & vbCrLf
                                    sTmp = sTmp & "    <BBRET_InvoiceNo>" & sVouchNo & "</BBRET_InvoiceNo>" & vbCrLf
                                    ' Balance is scaled to whole hundredths, so 250.5 is written
                                    ' as 25050.
                                    sTmp = sTmp & "    <BBRET_Amount>" & Math.Round(nBalance * 100, 0).ToString & "</BBRET_Amount>" & vbCrLf
                                    sTmp = sTmp & "    <Orig.Amount>" & Math.Round(nTotalAmount * 100, 0).ToString & "</Orig.Amount>" & vbCrLf
                                    sTmp = sTmp & "    <BBRET_Currency>" & sCurrency & "</BBRET_Currency>" & vbCrLf
                                    sTmp = sTmp & "    <BBRET_CustomerNo>" & sVendorNo & "</BBRET_CustomerNo>" & vbCrLf
                                    sTmp = sTmp & "    <BBRET_Name>" & sCustName & "</BBRET_Name>" & vbCrLf
                                    ' Columns with no source value are written as empty elements,
                                    ' so every Result has the same element set.
                                    sTmp = sTmp & "    <TITTEL>" & "" & "</TITTEL>" & vbCrLf
                                    sTmp = sTmp & "    <KPNR>" & "" & "</KPNR>" & vbCrLf
                                    sTmp = sTmp & "    <FAKTURABETALER>" & "" & "</FAKTURABETALER>" & vbCrLf
                                    sTmp = sTmp & "    <BETPNR>" & "" & "</BETPNR>" & vbCrLf
                                    sTmp = sTmp & "    <FORFALLSDATO>" & sDueDate & "</FORFALLSDATO>" & vbCrLf
                                    sTmp = sTmp & "    <P>" & "" & "</P>" & vbCrLf
                                    sTmp = sTmp & "    <STATUS>" & "" & "</STATUS>" & vbCrLf
                                    sTmp = sTmp & "    <KUNDEADRESSE>" & sCustomerAddress & "</KUNDEADRESSE>" & vbCrLf
                                    sTmp = sTmp & "    <BETALERADRESSE>" & "" & "</BETALERADRESSE>" & vbCrLf
                                    sTmp = sTmp & "    <BBRET_MatchID>" & sReference & "</BBRET_MatchID>" & vbCrLf
                                    ' The fixed text marks each record's source for whatever reads
                                    ' BBRET_MyField.
                                    sTmp = sTmp & "    <BBRET_MyField>NAVIGA</BBRET_MyField>" & vbCrLf
                                    sTmp = sTmp & "    <BBRET_Filter>" & IIf(bHandleThisItem, "1", "0") & "</BBRET_Filter>" & vbCrLf
                                    sTmp = sTmp & "</Result>" & vbCrLf

                                End If

                            Next nIndex
                        End If

                        sTmp = sTmp & "</Returns>"
                        ' Each Result element becomes one record of readerWCF.
                        readerWCF.LoadFromXMLString(sTmp, "/ISO:Returns/ISO:Result")

                        If readerWCF.RecordCount > 0 Then
                            bReader_HasRows = True
                            bFirstRecordRead = False
                            bLastRecordRead = False
                        End If

                        System.Net.WebRequest.GetSystemWebProxy()

                    End If ' If bDoRecord Then

            End Select

        Catch ex As Exception

            ' Unlike RunWCF_Evdemex, the inner exception is not added to the message.
            Err.Raise(11151, "DAL.RunWCF_Naviga", "Message: " & ex.Message & vbCrLf & "sXMLString: " & sTmp)

        End Try

    End Function

    ' Added 20180201 - parse manually as the service sends back "some sort of JSON - not correct JSON => not able to parse through JSON reader"
    Friend Function EvdeMex_ParseManually(ByVal sResult As String) As String()
        ' Detect and maybe delete String initially bfore { occurs 

        Dim sTmpArray() As String
        ' Splits a reply into one string per record. Each record starts at an {"address": marker,
        ' and all double quotes are removed. A reply that fails the checks returns Nothing.
        Dim sString As String = sResult
        Dim sTmpString As String = ""
        Dim sQuote As Object = Chr(34)
        Dim nIndex As Integer = -1
        Dim bLastRecord As Boolean = False

        'Check min requirements 
        ' must be { before address 
        ' must have address and : after
        If sString.IndexOf("{") > 0 And sString.IndexOf("address") > 1 And sString.IndexOf(":") > 1 Then

            ' position at start of First address
            sString = Mid(sString, sString.IndexOf("{" & sQuote & "address" & sQuote & ":") + 1)

            ' Now get all records into a string array
            Do 'Create array 
                ' The search starts constBBRET_Address2 characters in, so the marker at the
                ' current start is not found again. A result below 1 means the remaining text is
                ' the last record.
                If sString.IndexOf("{" & sQuote & "address" & sQuote & ":", constBBRET_Address2) < 1 Then
                    sTmpString = sString
                    bLastRecord = True
                Else
                    sTmpString = Left(sString, sString.IndexOf("{" & sQuote & "address" & sQuote & ":", constBBRET_Address2))
                    sString = Mid(sString, sString.IndexOf("{" & sQuote & "address" & sQuote & ":", constBBRET_Address2) + 1)
                End If

                ' The array grows by one element per record and holds everything up to the next
                ' marker. For example, {"address":"Main 1","aparId":"10"},{"address":... yields
                ' {address:Main 1,aparId:10}, as its first element.
                nIndex = nIndex + 1

                If sTmpArray Is Nothing Then
                    ReDim sTmpArray(0)
                Else
                    ReDim Preserve sTmpArray(nIndex)
                End If
                ' Create array Without "
                sTmpArray(nIndex) = sTmpString.Replace("""", "")

                ' The final record keeps any trailing text of the reply, such as closing brackets.
                ' EvdeMex_ExtractFieldInfo strips these.
                If bLastRecord Then Exit Do

            Loop

        End If

        ' Callers check for Nothing before looping over the result.
        Return sTmpArray

    End Function
    ' Function for getting values from sRecord
    Friend Function EvdeMex_ExtractFieldInfo(ByVal sRecord As String, ByVal sFieldName As String) As String

        ' Takes the text after the first occurrence of the field name plus one character for the
        ' colon, cuts it at the next comma, and removes } and ]. For example, "aparId" in
        ' {address:Main 1,aparId:10}] gives "10". A value is cut at its first comma, and the first
        ' match wins, even inside another name.
        Dim sTmpString As String = ""
        Dim nPosStart As Integer = 0

        ' RemOve everything before fieldName, also remove fieldname
        sTmpString = sRecord.Substring(sRecord.IndexOf(sFieldName) + sFieldName.Length + 1) & ","
        'Find next "," or "}"
        sTmpString = Left(sTmpString, sTmpString.IndexOf(","))
        'Replace Chr(34) &ect.
        sTmpString = sTmpString.Replace("}", "").Replace(",", "").Replace("]", "")

        ' The result is plain text with no trimming or type conversion; callers convert it
        ' themselves.
        EvdeMex_ExtractFieldInfo = sTmpString

    End Function

End Class
