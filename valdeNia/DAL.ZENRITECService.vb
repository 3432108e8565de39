' Queries a company-specific REST endpoint with an OData $filter built from a comma-delimited rule
' string, and turns the JSON records it returns into an XML result set loaded into the readerWCF
' object. The rule string gives the endpoint, the field to filter on, a search value, a second
' value and an optional debug switch, and only the "customers" endpoint is handled. The company
' name selects the entity path segment, the company id and the fallback currency, and the request
' authenticates with sERPUID and sERPPWD. Option Compare Text makes every string comparison and
' Select Case here case-insensitive, so "Amount" or "DEBUG" also match.
Option Compare Text

Imports System
Imports System.Linq
Imports System.Text
Imports System.Data
Imports System.Windows.Forms

Imports valdeNia.BabelFiles
Imports valdeNia.Payment
Imports valdeNia.DataAccess

Partial Public Class DAL

#Region " Variables "

    'Data readers (cursor)
    ' ZENRITEC - readerWCF
    ' ZENRITEC_ CREDENTIALS

#End Region 'Variables

#Region "Variables declared in another partial class of DAL, but used also in this class"

    'When reading data, internally set if dataset has values

    ' Local variables

#End Region

#Region "RunWCF "

    ''' <summary>
    ''' Results are delivered through readerWCF and the DAL row flags; any failure is re-raised as
    ''' error 11151 by the handler at the end.
    ''' </summary>
    Friend Function RunWCF_ZENRITEC(ByVal sNameOfRule As String, sWCF As String, sCompanyName As String) As Boolean

        ' sInvoiceNo first holds the endpoint name from the rule string and is later overwritten
        ' with each record's documentNo, so the endpoint must be used in the URL before the record
        ' loop runs.
        Dim sInvoiceNo As String = "" 'parameters from matchrecord
        Dim sAmount As String = ""
        Dim sCustomerNo As String = ""
        Dim sSupplierNo As String = ""
        Dim sDim1 As String = ""
        Dim sDim2 As String = ""
        Dim sDim3 As String = ""
        Dim sClientName As String = ""
        Dim sClientNo As String = ""
        Dim sClientOrgNo As String = ""
        Dim sClientAccountNo As String = ""
        Dim sInvoiceText As String = ""
        Dim sExtraString1 As String = ""
        Dim sXMLString As String = ""

        Dim bIsOpen As Boolean = True
        Dim bproceed As Boolean = True
        Dim sURL As String = ""
        Dim bDebug As Boolean = False
        Dim sExtraString4 As String = ""
        Dim dAmountAtImport As Double = 0
        Dim sCurrencyAtImport As String = ""

        Dim arrSourceFiles() As String
        Dim bOpen As Boolean = True ' zenritec only returns open items when called 
        Dim sOriginalAmount As String
        Dim sOriginalCurrency As String

        Try

            ' Rule fields are read by position, 1 to 5, with Chr(34) passed as the quote
            ' character.
            sInvoiceNo = xDelim(sWCF, ",", 1, Chr(34), "", "")
            sDim1 = xDelim(sWCF, ",", 2, Chr(34), "", "") ' e.g. field in bank
            sDim2 = xDelim(sWCF, ",", 3, Chr(34), "", "") ' search string
            sDim3 = xDelim(sWCF, ",", 4, Chr(34), "", "")
            If xDelim(sWCF, ",", 5, Chr(34), "", "") = "debug" Then bDebug = True

            ' Normalises an amount search value to a dot decimal. For example, "100/4" has no
            ' comma, so it becomes 25. "12.5/3" turns into "12,5/3", whose comma is at index 2, so
            ' the ElseIf keeps "12,5", which becomes "12.5".
            If sDim1 = "amount" Then
                sDim2 = Replace(sDim2, ".", ",")
                If sDim2.IndexOf("/") > -1 And sDim2.IndexOf(",") < 1 Then
                    Dim dLeft As Double
                    dLeft = CDbl(xDelim(sDim2, "/", 1, "", "", ""))
                    sDim2 = (dLeft / CDbl(xDelim(sDim2, "/", 2, "", "", ""))).ToString
                ElseIf InStr(sDim2, "/") > 0 Then
                    sDim2 = Left(sDim2, InStr(sDim2, "/") - 1)
                End If
                'Fix for different decimal delimeters 
                sDim2 = sDim2.Replace(",", ".")
            End If
            '2020.09.09
            'removes ( and )
            sDim2 = sDim2.Replace("(", "").Replace(")", "")

            ' set up readerWCF-object
            readerWCF = New ReaderWCF
            readerWCF.NameOfCompany = sCompanyName

            'dim found = sWCF into for easier switch comparison
            Select Case sInvoiceNo
                Case "customers"
                    '//--> Add ", key=""value""" to last TAG (the one we want to get values from):
                    '2020.09.09
                    readerWCF.LoadXMLDefintions(sInvoiceNo)

                    Dim strCompanyName As String = "bc160"
                    Dim strCompanyTenant As String = "zalnotor"
                    Dim strEnv As String = "babel"
                    Dim strVersion As String = "v1.0"
                    Dim strResult As String = ""
                    Dim sFilter As String = ""
                    Dim strCompanyId As String = ""
                    Dim strEntity As String = ""
                    ' An unlisted company leaves strEntity and strCompanyId empty unless
                    ' sCompanyCode overrides the id below.
                    Select Case sCompanyName
                        Case "ZENRITEC PRITATO_AB"
                            strEntity = "BC_ZENRITEC_SE"
                            strCompanyId = "<COMPANY_ID_1>"
                        Case "ZENRITEC_NO"
                            strEntity = "BC_ZENRITEC_NO"
                            strCompanyId = "<COMPANY_ID_2>"
                        Case "ZENRITEC_FI"
                            strEntity = "BC_ZENRITEC_FI"
                            strCompanyId = "<COMPANY_ID_3>"
                            strCompanyId = "<COMPANY_ID_3>"
                        Case "ZENRITEC_SE"
                            strEntity = "BC_ZENRITEC_SE"
                            strCompanyId = "<COMPANY_ID_4>"
                        Case "ZENRITEC Danmark AS", "ZENRITEC Denmark AS", "ZENRITEC_DK"
                            strEntity = "BC_ZENRITEC_DK"
                            strCompanyId = "<COMPANY_ID_5>"
                        Case "ZENRITEC_NL"
                            strEntity = "BC_ZENRITEC_NL"
                            strCompanyId = "<COMPANY_ID_6>"
                        Case "ZENRITEC_PL"
                            strEntity = "BC_ZENRITEC_PL"
                            strCompanyId = "<COMPANY_ID_7>"
                    End Select
                    'An overwrite from VB6
                    If Not EmptyString(sCompanyCode) Then strCompanyId = sCompanyCode
                    Dim strWebservice As String = "domain"
                    'ZENRITEC-returnstring is an array of JSON SELECT strings
                    '//--> Add ", key=""value""" to last TAG (the one we want to get values from):
                    readerWCF.LoadXMLDefintions(sInvoiceNo)

                    Select Case sDim1
                        Case "documentNo+amount"
                            ' Single quotes are doubled because OData string literals escape a
                            ' quote that way. sDim3 goes in unquoted and unnormalised, since
                            ' amount normalisation only ran for sDim1 = "amount".
                            sFilter = "documentNo eq '" & sDim2.Replace("'", "''") & "' and amount eq " & sDim3
                        Case "amount"
                            ' sDim2 is already dot-decimal here, so "1234,50" arrives as "amount
                            ' eq 1234.50".
                            sFilter = "amount eq " & sDim2 ' amount is 'number' in JSON
                        Case "name2"
                            sFilter = "name2 eq '" & sDim2.Replace("'", "''") & "'"
                            ' An empty name2 stops the request entirely, so readerWCF gets no
                            ' records and the row flags are left as they were.
                            If sDim2 = "" Then
                                bproceed = False
                            End If
                        Case "documentNo"
                            sFilter = "documentNo eq '" & sDim2.Replace("'", "''") & "'"
                        Case "name"
                            ' contains() gives a substring match, unlike the eq cases. For
                            ' example, O'Neil becomes "contains(name , 'O''Neil')".
                            sFilter = "contains(name , '" & sDim2.Replace("'", "''") & "')"
                        Case "address"
                            sFilter = "contains(address , '" & sDim2.Replace("'", "''") & "')"
                        Case "customerNo"
                            sFilter = "customerNo eq '" & sDim2.Replace("'", "''") & "'"
                    End Select
                    ' The whole filter is percent-encoded. A sDim1 matching no case leaves an
                    ' empty filter, which yields "?$filter=" with nothing after it.
                    sFilter = "?$filter=" & Uri.EscapeDataString(sFilter)
                    ' call url with filter
                    'https://api.businesscentral.dynamics.com/v2.0/<TenantID>/<EnvironmentString>/api/{publisher}/{group}/{version}/companies({id})/{endpoint}?$filter=<FILTER_STRING>

                    If bproceed Then ' escape for name2 is empty -> no mathing records.

                        ' ERPServiceURL is given a default base. The path then adds the entity,
                        ' tenant, environment and version, the company id in parentheses, the
                        ' endpoint name and the query string.
                        sURL = ERPServiceURL("https://bc-api.erp-gateway.example:7048/") & strEntity & "/api/" & strCompanyTenant & "/" & strEnv & "/" & strVersion & "/companies(" & strCompanyId & ")/" & sInvoiceNo & sFilter
                        If bDebug Then
                            MsgBox("url: " & sURL)
                        End If
                        Dim webClientSource As New System.Net.WebClient
                        Dim webClientRemote As New System.Net.WebClient
                        ' Builds a Basic authentication value, which is the Base64 of
                        ' "user:password" encoded as ASCII.
                        Dim sUTF8Data As String = Convert.ToBase64String(Text.Encoding.ASCII.GetBytes(sERPUID & ":" & sERPPWD))
                        webClientRemote.Headers.Clear()
                        '2020.09.09
                        webClientRemote.Headers.Add(System.Net.HttpRequestHeader.Authorization, String.Format("Basic {0}", sUTF8Data))
                        ' This is a synchronous call. An HTTP error status or an unreachable host
                        ' throws, and the handler below catches it.
                        strResult = webClientRemote.DownloadString(New Uri(sURL))
                        strResult = System.Text.RegularExpressions.Regex.Unescape(strResult)
                        If bDebug Then
                            MsgBox("sResult: " & strResult)
                        End If
                        ' When the parser returns Nothing, the XML is just an empty Returns
                        ' element and no records load.
                        arrSourceFiles = ZENRITEC_ParseManually(strResult)
                        sXMLString = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & "<Returns>" & vbCrLf
                        If arrSourceFiles IsNot Nothing Then

                            For i As Long = 0 To arrSourceFiles.GetUpperBound(0)
                                sCustomerNo = ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "customerNo")
                                sInvoiceNo = ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "documentNo")
                                ' Decimal points become commas before CDbl. Under a culture that
                                ' uses a comma separator, "1234.5" reads as 1234.5.
                                sAmount = ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "amount").Replace(".", ",")
                                sOriginalAmount = ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "debitAmount").Replace(".", ",")
                                ' sSupplierNo takes documentNo too, and it is what goes out as
                                ' BBRET_InvoiceNo.
                                sSupplierNo = ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "documentNo")
                                sOriginalCurrency = ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "currencyCode")
                                ' When the record has no currency code, the company's home
                                ' currency is used, and any other company falls back to NOK.
                                If EmptyString(sOriginalCurrency) Then
                                    Select Case sCompanyName
                                        Case "ZENRITEC_NO"
                                            sOriginalCurrency = "NOK"
                                        Case "ZENRITEC_FI"
                                            sOriginalCurrency = "EUR"
                                        Case "ZENRITEC_SE"
                                            sOriginalCurrency = "SEK"
                                        Case "ZENRITEC PRITATO_AB"
                                            sOriginalCurrency = "SEK"
                                        Case "ZENRITEC Danmark AS", "ZENRITEC Denmark AS", "ZENRITEC_DK"
                                            sOriginalCurrency = "DKK"
                                        Case "ZENRITEC_NL"
                                            sOriginalCurrency = "EUR"
                                        Case "ZENRITEC_PL"
                                            sOriginalCurrency = "PLN"
                                        Case Else
                                            sOriginalCurrency = "NOK"
                                    End Select
                                End If

                                ' new fields introduced Apr 2020
                                sClientName = RemoveIllegalXMLCharacters(ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "name"))
                                ' The variable names do not match the data: sClientAccountNo holds
                                ' the address, sClientOrgNo holds the city and sClientNo holds the
                                ' postcode.
                                sClientAccountNo = RemoveIllegalXMLCharacters(ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "address"))
                                sClientOrgNo = ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "city")
                                sClientNo = ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "postCode")

                                ' sInvoiceText holds the due date and sExtraString1 the posting
                                ' date; both are copied verbatim.
                                sInvoiceText = ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "dueDate")
                                sExtraString1 = ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "postingDate")
                                ' CBool accepts "true"/"false" text. An empty or missing "open"
                                ' value throws and aborts the whole call.
                                bIsOpen = CBool(ZENRITEC_ExtractFieldInfo(arrSourceFiles(i), "open"))

                                'Used to utilize the isopen and the ruleset in the XML, so the user select the filter.
                                'in api, the call will be only for open .
                                bOpen = True

                                ' Since bOpen is set True just above, every parsed record is
                                ' written. Open or closed state is passed on only through
                                ' BBRET_Filter.
                                If bOpen Then


                                    sXMLString &= "<Result>" & vbCrLf 'ISO: standard
                                    sXMLString &= "    <BBRET_InvoiceNo>" & sSupplierNo & "</BBRET_InvoiceNo>" & vbCrLf
                                    ' The amount is converted to whole cents, so 1234.5 becomes
                                    ' 123450. Opprinnelig keeps two decimals, formatted by the
                                    ' current culture.
                                    sXMLString &= "    <BBRET_Amount>" & Math.Round(CDbl(sAmount) * 100, 0).ToString & "</BBRET_Amount>" & vbCrLf 'Amount in cents
                                    sXMLString &= "    <Opprinnelig>" & Math.Round(CDbl(sOriginalAmount), 2).ToString & "</Opprinnelig>" & vbCrLf
                                    sXMLString &= "    <BBRET_Currency>" & sOriginalCurrency & "</BBRET_Currency>" & vbCrLf
                                    sXMLString &= "    <FORFALLSDATO>" & sInvoiceText & "</FORFALLSDATO>" & vbCrLf
                                    sXMLString &= "    <BBRET_CustomerNo>" & sCustomerNo & "</BBRET_CustomerNo>" & vbCrLf


                                    sXMLString &= "    <BBRET_Name>" & sClientName & "</BBRET_Name>" & vbCrLf
                                    sXMLString &= "    <BBRET_Address>" & sClientAccountNo & "</BBRET_Address>" & vbCrLf
                                    sXMLString &= "    <BBRET_Zip>" & sClientNo & "</BBRET_Zip>" & vbCrLf
                                    sXMLString &= "    <BBRET_City>" & sClientOrgNo & "</BBRET_City>" & vbCrLf
                                    ' Writes "1" for an open item and "0" otherwise, from the
                                    ' record's own open field.
                                    sXMLString &= "    <BBRET_Filter>" & IIf(bIsOpen, "1", "0") & "</BBRET_Filter>" & vbCrLf
                                    sXMLString &= "    <BBRET_MatchID>" & sInvoiceNo & "</BBRET_MatchID>" & vbCrLf
                                    sXMLString &= "    <InvoiceDate>" & sExtraString1 & "</InvoiceDate>" & vbCrLf

                                    ' The posting date is written twice, once as InvoiceDate and
                                    ' once as BBRET_MyField.
                                    sXMLString &= "    <BBRET_MyField>" & sExtraString1 & "</BBRET_MyField>" & vbCrLf
                                    sXMLString &= "</Result>" & vbCrLf
                                End If
                            Next

                        End If

                        sXMLString &= "</Returns>"
                        ' Loads each Result element under Returns as one reader record.
                        readerWCF.LoadFromXMLString(sXMLString, "/ISO:Returns/ISO:Result")

                        ' The flags are only set when at least one record loaded. With zero
                        ' records they keep whatever values an earlier call left.
                        If readerWCF.RecordCount > 0 Then
                            bReader_HasRows = True
                            bFirstRecordRead = False
                            bLastRecordRead = False
                        End If
                        ' ONLY FOR DEBUG
                        System.Net.WebRequest.GetSystemWebProxy()
                    End If
            End Select 'nameofrule

        Catch ex As System.Exception
            ' The message carries the XML built so far, which may be partial, and the URL, so a
            ' failed request or parse can be traced.
            Err.Raise(11151, "DAL.RunWCF_ZENRITEC", "Message: " & ex.Message & vbCrLf & "sXMLString: " & sXMLString & vbCrLf & "URL: " & sURL)
        End Try
    End Function
#End Region 'RunWCF 

End Class
