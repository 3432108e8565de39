' Searches a REST OData service for customers and their ledger entries for one of three companies,
' and loads the matches into readerWCF as a small XML document of Result records. The
' comma-separated sWCF names the entity set, the search field and the criteria. The search field
' decides the direction of the search. An amount or document number search starts at ledger
' entries and joins each entry with its customer. A name, address, customer number or bank account
' search starts at customers and expands each customer into its ledger entries. Each joined pair
' becomes one Result element with BBRET_ fields, built by string concatenation and handed to
' readerWCF.LoadFromXMLString, after which the class-level bReader_HasRows, bFirstRecordRead and
' bLastRecordRead flags are set. Because of Option Compare Text, every string = and Select Case
' here ignores case, so "amount" matches "Amount".
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Int32
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports System.Security.AccessControl
Imports System.Reflection
Imports System.Configuration
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.Net
Imports System.Text.RegularExpressions

Partial Public Class DAL


    ''' <summary>
    ''' sWCF holds, by position, the entity set name, the search field, the criteria, a last option
    ''' and an optional "debug" flag. sCompanyName must be SYVOZA_NO, SYVOZA_SE or SYVOZA_SF in any
    ''' case, or an exception is thrown. The matches are not returned to the caller; they end up in
    ''' the readerWCF field and the bReader_HasRows flag.
    ''' </summary>
    Friend Function RunWCF_Syvoza(ByVal sNameOfRule As String, ByVal sWCF As String, ByVal sCompanyName As String) As Boolean

        ' Entity set name used in the first request; it is also passed to
        ' ReaderWCF.LoadXMLDefintions, so it must be one of the four names accepted further down.
        Dim sXMLDefinition As String = ""

        Dim sTable As String = ""
        Dim sSearchInTable As String = ""
        Dim sSearchField As String = ""
        Dim sWCFCriteria As String = ""
        Dim sLastOption As String = ""

        Dim sXMLString As String = ""
        Dim sURLString As String = ""
        Dim sURL As String = ""
        Dim iCount As Long = 0
        Dim sData As String = ""
        Dim sCustomerType As String = ""
        ' Holds the ledger entry's Open value after it is mapped to "0" or "1"; it is written to
        ' BBRET_Filter.
        Dim sCustomerStillInactive As String = ""

        '--- Temp
        Dim sAccountNo As String = ""
        Dim sError As String = ""

        Dim sInvoiceNo As String = ""
        Dim sCustomerNo As String = ""
        Dim sName As String = ""
        Dim sAddress As String = ""
        Dim sZip As String = ""
        Dim sCity As String = ""
        Dim sCurrency As String = ""
        Dim sAmount As String = ""
        Dim sDueDate As String = ""
        Dim sMatchID As String = ""
        Dim sUpdateFilter As String = ""
        Dim bSaveRecord As Boolean = True
        Dim sCustomer As String = ""
        Dim sCustomerAmount As Double = 0
        Dim sCustomerCurrency As String = ""
        Dim bCustomerFirst As Boolean = True
        Dim sCustomers() As String
        Dim bMakeOneCustomerEachInvoice As Boolean = True
        ' When this is False no web request is made at all; only an empty Bank_Account_No criteria
        ' sets it False.
        Dim bOnlyOneCriteriaAkkumulert As Boolean = True
        Dim bShowResult As Boolean = False
        Dim sCriteria As String
        Dim bMoreThanOneChangeInFix As Boolean
        Dim aCustomer() As String
        Dim bTakeCustomerInsteadOfLEs As Boolean
        Dim aAdditionalCustomer() As String
        Dim bFIRSTMultipleLoops As Boolean
        ' Upper index of the record array currently looped over. A value of -1 means nothing was
        ' found, and the XML is then neither closed nor loaded.
        Dim lLoopUpperBound As Long
        Dim lLoopCounter As Long
        Dim bFirstCustomerOnly As Boolean = True
        ' True means the search starts at customer or bank account level and then fetches ledger
        ' entries per customer. False means it starts at ledger entries and then fetches the
        ' customer for each entry.
        Dim bFilterNotOnCustomer As Boolean = True
        Dim bDebug As Boolean = False
        ' Keeps the LOCAL_Bank_Account record count past the point where lLoopUpperBound is forced
        ' to -1, so the XML built for that case is still loaded.
        Dim nCounter As Long

        If bDebug Then MsgBox("Entered the function RunWCF_Syvoza.")

        Try
            ' The fields are read by position, with a comma as delimiter and a double quote passed
            ' as the quote character. Only a fifth field equal to "debug" (any case) turns on
            ' bShowResult, which shows just the final response; bDebug is turned on only by the
            ' MESSAGE prefix below.
            sXMLDefinition = vb_Utils.xDelim(sWCF, ",", 1, Chr(34), "", "")
            sTable = vb_Utils.xDelim(sWCF, ",", 2, Chr(34), "", "")
            sWCFCriteria = vb_Utils.xDelim(sWCF, ",", 3, Chr(34), "", "")
            sLastOption = vb_Utils.xDelim(sWCF, ",", 4, Chr(34), "", "")
            If vb_Utils.xDelim(sWCF, ",", 5, Chr(34), "", "") = "debug" Then
                bShowResult = True
            End If

            ' Set bDebug after deciding sTable. Needed more debugging
            If Not vb_Utils.EmptyString(sWCFCriteria) Then
                ' The length test keeps Substring(0, 7) from throwing on short criteria. A
                ' criteria that is exactly "MESSAGE" has no value after the prefix and is left
                ' untouched.
                If sWCFCriteria.Length > 7 Then

                    ' A criteria longer than seven characters that starts with MESSAGE, in any
                    ' case, forces an amount search in ZenlaFen_Customer_Ledger_Entries and turns
                    ' on the message boxes. The prefix is dropped and points are removed, so
                    ' "MESSAGE1.234" leaves "1234".
                    If sWCFCriteria.Substring(0, 7).ToUpper = "MESSAGE" Then
                        bDebug = True
                        sXMLDefinition = "ZenlaFen_Customer_Ledger_Entries"
                        sTable = "Amount"
                        sWCFCriteria = Replace(sWCFCriteria.Substring(7), ".", "")
                    End If
                End If
            End If

            ' The value in field "Amount" can vary i sWCFCriteria, but must be converted to value only
            If sTable = "amount" Then
                If bDebug Then MsgBox("OK, a bit of a surprise that we ended here.")

                sWCFCriteria = Replace(sWCFCriteria, ".", ",")
                ' if slash, use division, and convert to String
                If sWCFCriteria.IndexOf("/") > -1 And sWCFCriteria.IndexOf(",") < 1 Then
                    sWCFCriteria = (CDbl(vb_Utils.xDelim(sWCFCriteria, "/", 1, "", "", "")) / CDbl(vb_Utils.xDelim(sWCFCriteria, "/", 2, "", "", ""))).ToString
                ElseIf InStr(sWCFCriteria, "/") > 0 Then
                    sWCFCriteria = Left(sWCFCriteria, InStr(sWCFCriteria, "/") - 1)
                End If
                sWCFCriteria = sWCFCriteria.Replace(",", ".")
            End If
            ' Parentheses are removed from both values. In the Amount search this also strips any
            ' brackets written around the number.
            sWCFCriteria = sWCFCriteria.Replace("(", "").Replace(")", "")
            sLastOption = sLastOption.Replace("(", "").Replace(")", "")

            ' readerWCF is a class field and is replaced on every call, so rows from an earlier
            ' search are discarded before the new one starts.
            readerWCF = New ReaderWCF
            readerWCF.NameOfCompany = sCompanyName

                ' Only these four entity sets are handled. For any other name the whole search is
                ' skipped, and bReader_HasRows keeps whatever value it had before, because it is
                ' reset only inside this case.
                Select Case sXMLDefinition
                    Case "ZenlaFen_Customers", "ZenlaFen_Customer_Ledger_Entries", "ZenlaFen_Customer_Bank_Accounts", "LOCAL_Bank_Account"
                        readerWCF.LoadXMLDefintions(sXMLDefinition)

                        ' The company picks the base URL from the application settings. A slash is
                        ' appended so that an entity set name can be added directly after it.
                        Select Case sCompanyName.ToUpper
                            Case "SYVOZA_NO"
                                sURLString = ConfigurationSettings.AppSettings("SYVOZA_RESTAPI_URL_NO") & "/"
                            Case "SYVOZA_SE"
                                sURLString = ConfigurationSettings.AppSettings("SYVOZA_RESTAPI_URL_SE") & "/"
                            Case "SYVOZA_SF"
                                sURLString = ConfigurationSettings.AppSettings("SYVOZA_RESTAPI_URL_SF") & "/"
                            Case Else
                                Throw New Exception("Wrong companyname stated: " & sCompanyName.ToUpper)
                        End Select
                        If vb_Utils.EmptyString(sURLString) Then
                            Throw New Exception("No fixed part of URL stated for company: " & sCompanyName.ToUpper)
                        End If

                        If bDebug Then MsgBox("We will search for: " & sTable)
                        ' Each search field becomes an OData filter expression. String values have
                        ' each single quote doubled, which is how OData escapes a quote inside a
                        ' string literal. A search field not listed here leaves an empty
                        ' expression and keeps bFilterNotOnCustomer at its default of True.
                        Select Case sTable
                            Case "Amount"
                                If bDebug Then MsgBox("The searchfield Is set to Amount.")
                                ' A criteria without a decimal point is taken as an amount in
                                ' cents, and a point is inserted two digits from the end. For
                                ' example, "12345" becomes "123.45", "45" becomes "0.45", "5"
                                ' becomes "0.05", and an empty criteria becomes "0".
                                If sWCFCriteria.IndexOf(".") > -1 Then
                                    ' A criteria that already has a decimal point is sent as it is.
                                ElseIf Not vb_Utils.EmptyString(sWCFCriteria) Then
                                    If sWCFCriteria.Length <> 1 Then
                                        If sWCFCriteria.Length <> 2 Then
                                            sWCFCriteria = sWCFCriteria.Substring(0, sWCFCriteria.Length - 2) & "." & sWCFCriteria.Substring(sWCFCriteria.Length - 2)
                                        Else
                                            sWCFCriteria = "0." & sWCFCriteria
                                        End If
                                    Else
                                        sWCFCriteria = "0.0" & sWCFCriteria
                                    End If
                                Else
                                    sWCFCriteria = "0"
                                End If
                                If bDebug Then MsgBox("New sCriteria: " & sWCFCriteria)
                                ' The search matches the entry's remaining amount exactly, so a
                                ' partly paid entry is found only by what is still open on it.
                                sSearchInTable = "Remaining_Amount eq " & sWCFCriteria
                                bFilterNotOnCustomer = False

                            Case "Bank_Account_No"
                                ' An empty bank account criteria turns off the search entirely
                                ' instead of sending a filter that compares the field to an empty
                                ' string.
                                sSearchInTable = "Bank_Account_No eq '" & sWCFCriteria.Replace("'", "''") & "'"
                                If sWCFCriteria = "" Then
                                    bOnlyOneCriteriaAkkumulert = False
                                End If
                                bFilterNotOnCustomer = True

                            Case "Document_No"
                                sSearchInTable = "Document_No eq '" & sWCFCriteria.Replace("'", "''") & "'"
                                bFilterNotOnCustomer = False

                            Case "Name"
                                ' The name search is a substring search with contains() on
                                ' Search_Name, and the criteria is upper-cased before it is sent.
                                sSearchInTable = "contains(Search_Name , '" & sWCFCriteria.ToUpper.Replace("'", "''") & "')"
                                bFilterNotOnCustomer = True

                            Case "Address"
                                sSearchInTable = "contains(Address , '" & sWCFCriteria.Replace("'", "''") & "')"
                                bFilterNotOnCustomer = True

                            Case "CustomerNo"
                                sSearchInTable = "Customer_No eq '" & sWCFCriteria.Replace("'", "''") & "'"
                                bFilterNotOnCustomer = True

                        End Select
                        ' The query option is prefixed here once for every search field, so each
                        ' sSearchInTable above holds only the bare expression.
                        sSearchInTable = "?$filter=" & sSearchInTable

                        '------------------------------------------------------------
                        ' We are ready to start to open the dataset/recordset
                        '-----------------------------------------------------------

                        bReader_HasRows = False

                        ' All requests, the XML building and the loading into readerWCF happen
                        ' inside this block. When the block is skipped, readerWCF keeps only its
                        ' loaded definitions and bReader_HasRows stays False.
                        If bOnlyOneCriteriaAkkumulert Then

                            Dim objWCFClient As WebClient
                            Dim bc As System.Net.WebClient = New System.Net.WebClient

                            If bDebug Then MsgBox("url: " & sURLString)

                            objWCFClient = New System.Net.WebClient

                            If Not vb_Utils.RunTime() And Format(Date.Today, "yyyyMMdd").Substring(0, 8) <> "20240305" Then
                                If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = "20230322" Then
                                    sERPUID = "WSUSER-QA"
                                    sERPPWD = "<password>"
                                    sURLString = "https://erp-ws-qa.example:17048/WS1/ODataV4/Company('Functional%20Test')/ZenlaFen_Customers"
                                    Dim sAuthentication As String = Convert.ToBase64String(Encoding.ASCII.GetBytes(sERPUID & ":" & sERPPWD))
                                    objWCFClient.Headers.Clear()
                                    objWCFClient.Headers.Add(HttpRequestHeader.Authorization, String.Format("Basic {0}", sAuthentication))

                                    sSearchInTable = "?$filter=Post_Code eq '02170'"
                                    sURL = sURLString & sSearchInTable

                                    sData = objWCFClient.DownloadString(New Uri(sURL))
                                    sURL = "https://erp-ws-qa.example:17048/WS1/ODataV4/Company('Functional%20Test')/ZenlaFen_Customers"
                                    sData = objWCFClient.DownloadString(New Uri(sURL))
                                    sURL = "https://erp-ws-qa.example:17048/WS1/ODataV4/Company('Functional%20Test')/ZenlaFen_Customer_Bank_Accounts"
                                    sData = objWCFClient.DownloadString(New Uri(sURL))
                                    sURL = "https://erp-ws-qa.example:17048/WS1/ODataV4/Company('Functional%20Test')/ZenlaFen_Customer_Ledger_Entries"
                                    sData = objWCFClient.DownloadString(New Uri(sURL))
                                    sURL = "https://erp-ws-qa.example:17048/WS1/ODataV4/Company('Functional%20Test')/ZenlaFen_Detailed_Customer_Ledger_Entries"
                                    sData = objWCFClient.DownloadString(New Uri(sURL))

                                End If

                            Else

                                ' UserId and password for the Webservice
                                ' value to the concatenated variable with the Base64
                                Dim sAuthentication As String = Convert.ToBase64String(Encoding.ASCII.GetBytes(sERPUID & ":" & sERPPWD))

                                ' Basic authentication is built from the class fields sERPUID and
                                ' sERPPWD, as the ASCII bytes of "user:password" encoded in
                                ' Base64. The headers are cleared first so that only this one
                                ' Authorization header is sent.
                                objWCFClient.Headers.Clear()
                                objWCFClient.Headers.Add(HttpRequestHeader.Authorization, String.Format("Basic {0}", sAuthentication))

                                If bDebug Then MsgBox("Har lagt på Headers.")

                                ' This is the ledger-first path, used for the Amount and
                                ' Document_No searches. The filter goes to the named entity set,
                                ' and the customer for each entry found is then fetched
                                ' separately.
                                If Not bFilterNotOnCustomer Then

                                    If bDebug Then MsgBox("bCustomerFirst = True.")
                                    sURL = sURLString & sXMLDefinition
                                    sURL = sURL & sSearchInTable
                                    If bDebug Then MsgBox("We are going to run: " & sURL)

                                    sData = objWCFClient.DownloadString(New Uri(sURL))
                                    ' The response is split into an array with one string per
                                    ' record. Syvoza_ExtractFieldInfo then reads single named
                                    ' fields from each of those record strings.
                                    aCustomer = Syvoza_ParseManuallyCustomer(sData)
                                    ' When nothing is found the upper bound is set to 0, not -1,
                                    ' so the loop still runs once. The XML header and the closing
                                    ' Returns tag are then written, and an empty Returns document
                                    ' is loaded.
                                    If aCustomer Is Nothing Then
                                        lLoopUpperBound = 0
                                    Else
                                        lLoopUpperBound = aCustomer.GetUpperBound(0)
                                    End If

                                    ' For each ledger entry, its fields are captured first, then
                                    ' its customer is fetched, and then one Result is written per
                                    ' customer record returned.
                                    For lLoopCounter = 0 To lLoopUpperBound
                                        If Not aCustomer Is Nothing Then
                                            sInvoiceNo = ""
                                            sCustomerNo = ""
                                            sCurrency = ""
                                            sDueDate = ""
                                            sCustomerStillInactive = ""
                                            sAmount = ""
                                            sMatchID = ""
                                            ' Both the invoice number and the match ID come from
                                            ' Document_No, so both tags carry the same value.
                                            sInvoiceNo = Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "Document_No")
                                            sCustomerNo = Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "Customer_No")
                                            sCurrency = Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "Currency_Code")

                                            ' @CURRENCY missing on Journal lines
                                            If vb_Utils.EmptyString(sCurrency) Then
                                                ' A missing currency code falls back to the
                                                ' company's home currency. Any other company name
                                                ' has already thrown an exception above, so one of
                                                ' these three cases always applies.
                                                Select Case sCompanyName
                                                    Case "SYVOZA_NO"
                                                        sCurrency = "NOK"
                                                    Case "SYVOZA_SE"
                                                        sCurrency = "SEK"
                                                    Case "SYVOZA_SF"
                                                        sCurrency = "EUR"
                                                End Select
                                            End If

                                            sDueDate = Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "Due_Date")
                                            sCustomerStillInactive = Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "Open")
                                            ' Open is mapped to the BBRET_Filter value. "1" gives
                                            ' "0", "TRUE" gives "1", "FALSE" gives "0", and
                                            ' anything else, including empty, gives "1".
                                            If sCustomerStillInactive.ToUpper = "1" Then
                                                sCustomerStillInactive = "0"
                                            ElseIf sCustomerStillInactive.ToUpper = "TRUE" Then
                                                sCustomerStillInactive = "1"
                                            ElseIf sCustomerStillInactive.ToUpper = "FALSE" Then
                                                sCustomerStillInactive = "0"
                                            Else
                                                sCustomerStillInactive = "1"
                                            End If
                                            ' The decimal point in the remaining amount is turned
                                            ' into a comma, and a comma is what ConvertToAmount is
                                            ' given as the separator when the XML is written.
                                            sAmount = Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "Remaining_Amount").Replace(".", ",")
                                            sMatchID = Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "Document_No")


                                            If bDebug Then MsgBox("We are going to retrieve customerinformation")
                                            ' We must give back the customers that match the criteria
                                            ' --------------------------------------------------------------------
                                            ' Table/Websevice = ZenlaFen_Customers.
                                            '---------------------------------------------------------------------
                                            sURL = sURLString & "ZenlaFen_Customers"
                                            ' The customer is looked up with the entry's customer
                                            ' number. This replaces sData, so the parse below
                                            ' reads the customer response, not the ledger
                                            ' response.
                                            sSearchInTable = "Customer_No eq '" & sCustomerNo & "'"
                                            sSearchInTable = "?$filter=" & sSearchInTable
                                            sURL = sURL & sSearchInTable
                                            If bDebug Then MsgBox("We will run the URL: " & sURL)

                                            sData = objWCFClient.DownloadString(New Uri(sURL))
                                            If bDebug Then MsgBox("The URL is run successfully.")


                                            ' On the first entry the reader is created again and
                                            ' its definitions reloaded, which discards the reader
                                            ' that was set up before the requests.
                                            If lLoopCounter = 0 Then
                                                readerWCF = New ReaderWCF
                                                readerWCF.NameOfCompany = sCompanyName
                                                If bDebug Then MsgBox("We must run LoadXMLDefintions.")

                                                readerWCF.LoadXMLDefintions(sXMLDefinition)
                                                If bDebug Then MsgBox("LoadXMLDefintions is succesfully ran")


                                            End If

                                        End If

                                        If bDebug Then MsgBox("We must run LoadXMLDefintions.")
                                        ' On an empty search, sData is still the first response,
                                        ' so this parse runs on that response instead of on a
                                        ' customer response.
                                        aAdditionalCustomer = Syvoza_ParseManuallyCustomer(sData)
                                        If bDebug Then MsgBox("We have parsed the result.")

                                        ' The XML declaration and the opening Returns tag are
                                        ' written only while sXMLString is still empty, so they
                                        ' appear once, however many entries are processed.
                                        If vb_Utils.EmptyString(sXMLString) Then
                                            sXMLString = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf & "<Returns>" & vbCrLf
                                        End If

                                        If Not aAdditionalCustomer Is Nothing Then
                                            ' Each customer record returned is combined with the
                                            ' fields of the current ledger entry. An entry whose
                                            ' customer lookup finds nothing adds no Result.
                                            For iCount = 0 To aAdditionalCustomer.GetUpperBound(0)
                                                sCustomerNo = ""
                                                sName = ""
                                                sAddress = ""
                                                sZip = ""
                                                sCity = ""

                                                sCustomerNo = Syvoza_ExtractFieldInfo(aAdditionalCustomer(iCount), "Customer_No")
                                                ' Only the name, address, post code and city pass
                                                ' through RemoveIllegalXMLCharacters; the other
                                                ' values are inserted into the XML as they were
                                                ' received.
                                                sName = RemoveIllegalXMLCharacters(Syvoza_ExtractFieldInfo(aAdditionalCustomer(iCount), "Name"))
                                                sAddress = RemoveIllegalXMLCharacters(Syvoza_ExtractFieldInfo(aAdditionalCustomer(iCount), "Address"))
                                                sZip = RemoveIllegalXMLCharacters(Syvoza_ExtractFieldInfo(aAdditionalCustomer(iCount), "Post_Code"))
                                                sCity = RemoveIllegalXMLCharacters(Syvoza_ExtractFieldInfo(aAdditionalCustomer(iCount), "City"))


                                                bSaveRecord = True
                                                If bSaveRecord Then
                                                    sXMLString = sXMLString & "<Result>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_CustomerNo>" & sCustomerNo & "</BBRET_CustomerNo>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_Name>" & sName & "</BBRET_Name>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_Address>" & sAddress & "</BBRET_Address>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_Zip>" & sZip & "</BBRET_Zip>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_City>" & sCity & "</BBRET_City>" & vbCrLf

                                                    sXMLString = sXMLString & "    <BBRET_InvoiceNo>" & sInvoiceNo & "</BBRET_InvoiceNo>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_Currency>" & sCurrency & "</BBRET_Currency>" & vbCrLf
                                                    sXMLString = sXMLString & "    <DueDate>" & sDueDate & "</DueDate>" & vbCrLf
                                                    ' The amount is formatted by ConvertToAmount using
                                                    ' the comma separator set above. The result is the
                                                    ' only value in the record that is not copied
                                                    ' straight from a field.
                                                    sXMLString = sXMLString & "    <BBRET_Amount>" & vb_Utils.ConvertToAmount(sAmount, "", ",", True, False) & "</BBRET_Amount>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_MatchID>" & sMatchID & "</BBRET_MatchID>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_Filter>" & sCustomerStillInactive & "</BBRET_Filter>" & vbCrLf
                                                    sXMLString = sXMLString & "</Result>" & vbCrLf
                                                End If
                                            Next
                                        End If
                                    Next

                                    If bDebug Then MsgBox("The XML string is prepared.")

                                    ' The closing tag is added whenever the loop ran, which on
                                    ' this path is always, because the upper bound here is at
                                    ' least 0.
                                    If lLoopUpperBound > -1 Then
                                        sXMLString = sXMLString & "</Returns>"
                                    End If


                                Else

                                    '------------------------------------------------------------------------
                                    ' Ensure that we mainly focus on Payment when we have LOCAL_Bank_Account
                                    '------------------------------------------------------------------------

                                    If sXMLDefinition = "ZenlaFen_Customer_Bank_Accounts" Or sXMLDefinition = "LOCAL_Bank_Account" Then
                                        If bDebug Then MsgBox("Webservicen er ZenlaFen_Customer_Bank_Accounts.")

                                        '------------------------------------------------------------------------
                                        ' We have to firstly find a customerno based on the bankaccount
                                        ' If we have LOCAL_Bank_Account
                                        '-------------------------------------------------------------------------

                                        nCounter = -1

                                        ' LOCAL_Bank_Account searches the same
                                        ' ZenlaFen_Customer_Bank_Accounts set. It differs only in
                                        ' what is returned.
                                        If sXMLDefinition = "LOCAL_Bank_Account" Then
                                            ' LOCAL_Bank_Account has no entity set of its own in
                                            ' the URL. It queries the customer bank account set
                                            ' with the same filter.
                                            sURL = sURLString & "ZenlaFen_Customer_Bank_Accounts"
                                        Else
                                            sURL = sURLString & sXMLDefinition
                                        End If
                                        sURL = sURL & sSearchInTable


                                        sData = objWCFClient.DownloadString(New Uri(sURL))

                                        ' The result is parsed into bank account records, each one
                                        ' carrying a Customer_No.
                                        aAdditionalCustomer = Syvoza_ParseManuallyCustomer(sData)

                                        If aAdditionalCustomer Is Nothing Then
                                            lLoopUpperBound = -1
                                        Else
                                            lLoopUpperBound = aAdditionalCustomer.GetUpperBound(0)
                                            ' For LOCAL_Bank_Account the XML is complete here.
                                            ' lLoopCounter has not been assigned on this path, so
                                            ' it is still 0, and only the first record's customer
                                            ' number is written, with no name, address or entries.
                                            If sXMLDefinition = "LOCAL_Bank_Account" Then
                                                sXMLString = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf & "<Returns>" & vbCrLf
                                                sXMLString = sXMLString & "<Result>" & vbCrLf
                                                sXMLString = sXMLString & "    <BBRET_CustomerNo>" & Syvoza_ExtractFieldInfo(aAdditionalCustomer(lLoopCounter), "Customer_No") & "</BBRET_CustomerNo>" & vbCrLf
                                                sXMLString = sXMLString & "</Result>" & vbCrLf
                                                sXMLString = sXMLString & "</Returns>"

                                                ' Expect to use only the CustomerNo from above, not Customerdetails
                                                nCounter = lLoopUpperBound
                                                ' Forcing -1 skips the customer loop below.
                                                ' aCustomer also stays Nothing, so the ledger entry
                                                ' loop is skipped as well.
                                                lLoopUpperBound = -1

                                            End If
                                        End If

                                        ' For each bank account record, its customer is fetched by
                                        ' customer number and collected into aCustomer.
                                        For lLoopCounter = 0 To lLoopUpperBound

                                            sURL = sURLString & "ZenlaFen_Customers"
                                            sSearchInTable = "Customer_No eq '" & Syvoza_ExtractFieldInfo(aAdditionalCustomer(lLoopCounter), "Customer_No") & "'"
                                            sSearchInTable = "?$filter=" & sSearchInTable
                                            sURL = sURL & sSearchInTable
                                            sData = objWCFClient.DownloadString(New Uri(sURL))

                                            sCustomers = Syvoza_ParseManuallyCustomer(sData)

                                            ' The first lookup's array is taken whole. Each later
                                            ' lookup adds only its first record. For example, with
                                            ' [C1] already held, a second account grows aCustomer
                                            ' to two elements and puts that lookup's first
                                            ' customer at index 1.
                                            If aCustomer Is Nothing Then
                                                aCustomer = sCustomers
                                            Else
                                                iCount = aCustomer.GetUpperBound(0)
                                                iCount = iCount + 1
                                                ReDim Preserve aCustomer(iCount)
                                                aCustomer(iCount) = sCustomers(0)
                                            End If
                                        Next

                                    Else

                                        '--------------------------------------------------------
                                        ' Table/Websevice Decided in sXMLDefinition.
                                        '--------------------------------------------------------
                                        sURL = sURLString & sXMLDefinition
                                        ' For ZenlaFen_Customers and
                                        ' ZenlaFen_Customer_Ledger_Entries with a customer-level
                                        ' filter, the filter goes straight to the named set.
                                        sURL = sURL & sSearchInTable
                                        sData = objWCFClient.DownloadString(New Uri(sURL))

                                        aCustomer = Syvoza_ParseManuallyCustomer(sData)
                                    End If

                                    ' -1 when no customer was found, so no loop runs, no XML is
                                    ' written and nothing is loaded.
                                    If aCustomer Is Nothing Then
                                        lLoopUpperBound = -1
                                    Else
                                        lLoopUpperBound = aCustomer.GetUpperBound(0)
                                    End If

                                    ' For each customer, every ledger entry returned for its
                                    ' customer number becomes one Result. The customer's name and
                                    ' address fields are repeated in each Result.
                                    For lLoopCounter = 0 To lLoopUpperBound

                                        If Not aCustomer Is Nothing Then

                                            sCustomerNo = ""
                                            sName = ""
                                            sAddress = ""
                                            sZip = ""
                                            sCity = ""

                                            ' The customer fields are read once per customer and
                                            ' reused for each of its entries in the inner loop.
                                            sCustomerNo = Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "Customer_No")
                                            sName = RemoveIllegalXMLCharacters(Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "Name"))
                                            sAddress = RemoveIllegalXMLCharacters(Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "Address"))
                                            sZip = RemoveIllegalXMLCharacters(Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "Post_Code"))
                                            sCity = RemoveIllegalXMLCharacters(Syvoza_ExtractFieldInfo(aCustomer(lLoopCounter), "City"))

                                            ' We must give back the customers that match the criteria
                                            ' --------------------------------------------------------------------
                                            ' Table/Websevice = ZenlaFen_Customer_Ledger_Entries.
                                            '---------------------------------------------------------------------
                                            sURL = sURLString & "ZenlaFen_Customer_Ledger_Entries"
                                            ' All ledger entries for the customer are requested,
                                            ' not only open ones. The entry's Open value is passed
                                            ' on in BBRET_Filter instead of being used in the
                                            ' filter.
                                            sSearchInTable = "Customer_No eq '" & sCustomerNo & "'"
                                            sSearchInTable = "?$filter=" & sSearchInTable
                                            sURL = sURL & sSearchInTable
                                            sData = objWCFClient.DownloadString(New Uri(sURL))

                                            ' As on the ledger-first path, the reader is created
                                            ' again and its definitions reloaded on the first
                                            ' customer only.
                                            If lLoopCounter = 0 Then
                                                readerWCF = New ReaderWCF
                                                readerWCF.NameOfCompany = sCompanyName

                                                readerWCF.LoadXMLDefintions(sXMLDefinition)
                                            End If

                                        End If

                                        ' A customer with no ledger entries parses to Nothing and
                                        ' adds no Result, although its request was still made.
                                        aAdditionalCustomer = Syvoza_ParseManuallyCustomer(sData)

                                        If vb_Utils.EmptyString(sXMLString) Then
                                            sXMLString = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf & "<Returns>" & vbCrLf
                                        End If

                                        If Not aAdditionalCustomer Is Nothing Then
                                            ' One Result is written per ledger entry of the
                                            ' current customer.
                                            For iCount = 0 To aAdditionalCustomer.GetUpperBound(0)

                                                sInvoiceNo = ""
                                                sCurrency = ""
                                                sDueDate = ""
                                                sCustomerStillInactive = ""
                                                sAmount = ""
                                                sMatchID = ""

                                                sInvoiceNo = Syvoza_ExtractFieldInfo(aAdditionalCustomer(iCount), "Document_No")
                                                sCurrency = Syvoza_ExtractFieldInfo(aAdditionalCustomer(iCount), "Currency_Code")
                                                If vb_Utils.EmptyString(sCurrency) Then
                                                    Select Case sCompanyName
                                                        Case "SYVOZA_NO"
                                                            sCurrency = "NOK"
                                                        Case "SYVOZA_SE"
                                                            sCurrency = "SEK"
                                                        Case "SYVOZA_SF"
                                                            sCurrency = "EUR"
                                                    End Select
                                                End If
                                                sDueDate = Syvoza_ExtractFieldInfo(aAdditionalCustomer(iCount), "Due_Date")
                                                ' Open is mapped the same way as on the ledger-first
                                                ' path: "1" and "FALSE" give "0", and everything
                                                ' else gives "1".
                                                sCustomerStillInactive = Syvoza_ExtractFieldInfo(aAdditionalCustomer(iCount), "Open")
                                                If sCustomerStillInactive.ToUpper = "1" Then
                                                    sCustomerStillInactive = "0"
                                                ElseIf sCustomerStillInactive.ToUpper = "TRUE" Then
                                                    sCustomerStillInactive = "1"
                                                ElseIf sCustomerStillInactive.ToUpper = "FALSE" Then
                                                    sCustomerStillInactive = "0"
                                                Else
                                                    sCustomerStillInactive = "1"
                                                End If

                                                sAmount = Syvoza_ExtractFieldInfo(aAdditionalCustomer(iCount), "Remaining_Amount").Replace(".", ",")
                                                sMatchID = Syvoza_ExtractFieldInfo(aAdditionalCustomer(iCount), "Document_No")
                                                bSaveRecord = True
                                                If bSaveRecord Then
                                                    sXMLString = sXMLString & "<Result>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_CustomerNo>" & sCustomerNo & "</BBRET_CustomerNo>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_Name>" & sName & "</BBRET_Name>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_Address>" & sAddress & "</BBRET_Address>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_Zip>" & sZip & "</BBRET_Zip>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_City>" & sCity & "</BBRET_City>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_InvoiceNo>" & sInvoiceNo & "</BBRET_InvoiceNo>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_Currency>" & sCurrency & "</BBRET_Currency>" & vbCrLf
                                                    sXMLString = sXMLString & "    <DueDate>" & sDueDate & "</DueDate>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_Amount>" & vb_Utils.ConvertToAmount(sAmount, "", ",", True, False) & "</BBRET_Amount>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_MatchID>" & sMatchID & "</BBRET_MatchID>" & vbCrLf
                                                    sXMLString = sXMLString & "    <BBRET_Filter>" & sCustomerStillInactive & "</BBRET_Filter>" & vbCrLf
                                                    sXMLString = sXMLString & "</Result>" & vbCrLf
                                                End If
                                            Next
                                        End If
                                    Next

                                    ' The closing tag is added only if at least one customer was
                                    ' found. A customer that was found but has no entries still
                                    ' yields a document with an empty Returns element.
                                    If lLoopUpperBound > -1 Then
                                        sXMLString = sXMLString & "</Returns>"
                                    End If
                                End If
                            End If

                            ' Only the last response received is shown, which is not necessarily
                            ' the one the XML was built from.
                            If bShowResult Then MsgBox("sResult: " & sData)
                            If bDebug Then MsgBox("sResult: " & sData)

                            ' This restores the LOCAL_Bank_Account record count that was hidden
                            ' earlier, so its one-result XML passes the load check below.
                            If sXMLDefinition = "LOCAL_Bank_Account" Then
                                lLoopUpperBound = nCounter
                            End If

                            ' XML is loaded only when something was found. Otherwise sXMLString
                            ' may be empty, and readerWCF keeps no rows.
                            If lLoopUpperBound > -1 Then

                                If bDebug Then MsgBox("We will run LoadFromXMLString")

                                ' The XPath selects each Result element under Returns, so every
                                ' Result written above becomes one record in the reader.
                                readerWCF.LoadFromXMLString(sXMLString, "/ISO:Returns/ISO:Result")

                                If bDebug Then MsgBox("LoadFromXMLString succesfully run")

                            End If

                            ' The row flags are set only when the reader actually holds records.
                            ' Read position flags start at False for a new result.
                            If readerWCF.RecordCount() > 0 Then
                                bReader_HasRows = True
                                bFirstRecordRead = False
                                bLastRecordRead = False
                            End If
                            WebRequest.GetSystemWebProxy()

                            If bDebug Then MsgBox("GetSystemWebProxy succesfully run")

                        End If

                End Select

            If bDebug Then MsgBox("We are finished in RunWCF_Syvoza.")

        Catch ex As Exception
            If bDebug Then MsgBox("Entered the errorhandling")
            If bDebug Then
                If Not IsNothing(ex.InnerException) Then
                    If Not vb_Utils.EmptyString(ex.InnerException.Message) Then
                        MsgBox("Innerexception.Message = " & ex.InnerException.Message)
                    Else
                        MsgBox("Innerexception.Message is nothing!")
                    End If
                    MsgBox("InnerException = " & ex.InnerException.ToString)
                End If

            End If
            ' Any failure is rethrown as a new exception whose message holds the original message,
            ' the XML built so far and, when one was set, the last URL. The original exception's
            ' inner exception, not the original exception itself, is passed on as the inner
            ' exception.
            If Not vb_Utils.EmptyString(sURL) Then
                Throw New Exception("Message: " & ex.Message & vbCrLf & "sXMLString: " & sXMLString & vbCrLf & vbCrLf & "URL: " & sURL, ex.InnerException)
            Else
                Throw New Exception("Message: " & ex.Message & vbCrLf & "sXMLString: " & sXMLString, ex.InnerException)
            End If

        End Try

    End Function

End Class
