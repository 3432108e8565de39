' Declares the data-access enumerations, a WebClient that reuses authenticated HTTP connections,
' and text-scanning parsers for OData-style responses; Option Compare Text makes the InStr
' searches and = comparisons here case-insensitive, but String.IndexOf calls stay case-sensitive.
' The ParseManually functions split a response into one string per record, and callers then pass
' each string with a field name to the matching ExtractFieldInfo function. All of this compiles
' only when CREDITOR is not defined.
Option Compare Text
#If Not CREDITOR Then
Imports valdeNia.BabelFiles

Partial Public Class DAL
    Inherits Object
#Region "Developer declarations"
    ' Declarations needed during development
#End Region

#Region "Enumerations"
    Public Enum ProviderType
        OleDb 'Jet.OLEDB.4.0,0
        Odbc 'ADO with ODBC
        OracleClient
        SqlClient
        SqlServerCe_3_5
        WCF
    End Enum
    Public Enum DatabaseType
        BBDB
        ERPDB
        ArchiveDB
    End Enum
    Public Enum MatchingType
        Not_Specified
        Automatic
        Manual
        After
        Validation
    End Enum
#End Region

#Region "Classes"
    ''' <summary>
    ''' WebClient whose HTTP requests keep their connection open and may share an authenticated
    ''' connection, so a connection-based login such as NTLM is not negotiated again on every call.
    ''' </summary>
    Public Class NtlmWebClient
        Inherits System.Net.WebClient
        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim request As System.Net.WebRequest = MyBase.GetWebRequest(uri)
            ' Requests for other schemes are returned unchanged.
            If TypeOf request Is System.Net.HttpWebRequest Then
                Dim httpRequest As System.Net.HttpWebRequest = DirectCast(request, System.Net.HttpWebRequest)
                httpRequest.UnsafeAuthenticatedConnectionSharing = True
                httpRequest.KeepAlive = True
            End If
            Return request
        End Function
    End Class
#End Region

#Region "Private declarations and functions for BabelFiles, AccessCls and LibraryCls"
    Friend Function Pelbevia_ParseManuallyKundeNavn(ByVal sResult As String) As String()
        Dim aReturnValue() As String
        Dim sRetString As String = sResult
        Dim sTempResult As String = ""
        Dim s As Object = Chr(34)
        Dim iCounter As Integer = -1

        If sRetString.IndexOf("{" & s & "@odata.etag" & s & ":", constBBRET_Address2) > 1 Then

            'First cut everyting from the start of recordstring until the first "{"
            sRetString = Mid(sRetString, sRetString.IndexOf("{" & s & "@odata.etag" & s & ":") + 1)

            Do
                ' Searching from index 20 passes over the marker at the start of the remainder, so
                ' a hit means another record follows; with none, the whole remainder is the last
                ' record.
                If sRetString.IndexOf("@odata.etag", 20) < 1 Then
                    sTempResult = sRetString  'Get remaining results from string
                    sRetString = ""
                Else
                    ' IndexOf is 0-based and Mid is 1-based: a marker at index 150 makes Left keep
                    ' the 150 characters before it, and Mid(..., 151) starts the remainder at its
                    ' "{".
                    sTempResult = Left(sRetString, sRetString.IndexOf("{" & s & "@odata.etag" & s & ":", constBBRET_Address2))
                    sRetString = Mid(sRetString, sRetString.IndexOf("{" & s & "@odata.etag" & s & ":", constBBRET_Address2) + 1)
                End If

                iCounter = iCounter + 1
                ' The array grows by one element per record, keeping earlier ones.
                If aReturnValue Is Nothing Then
                    ReDim aReturnValue(0)
                Else
                    ReDim Preserve aReturnValue(iCounter)
                End If
                aReturnValue(iCounter) = sTempResult 'Add string to array

                If sRetString = "" Then 'Finished when the last record is added
                    Exit Do
                End If
            Loop
        End If
        Return aReturnValue

    End Function
    ''' <summary>
    ''' Uses the same splitting as Pelbevia_ParseManuallyKundeNavn, but the result holds at most one
    ''' element, the final record; it is Nothing when no marker is found.
    ''' </summary>
    Friend Function Pelbevia_ParseManuallyCurrency(ByVal sResult As String) As String()
        Dim aReturnValue() As String
        Dim sRetString As String = sResult
        Dim sTempResult As String = ""
        Dim s As Object = Chr(34)
        Dim iCounter As Integer = -1

        If sRetString.IndexOf("{" & s & "@odata.etag" & s & ":", constBBRET_Address2) > 1 Then
            'First cut everyting from the start of recordstring until the first "{"
            sRetString = Mid(sRetString, sRetString.IndexOf("{" & s & "@odata.etag" & s & ":") + 1)

            Do
                If sRetString.IndexOf("@odata.etag", 20) < 1 Then
                    sTempResult = sRetString  'Get remaining results from string
                    iCounter = iCounter + 1
                    If aReturnValue Is Nothing Then
                        ReDim aReturnValue(0)
                    Else
                        ReDim Preserve aReturnValue(iCounter)
                    End If
                    aReturnValue(iCounter) = sTempResult 'Add string to array

                    Exit Do
                Else
                    sTempResult = Left(sRetString, sRetString.IndexOf("{" & s & "@odata.etag" & s & ":", constBBRET_Address2))
                    sRetString = Mid(sRetString, sRetString.IndexOf("{" & s & "@odata.etag" & s & ":", constBBRET_Address2) + 1)
                    ' Only the last record (the newest rate) is kept: the caller reads that one.
                End If
            Loop

        End If

        Return aReturnValue
    End Function
    ''' <summary>
    ''' Returns the value after "name": up to the next comma. For example,
    ''' ..."Code":"EUR","Rate":9.5} with Code skips Code": and drops the quotes, giving
    ''' EUR,Rate:9.5}, so EUR is returned; with Rate, 9.5}, becomes 9.5 once the brace is removed.
    ''' </summary>
    Friend Function Pelbevia_ExtractFieldInfo(ByVal sRecord As String, ByVal sFieldName As String) As String
        Dim sFieldValue As String = ""
        'Make sure a comma exists in the end of sRecord
        sFieldValue = sRecord.Substring(sRecord.IndexOf(sFieldName & Chr(34)) + sFieldName.Length + 2).Replace(Chr(34), "") & ","
        Return Left$(sFieldValue, sFieldValue.IndexOf(",")).Replace("}", "").Replace(",", "").Replace("]", "")
    End Function
    ''' <summary>
    ''' Walks a "Customers" response, customer by customer, and returns one string per invoice that
    ''' carries that customer's number, name and address; Nothing is returned when the customer list
    ''' cannot be found.
    ''' </summary>
    Friend Function Galvifen_ParseManually(ByVal sResult As String) As String()
        Dim aReturnValue() As String
        Dim sRetString As String = sResult
        Dim sTempResult As String = ""
        Dim s As Object = Chr(34)
        Dim iCounter As Integer = -1
        Dim sCustNo As String = ""
        Dim sCustName As String = ""
        Dim sCustAddress As String = ""
        Dim bError As Boolean = False

        'Get CustNo, CustName and Address
        sRetString = sResult
        If (sRetString.IndexOf("Customers" & s & ":", 2) > 1 And InStr(sRetString, "[{" & s & "ID" & s) > 0) Then
            'First cut everyting from the start of recordstring until the first "{"
            sRetString = Mid(sRetString, InStr(sRetString, "[{" & s & "ID" & s))
        Else
            bError = True
        End If
        If bError = False Then
            Do
                'Example 1:
                '"Customers":[[{"ID":"...","LegacyID":"...","Name":"...","Address":"...","PostCode":"...","City":"...","Country":"..", ... ,"AccountsPayableID":"..."},
                '"Invoices":[{"Date":"2015-10-20T00:00:00+00:00","DueDate":"2015-10-20T00:00:00+00:00","Amount":69800.00,"AmountRemaining":69800.00}]},
                If InStr(sRetString, "LegacyID") > 10 Then
                    ' The offsets skip the label with its quotes and colon (ID":" is 5 characters,
                    ' Name":" 7, Address":" 10). For ID":"123","LegacyID", Mid starts at 123", the
                    ' comma is at position 5, and Left(…, 3) gives 123.
                    sCustNo = Mid(sRetString, InStr(sRetString, "ID") + 5)
                    sCustNo = "" & Left(sCustNo, InStr(sCustNo, ",") - 2)
                    sCustName = Mid(sRetString, InStr(sRetString, "Name") + 7)
                    sCustName = "" & Left(sCustName, InStr(sCustName, ",") - 2)
                    sCustAddress = Mid(sRetString, InStr(sRetString, "Address") + 10)
                    sCustAddress = "" & Left(sCustAddress, InStr(sCustAddress, ",") - 1)
                    ' Dropping 9 characters moves past the current customer's opening, and the
                    ' following Mid starts at the quote before Invoices, because that index is
                    ' 0-based.
                    sRetString = Mid(sRetString, 10)
                    sRetString = Mid(sRetString, sRetString.IndexOf("Invoices" & s & ":"))
                End If

                ' An empty invoice list jumps ahead to the next customer's ID, or ends the parse
                ' when no further customer is present.
                If InStr(Left$(sRetString, 25), "[]") > 0 Then
                    'Empty invoice
                    If InStr(sRetString, "LegacyID") > 10 Then
                        sRetString = Mid(sRetString, InStr(sRetString, "ID"))
                    Else
                        sRetString = ""
                    End If
                Else

                    'Showing no invoment row, AmountRemaining is optional
                    '{"Date":"2014-08-07T00:00:00+00:00","DueDate":"2014-08-07T00:00:00+00:00","Amount":-27311.00}]},

                    Do
                        'Hvor langt er hver post?
                        If InStr(Mid(sRetString, 20, constBBRET_Dim2), "Date") < 1 Then
                            ' With no later Date inside the checked window, the rest of the string
                            ' is taken as the last invoice.
                            sTempResult = sRetString  'Get remaining results from string
                        Else
                            'End the record in next }
                            sTempResult = Mid(sRetString, InStr(sRetString, "{" & s & "Date" & s & ":"))
                            sTempResult = Left(sTempResult, InStr(sTempResult, "}"))
                            sRetString = Replace(sRetString, sTempResult, "")

                        End If

                        iCounter = iCounter + 1
                        If aReturnValue Is Nothing Then
                            ReDim aReturnValue(0)
                        Else
                            ReDim Preserve aReturnValue(iCounter)
                        End If
                        ' The customer number, name and address go in front of every invoice, so
                        ' Galvifen_ExtractFieldInfo can read them from the same record.
                        aReturnValue(iCounter) = "CustomerNo:" & "" & sCustNo & ", " & "CustomerName:" & "" & sCustName & ", " & "Address:" & "" & sCustAddress & ", " & sTempResult 'Add string to array
                        ' The inner loop stays on the same customer while another "Date": follows
                        ' within 40 characters; the outer loop stops once no "Date": remains at
                        ' all.
                        If InStr(Left$(sRetString, 40), "Date" & s & ":") < 1 Then
                            Exit Do
                        End If
                    Loop
                End If
                If InStr(sRetString, "Date" & s & ":") < 1 Then
                    Exit Do
                End If
            Loop
        End If
        Return aReturnValue

    End Function
    ''' <summary>
    ''' Skips one character after the name, then removes quotes and colons, so it reads both the
    ''' CustomerNo: prefixes and JSON fields. For example, "Amount":69800.00, gives 69800.00, but a
    ''' Date value loses the colons in its time, as in 2015-10-20T000000+0000.
    ''' </summary>
    Friend Function Galvifen_ExtractFieldInfo(ByVal sRecord As String, ByVal sFieldName As String) As String
        Dim sFieldValue As String = ""
        'Make sure a comma exists in the end of sRecord
        sFieldValue = sRecord.Substring(sRecord.IndexOf(sFieldName) + sFieldName.Length + 1).Replace(Chr(34), "").Replace(":", "") & ","
        Return Left$(sFieldValue, sFieldValue.IndexOf(",")).Replace("}", "").Replace(",", "").Replace("]", "")
    End Function
    Friend Function RunWCF_XLedgerDEMO(ByVal sNameOfRule As String, ByVal sWCF As String) As Boolean

    End Function
    ''' <summary>
    ''' Removes only "&amp;"; an empty string returns "", and Nothing falls through, so the function
    ''' returns Nothing.
    ''' </summary>
    Friend Function RemoveIllegalXMLCharacters(ByVal sInString As String) As String
        If Not sInString Is Nothing Then
            If sInString.Length > 0 Then
                Return sInString.Replace("&", "")
            Else
                Return ""
            End If
        End If
    End Function
    ''' <summary>
    ''' The address of the ERP's service: the Url= part of the ERP connection string, where the
    ''' profile gives one (up to the next ";"), else sAddress, the service's own address.
    ''' </summary>
    Friend Function ERPServiceURL(ByVal sAddress As String) As String
        ' The Text comparison also matches url=; the +4 skips those four characters, so
        ' ...;Url=abc;User=x gives abc.
        Dim iPos As Integer = InStr(sERPConnectionString, "Url=", CompareMethod.Text)
        If iPos = 0 Then Return sAddress
        Dim sURL As String = Mid$(sERPConnectionString, iPos + 4)
        If InStr(sURL, ";") > 0 Then sURL = Left$(sURL, InStr(sURL, ";") - 1)
        Return sURL
    End Function
#End Region
End Class
#End If
