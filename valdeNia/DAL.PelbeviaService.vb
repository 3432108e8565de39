Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports System.Data.SqlClient
Imports valdeNia.DataAccess

Partial Public Class DAL

    ''' <summary>
    ''' Looks up records in the ERP's OData V4 service for a matching rule and loads them into the
    ''' shared readerWCF as rows. The comma-separated sWCF names the entity set, a filter field and
    ''' its values. These become a $filter query, and the request carries a bearer token from
    ''' Pelbevia_GetAccessToken. JSON replies are split into records by the Pelbevia_Parse helpers
    ''' and read field by field with Pelbevia_ExtractFieldInfo. They are then rebuilt as a
    ''' Returns/Result XML string that LoadFromXMLString turns into rows, and the shared
    ''' first/last-record flags are reset. For customer-name lookups, each customer number found
    ''' leads to a second query for its open entries, and the POST variant posts a new KundeNr and
    ''' Navn record.
    ''' </summary>
    Friend Function RunWCF_Pelbevia(ByVal sNameOfRule As String, ByVal sWCF As String, ByVal sCompanyName As String) As Boolean
        Dim sFunctionName As String = ""
        Dim sWebFunctionname As String = ""
        Dim sCriteriaOne As String = ""
        Dim sCriteriaThree As String = ""
        Dim sCriteriaTwo As String = ""
        Dim sXMLKunde As String = ""
        Dim x As Long
        Dim y As Long
        Dim sBBRET_CustomerNo As String = ""
        Dim sBBRET_InvoiceNo As String = ""
        Dim sBBRET_Amount As String = ""
        Dim sAntall As String = ""
        Dim sCurrencyCode As String = "" 'Varchar (10)
        Dim sName As String = ""
        Dim sForfallsdato As String = ""
        Dim sBilagsdato As String = ""
        Dim bSearch As Boolean = True
        Dim sResult2 As String = ""
        Dim sAvdeling As String = ""
        Dim nCurrencyRate As Double = 0.0
        Dim sCurrencyCodeParam() As String
        Dim sResultContacts() As String
        Dim bFetchAll As Boolean = True
        Dim webclient As System.Net.WebClient = New System.Net.WebClient
        Dim sResult As String = ""
        Dim sURI As String = ""
        ' Local flag, set only from the fifth field of sWCF. When set, it shows the request URL
        ' and the raw response in message boxes.
        Dim bDebug As Boolean = False
        Dim sEtag As String
        Dim sID As String
        Dim sCurrencyAmount As String 'Relational_Exch_Rate_Amount as Decimal
        Dim sAccessToken As String

        Try
            ' sWCF is read by position: field 1 is the entity set, field 2 the filter field,
            ' fields 3 and 4 the values, and field 5 an optional debug switch.
            sWebFunctionname = xDelim(sWCF, ",", 1, Chr(34), "", "")
            ' sFunctionName keeps the name as called, because sWebFunctionname is switched to the
            ' open-entries entity set inside the customer-name loop.
            sFunctionName = sWebFunctionname

            sCriteriaOne = xDelim(sWCF, ",", 2, Chr(34), "", "")
            If sCriteriaOne = "BBRET_Amount" Then
                ' 140721 - Fix to allow , in , separated Amount
                ' If parts of Amount contains "," - delimit it all in ()!
                If Not EmptyString(xDelim(sWCF, ",", 4, "", "", "")) Then
                    ' An amount containing a comma is split by the delimiter into fields 3 and 4,
                    ' so both parts are joined with a dot. For example, 125 and 50 give 125.50.
                    sCriteriaThree = xDelim(sWCF, ",", 3, Chr(34), "", "") & "." & xDelim(sWCF, ",", 4, "", "", "")
                Else
                    ' An amount with no fourth field is a whole number, e.g. 125 becomes 125.00.
                    sCriteriaThree = xDelim(sWCF, ",", 3, Chr(34), "", "") & ".00"
                End If
            Else
                sCriteriaThree = xDelim(sWCF, ",", 3, Chr(34), "", "")
            End If
            ' For an amount criterion, field 4 is also read here, but only the joined
            ' sCriteriaThree is used by the BBRET_Amount filter.
            sCriteriaTwo = xDelim(sWCF, ",", 4, Chr(34), "", "")
            If xDelim(sWCF, ",", 5, Chr(34), "", "") = "debug" Then bDebug = True

            'RemoveGroupSymbol;
            sCriteriaThree = sCriteriaThree.Replace("(", "").Replace(")", "")

            ' readerWCF is shared by the whole DAL. Close sets it to Nothing, and
            ' GetWCFReaderItemAsString is handed a reader to read rows from.
            readerWCF = New ReaderWCF
            readerWCF.NameOfCompany = sCompanyName

            Select Case sWebFunctionname
                Case "CurrencyExchangeRatesWeb" '02.01.2019
                    Select Case sCriteriaOne
                        Case "Currency_Code+Starting_Date"
                            ' Text values go through Pelbevia_ODataLiteral, so a quote in the
                            ' value cannot end the OData string literal early.
                            sResult2 = "Currency_Code eq '" & Pelbevia_ODataLiteral(sCriteriaThree) & "' and Starting_Date eq '" & Pelbevia_ODataLiteral(sCriteriaTwo) & "'"
                        Case "Currency_Code"
                            sResult2 = "Currency_Code eq '" & Pelbevia_ODataLiteral(sCriteriaThree) & "'"
                    End Select

                    ' The entity-set name is appended to the base address returned by
                    ' ERPServiceURL.
                    sURI = ERPServiceURL("https://api.businesscentral.dynamics.com/v2.0/YOUR_TENANT_ID/Production/ODataV4/Company('Pelbevia%20AS')/") & sWebFunctionname
                    ' If sCriteriaOne matched no case, sResult2 is still empty and the query ends
                    ' with an empty $filter=.
                    sResult2 = "?$filter=" & sResult2
                    sURI = sURI & sResult2

                    webclient = New System.Net.WebClient

                    webclient.Headers.Clear()
                    ' A fresh token is requested for every lookup, using the decrypted ERP
                    ' password as the client secret.
                    sAccessToken = Pelbevia_GetAccessToken(sERPPWD)
                    webclient.Headers("Authorization") = "Bearer " & sAccessToken

                    ' NOK is the base currency, so no request is made and one row with rate 1.00
                    ' is built locally.
                    If sCriteriaThree = "NOK" Then
                        'nb. Ikke gjøre kall til navision for valuta:NOK
                        readerWCF = New valdeNia.ReaderWCF
                        readerWCF.NameOfCompany = sCompanyName

                        ' The reader is created again so that the XML definitions for this entity
                        ' set are loaded before the XML string.
                        readerWCF.LoadXMLDefintions(sWebFunctionname)
                        sXMLKunde = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf & _
                                   "<Returns>" & vbCrLf

                        sXMLKunde = sXMLKunde & "<Result>" & vbCrLf
                        sXMLKunde = sXMLKunde & "    <BBRET_CurrencyCode>NOK</BBRET_CurrencyCode>" & vbCrLf
                        sXMLKunde = sXMLKunde & "    <BBRET_CurrencyRate> 1.00 </BBRET_CurrencyRate>" & vbCrLf
                        sXMLKunde = sXMLKunde & "</Result>" & vbCrLf

                        sXMLKunde = sXMLKunde & "</Returns>"
                    Else
                        ' DownloadString blocks until the reply arrives. An HTTP error raises a
                        ' WebException, which the first Catch wraps with the XML built so far.
                        sResult = webclient.DownloadString(New Uri(sURI)) 'leverer resultat
                        sResult = System.Text.RegularExpressions.Regex.Unescape(sResult) 'legger på escape-tegn

                        ' The reply is split into one string per currency record.
                        sCurrencyCodeParam = Pelbevia_ParseManuallyCurrency(sResult)

                        readerWCF = New valdeNia.ReaderWCF
                        readerWCF.NameOfCompany = sCompanyName
                        readerWCF.LoadXMLDefintions(sWebFunctionname)

                        sXMLKunde = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf & _
                                   "<Returns>" & vbCrLf

                        ' x is still 0 here, so only the first record of the reply is used. If the
                        ' parse yields no record, the indexing throws and ends in the general
                        ' Catch.
                        sCurrencyCode = Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "Currency_Code")
                        sCurrencyAmount = Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "Relational_Exch_Rate_Amount")

                        ' The dot is swapped for a comma before the implicit conversion to Double,
                        ' so "10.5432" becomes "10,5432" and is read as 10.5432 where the comma is
                        ' the decimal sign.
                        nCurrencyRate = Replace(sCurrencyAmount, ".", ",")

                        bSearch = True
                        If bSearch = True Then
                            sXMLKunde = sXMLKunde & "<Result>" & vbCrLf
                            sXMLKunde = sXMLKunde & "    <BBRET_CurrencyCode>" & sCurrencyCode & "</BBRET_CurrencyCode>" & vbCrLf
                            sXMLKunde = sXMLKunde & "    <BBRET_CurrencyRate>" & nCurrencyRate & "</BBRET_CurrencyRate>" & vbCrLf
                            sXMLKunde = sXMLKunde & "</Result>" & vbCrLf
                        End If

                        sXMLKunde = sXMLKunde & "</Returns>"

                    End If

                    ' Each Result element under Returns becomes one reader record. The ISO prefix
                    ' is the namespace used by the loaded definitions.
                    readerWCF.LoadFromXMLString(sXMLKunde, "/ISO:Returns/ISO:Result")

                    ' The flags are only touched when rows exist, and they tell the shared reading
                    ' code to start again from the first record.
                    If readerWCF.RecordCount > 0 Then
                        bReader_HasRows = True
                        bFirstRecordRead = False
                        bLastRecordRead = False
                    End If

                    System.Net.WebRequest.GetSystemWebProxy()

                ' These four entity sets share the same filter building and XML conversion. The
                ' POST variant differs only in the branch that may create a customer.
                Case "R025ApnePostRestbelopWeb", _
                    "R025ApnePostRestbelopVendorWeb", _
                    "R025InnBetKundeNavnWeb", _
                    "POST_R025InnBetKundeNavnWeb"

                    ' The POST_ prefix is removed, so the POST variant queries the same entity set
                    ' as R025InnBetKundeNavnWeb.
                    sURI = ERPServiceURL("https://api.businesscentral.dynamics.com/v2.0/YOUR_TENANT_ID/Production/ODataV4/Company('Pelbevia%20AS')/") & Replace(sWebFunctionname, "POST_", "")
                    sResult = ""

                    ' Definitions are keyed by the name as called, including any POST_ prefix.
                    readerWCF.LoadXMLDefintions(sWebFunctionname)


                    Select Case sCriteriaOne

                        Case "BBRET_InvoiceNo+BBRET_Amount"
                            'businesscentral> decimals is a dot(.) (NB! Not a comma(,))
                            sResult2 = "BBRET_InvoiceNo eq '" & Pelbevia_ODataLiteral(sCriteriaThree) & "' and BBRET_Amount eq " & Replace(sCriteriaTwo / 100, ",", ".")

                        Case "BBRET_Amount"
                            ' The amount is sent as an unquoted OData number, as prepared above.
                            sResult2 = "BBRET_Amount eq " & sCriteriaThree

                        Case "name2"
                            sResult2 = "name2 eq '" & Pelbevia_ODataLiteral(sCriteriaThree) & "'"
                            ' An empty name switches off the request, so no rows are loaded and
                            ' the reader flags stay as they were.
                            If sCriteriaThree = "" Then bFetchAll = False
                        Case "BBRET_InvoiceNo"
                            sResult2 = "BBRET_InvoiceNo eq '" & Pelbevia_ODataLiteral(sCriteriaThree) & "'"

                        Case "Name"
                            ' contains() matches any name that includes the value, not only an
                            ' exact name.
                            sResult2 = "contains(Name , '" & Pelbevia_ODataLiteral(sCriteriaThree) & "')"

                        Case "Navn"
                            sResult2 = "Navn eq '" & Pelbevia_ODataLiteral(sCriteriaThree) & "'"
                            If sCriteriaThree = "" Then bFetchAll = False
                        Case "BBRET_CustomerNo"
                            sResult2 = "BBRET_CustomerNo eq '" & Pelbevia_ODataLiteral(sCriteriaThree) & "'"
                        Case "BBRET_VendorNo"
                            sResult2 = "BBRET_VendorNo eq '" & Pelbevia_ODataLiteral(sCriteriaThree) & "'"
                        Case "Currency_Code"
                            sResult2 = "Currency_Code eq '" & Pelbevia_ODataLiteral(sCriteriaThree) & "'"
                    End Select
                    sResult2 = "?$filter=" & sResult2
                    sURI = sURI & sResult2

                    ' Every request, parse and XML load below depends on this flag. When it is
                    ' false, the method ends without touching readerWCF again.
                    If bFetchAll Then

                        If bDebug Then
                            MsgBox("url: " & sURI)
                        End If

                        webclient = New System.Net.WebClient

                        webclient.Headers.Clear()
                        sAccessToken = Pelbevia_GetAccessToken(sERPPWD)
                        webclient.Headers("Authorization") = "Bearer " & sAccessToken
                        ' The reply holds the records that match the filter. For a customer-name
                        ' lookup these are contacts; for the other entity sets they are open
                        ' entries.
                        sResult = webclient.DownloadString(New Uri(sURI)) 'leverer resultat
                        sResult = System.Text.RegularExpressions.Regex.Unescape(sResult) 'legger på escape-tegn

                        If bDebug Then
                            MsgBox("sResult: " & sResult)
                        End If

                        ' The array is cleared so that only a customer-name lookup can fill it.
                        ' Other entity sets leave it as Nothing.
                        sResultContacts = Nothing
                        If sWebFunctionname = "R025InnBetKundeNavnWeb" Or sWebFunctionname = "POST_R025InnBetKundeNavnWeb" Then
                            sResultContacts = Pelbevia_ParseManuallyKundeNavn(sResult)
                            sXMLKunde = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf & _
                                       "<Returns>" & vbCrLf
                            If Not sResultContacts Is Nothing Then

                                For x = 0 To sResultContacts.GetUpperBound(0)

                                    sEtag = Pelbevia_ExtractFieldInfo(sResultContacts(x), "@odata.etag")
                                    sID = Pelbevia_ExtractFieldInfo(sResultContacts(x), "id")
                                    sBBRET_CustomerNo = Pelbevia_ExtractFieldInfo(sResultContacts(x), "KundeNr")
                                    ' Names are written into XML text, so characters that XML does
                                    ' not allow are removed first.
                                    sName = RemoveIllegalXMLCharacters(Pelbevia_ExtractFieldInfo(sResultContacts(x), "Navn"))

                                    sAntall = Pelbevia_ExtractFieldInfo(sResultContacts(x), "Antall")

                                    bSearch = True
                                    If bSearch = True Then
                                        sXMLKunde = sXMLKunde & "<Result>" & vbCrLf
                                        sXMLKunde = sXMLKunde & "    <eTag>" & sEtag & "</eTag>" & vbCrLf
                                        sXMLKunde = sXMLKunde & "    <Id>" & sID & "</Id>" & vbCrLf
                                        sXMLKunde = sXMLKunde & "    <KundeNr>" & sBBRET_CustomerNo & "</KundeNr>" & vbCrLf
                                        sXMLKunde = sXMLKunde & "    <Navn>" & sName & "</Navn>" & vbCrLf
                                        sXMLKunde = sXMLKunde & "    <Antall>" & sAntall & "</Antall>" & vbCrLf

                                        sXMLKunde = sXMLKunde & "</Result>" & vbCrLf


                                    End If
                                Next
                            End If
                            sXMLKunde = sXMLKunde & "</Returns>"
                            sXMLKunde = "" 'debug
                        End If

                        ' With no contacts the bound stays 0, so the entry loop below still runs
                        ' once over the reply already downloaded.
                        Dim intResultContactsUpperBound As Integer = 0
                        If Not sResultContacts Is Nothing Then intResultContactsUpperBound = sResultContacts.GetUpperBound(0)

                        If sWebFunctionname = "CurrencyExchangeRatesWeb" Then 'NOK = 1

                        Else
                            If sWebFunctionname = "POST_R025InnBetKundeNavnWeb" Then
                                'No matching KundeNr was found, and we want to create a new Kunde.
                                If sCriteriaTwo <> "41733" And sCriteriaTwo <> "23999" Then
                                    '41733 is the Navision generic vendor.

                                    webclient = New System.Net.WebClient

                                    webclient.Headers.Clear()
                                    sAccessToken = Pelbevia_GetAccessToken(sERPPWD)
                                    webclient.Headers("Authorization") = "Bearer " & sAccessToken
                                    ' The POST body is sent as JSON.
                                    webclient.Headers.Add("Content-Type", "application/json")

                                    sXMLKunde = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf & _
                                                          "<Returns>" & vbCrLf

                                    If sResultContacts Is Nothing Then
                                        '<I.E, Ikke funnet kundenr vha. innbetalingens kundenavnet.>
                                        Dim sPost As String = "{""KundeNr"":""" & sCriteriaTwo & """,""Navn"":""" & sCriteriaThree & """}"
                                        ' The create request goes to the unfiltered entity set.
                                        sURI = ERPServiceURL("https://api.businesscentral.dynamics.com/v2.0/YOUR_TENANT_ID/Production/ODataV4/Company('Pelbevia%20AS')/") & "R025InnBetKundeNavnWeb"

                                        'Read back the posted data:
                                        sResult = webclient.UploadString(New Uri(sURI), "POST", sPost)
                                    Else
                                        '<I.E, funnet kundenr vha. innbetalingens kundenavnet.>
                                        'Does nothing now, one step is needed to connect it to the external payment file.

                                    End If

                                End If

                            Else
                                ' For a customer-name lookup there is one pass per contact found.
                                ' Other entity sets make a single pass over the reply from the
                                ' first request.
                                For y = 0 To intResultContactsUpperBound
                                    If sFunctionName = "R025InnBetKundeNavnWeb" Then
                                        If Not sResultContacts Is Nothing Then
                                            ' Each contact's KundeNr drives a second query for
                                            ' that customer's open entries, reusing the client and
                                            ' token set up above.
                                            sBBRET_CustomerNo = Pelbevia_ExtractFieldInfo(sResultContacts(y), "KundeNr")
                                            sWebFunctionname = "R025ApnePostRestbelopWeb"
                                            sResult2 = "BBRET_CustomerNo eq '" & Pelbevia_ODataLiteral(sBBRET_CustomerNo) & "'"
                                            sResult2 = "?$filter=" & sResult2
                                            sURI = ERPServiceURL("https://api.businesscentral.dynamics.com/v2.0/YOUR_TENANT_ID/Production/ODataV4/Company('Pelbevia%20AS')/") & sWebFunctionname
                                            sURI = sURI & sResult2
                                            sResult = webclient.DownloadString(New Uri(sURI)) 'leverer resultat
                                            sResult = System.Text.RegularExpressions.Regex.Unescape(sResult) 'legger på escape-tegn

                                            ' The reader is created only once, so the rows from
                                            ' all contacts end up in one XML load.
                                            If y = 0 Then 'Only load ReaderWCF once
                                                readerWCF = New valdeNia.ReaderWCF
                                                readerWCF.NameOfCompany = sCompanyName

                                                readerWCF.LoadXMLDefintions(sWebFunctionname)
                                            End If
                                        End If
                                    End If
                                    ' The same parser splits the open-entries reply into one
                                    ' string per entry.
                                    sCurrencyCodeParam = Pelbevia_ParseManuallyKundeNavn(sResult)

                                    ' The XML header is written only when nothing has been built
                                    ' yet, so entries from later contacts are appended to the same
                                    ' Returns document.
                                    If EmptyString(sXMLKunde) Then
                                        sXMLKunde = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf & _
                                                           "<Returns>" & vbCrLf
                                    End If

                                    If Not sCurrencyCodeParam Is Nothing Then
                                        For x = 0 To sCurrencyCodeParam.GetUpperBound(0)

                                            sBBRET_InvoiceNo = Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "BBRET_InvoiceNo")
                                            sCurrencyCode = Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "BBRET_Currency")
                                            ' An entry without a currency is treated as NOK.
                                            If EmptyString(sCurrencyCode) Then sCurrencyCode = "NOK" 'Guard to always get a currency.
                                            sForfallsdato = Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "Forfallsdato")
                                            sBilagsdato = Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "Bilagsdato")
                                            sAvdeling = Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "Avdeling")
                                            ' The amount arrives in kroner with a dot and is
                                            ' turned into a comma form for conversion. The XML
                                            ' carries øre.
                                            sBBRET_Amount = Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "BBRET_Amount").Replace(".", ",") 'Ligger hos oss i øre, kunden i krone
                                            ' Vendor entries carry their number in BBRET_VendorNo,
                                            ' and it is written under the matching element below.
                                            If sWebFunctionname = "R025ApnePostRestbelopVendorWeb" Then
                                                sBBRET_CustomerNo = Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "BBRET_VendorNo")
                                            Else
                                                sBBRET_CustomerNo = Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "BBRET_CustomerNo")
                                            End If

                                            sName = RemoveIllegalXMLCharacters(Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "Name"))

                                            ' The invoice number is kept a second time and written
                                            ' as BBRET_MatchID.
                                            sAntall = Pelbevia_ExtractFieldInfo(sCurrencyCodeParam(x), "BBRET_InvoiceNo")

                                            bSearch = True
                                            If bSearch = True Then
                                                sXMLKunde = sXMLKunde & "<Result>" & vbCrLf
                                                sXMLKunde = sXMLKunde & "    <BBRET_InvoiceNo>" & sBBRET_InvoiceNo & "</BBRET_InvoiceNo>" & vbCrLf
                                                sXMLKunde = sXMLKunde & "    <BBRET_Currency>" & sCurrencyCode & "</BBRET_Currency>" & vbCrLf
                                                sXMLKunde = sXMLKunde & "    <Forfallsdato>" & sForfallsdato & "</Forfallsdato>" & vbCrLf
                                                sXMLKunde = sXMLKunde & "    <Bilagsdato>" & sBilagsdato & "</Bilagsdato>" & vbCrLf
                                                sXMLKunde = sXMLKunde & "    <Avdeling>" & sAvdeling & "</Avdeling>" & vbCrLf
                                                ' The kroner amount is converted to øre, so 125,50
                                                ' gives 12550 after rounding to a whole number.
                                                sXMLKunde = sXMLKunde & "    <BBRET_Amount>" & Math.Round(sBBRET_Amount * 100, 0).ToString & "</BBRET_Amount>" & vbCrLf 'Balance, nødvendig for attesten
                                                If sWebFunctionname = "R025ApnePostRestbelopVendorWeb" Then
                                                    sXMLKunde = sXMLKunde & "    <BBRET_VendorNo>" & sBBRET_CustomerNo & "</BBRET_VendorNo>" & vbCrLf
                                                Else
                                                    sXMLKunde = sXMLKunde & "    <BBRET_CustomerNo>" & sBBRET_CustomerNo & "</BBRET_CustomerNo>" & vbCrLf
                                                End If
                                                sXMLKunde = sXMLKunde & "    <BBRET_Name>" & sName & "</BBRET_Name>" & vbCrLf
                                                sXMLKunde = sXMLKunde & "    <BBRET_MatchID>" & sAntall & "</BBRET_MatchID>" & vbCrLf

                                                sXMLKunde = sXMLKunde & "</Result>" & vbCrLf


                                            End If
                                        Next
                                    End If
                                Next

                            End If
                            ' The closing tag is added once, after all contacts and entries have
                            ' been written.
                            sXMLKunde = sXMLKunde & "</Returns>"

                            ' The whole XML string is loaded as rows in one call. The reader flags
                            ' below follow the same rule as in the currency branch.
                            readerWCF.LoadFromXMLString(sXMLKunde, "/ISO:Returns/ISO:Result")

                            If readerWCF.RecordCount > 0 Then
                                bReader_HasRows = True
                                bFirstRecordRead = False
                                bLastRecordRead = False
                            End If

                            System.Net.WebRequest.GetSystemWebProxy()
                        End If
                    End If
                ' Entity sets not listed above make no request and leave readerWCF as set up at
                ' the start.
                Case Else
                    'Do nothing
            End Select

        Catch ex As System.Net.WebException
            ' Web failures are rethrown with the inner exception kept. The XML built so far is
            ' added to help locate the failing step.
            Throw New Exception("DAL.RunWCF_Pelbevia - " & "Message: " & ex.Message & vbCrLf & "sXMLString: " & sXMLKunde, ex)
        Catch ex As Exception
            ' Any other failure is raised as error 11151, with the message and the XML built so
            ' far.
            Err.Raise(11151, "DAL.RunWCF_Pelbevia", "Message: " & ex.Message & vbCrLf & "sXMLString: " & sXMLKunde)
        End Try

    End Function
    ''' <summary>
    ''' Nothing gives an empty string. Otherwise single quotes are doubled for OData, so Ole's
    ''' becomes Ole''s, and the result is percent-encoded for the query string.
    ''' </summary>
    Private Function Pelbevia_ODataLiteral(ByVal sValue As String) As String
        ' Quote doubling for an OData string literal, then encoding for the query string
        If sValue Is Nothing Then Return ""
        Return Uri.EscapeDataString(sValue.Replace("'", "''"))
    End Function
    ''' <summary>
    ''' Gets an app-only token with the client-credentials flow. A new client application is built
    ''' on every call, and the call blocks until the token arrives.
    ''' </summary>
    Friend Function Pelbevia_GetAccessToken(ByVal clientSecret As String) As String
        ' Use Microsoft Authentication Library (MSAL) To connect (and get access token) to NAV / BC Web Services for a user
        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        Dim tenantID As String = "YOUR_TENANT_ID"
        Dim clientID As String = "YOUR_CLIENT_ID"
        '
        Dim authority As String = String.Format("https://login.microsoftonline.com/{0}/oauth2/token", tenantID)
        Dim redirectUri As String = "https://businesscentral.dynamics.com/"

        ' The .default scope asks for the permissions already granted to the application for the
        ' API.
        Dim scopes As String() = {"https://api.businesscentral.dynamics.com/.default"}

        ' Build IConfidentialClientApplication which allows you to obtain tokens using ClientSecret
        Dim app As Object = Microsoft.Identity.Client.ConfidentialClientApplicationBuilder.Create(clientID).WithClientSecret(clientSecret).WithAuthority(New Uri(authority), True).WithRedirectUri(redirectUri).Build()
        ' Option Strict Off allows these late-bound calls on Object variables.
        Dim tokenRequest As Object = app.AcquireTokenForClient(scopes)
        ' Reading Result waits synchronously for the async token request, and any failure surfaces
        ' here as an exception to the caller.
        Dim authResult As Object = tokenRequest.ExecuteAsync.Result
        Dim accessToken As Object = authResult.AccessToken

        Return accessToken

    End Function

End Class
