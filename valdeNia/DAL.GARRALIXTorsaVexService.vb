' Runs customer lookups against a remote REST service and loads the answers into a ReaderWCF as
' XML. RunWCF_GARRALIXTorsaVex splits its comma-delimited request and calls one of the GARRALIX_
' request methods. Each request method posts a method name, field and value through
' GARRALIX_PostHttpClient and parses the reply into an array of field/value strings. Single values
' are then pulled out with ZENRITEC_ExtractFieldInfo and written into a Returns/Result document
' that the reader loads. Option Compare Text makes every string comparison here case-insensitive,
' including the Select Case on request and field names.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Collections.Generic
Imports System.Xml
Imports System.Windows.Forms
Imports System.Collections

Imports System.Data.Common

Partial Public Class DAL


#Region "GARRALIX"
    ''' <summary>
    ''' Builds and loads the result XML for one request. sWCF holds up to five comma-separated
    ''' parts: request type, field name, field value, import account and an optional "debug" flag.
    ''' For example, "CremulSokBetaler,BBRET_CustomerNo,1234" runs a payer search on customer number
    ''' 1234.
    ''' </summary>
    Friend Function RunWCF_GARRALIXTorsaVex(ByVal sNameOfRule As String, ByVal sWCF As String, sCompanyName As String) As Boolean
        Dim sReturnString As String = ""
        Dim sVTF As String
        Dim sCriteria As String
        Dim sResult As String = ""
        Dim sDate As String = ""

        sVTF = ""
        sCriteria = ""

        'Defaulter disse to til ok, må fylles ut senere om metoden under krever det.
        Dim bFill As Boolean = True
        Dim bLastMatch As Boolean = True

        Dim sField As String = ""
        Dim sCustomerNo As String = ""
        Dim sAmount As String = ""
        Dim sCustomerName As String = ""
        Dim sCustomerAdr1 As String = ""
        Dim sCustomerAdr2 As String = ""
        Dim sCustomerAdr3 As String = ""
        Dim sCustomerDt As String = ""
        Dim sCustomerFlags As String = ""
        Dim sMatchCode As String = ""
        Dim sCustomerCity As String = ""
        Dim sCustomerZip As String = ""

        Dim aCustomerNo() As String = Nothing
        Dim aField() As String = Nothing
        Dim aResult() As String = Nothing
        Dim sImportAccount As String = ""

        Dim bFirstRecord As Boolean = True
        Dim i As Integer = 0, iRecordCount As Long = 0, iFieldNo As Long = 0
        Dim bDebug As Boolean = False


        Try
            sVTF = vb_Utils.xDelim(sWCF, ",", 1, """")
            sCriteria = vb_Utils.xDelim(sWCF, ",", 2, """")
            sField = vb_Utils.xDelim(sWCF, ",", 3, """")
            sImportAccount = vb_Utils.xDelim(sWCF, ",", 4, "")
            ' Because of Option Compare Text, "DEBUG" or "Debug" also turns the flag on.
            If vb_Utils.xDelim(sWCF, ",", 5, """") = "debug" Then
                bDebug = True
            End If

            'Sjekker om BBRET_Belop skal være med i feltmatchingen
            If sCriteria = "BBRET_Belop" Then
                If Not vb_Utils.EmptyString(sImportAccount) Then
                    sField = sField & "," & sImportAccount
                End If
            End If

            ' A new reader is created on every call, so the records of an earlier run are not
            ' carried over.
            readerWCF = New ReaderWCF
            readerWCF.NameOfCompany = sCompanyName

            Select Case sVTF

                Case "CremulKidKonto"
                    ' The arguments go in as (criteria, field), and the callee declares them as
                    ' (sField, sCriteria). Inside the callee, sField is therefore the field name
                    ' and sCriteria the value to search for. The same holds for the payer and bank
                    ' account calls below.
                    aField = GARRALIX_CremulKidKonto(sCriteria, sField)

                    sReturnString = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf
                    sReturnString = sReturnString & "<Returns>" & vbCrLf
                    If Not aField Is Nothing Then
                        ' The outer loop repeats a full pass over aField. The record cap is tested
                        ' only after each complete pass, so the count can go past 30 before the
                        ' loop stops.
                        For i = 0 To aField.GetUpperBound(0)
                            If Not aField Is Nothing Then
                                For iFieldNo = 0 To aField.GetUpperBound(0)
                                    iRecordCount = iRecordCount + 1

                                    sCustomerNo = ZENRITEC_ExtractFieldInfo(aField(iFieldNo), "BBRET_CustomerNo")
                                    sMatchCode = "NOK"
                                    ' Only name and address pass through
                                    ' RemoveIllegalXMLCharacters. Customer number, city and zip
                                    ' are written into the XML exactly as returned.
                                    sCustomerName = RemoveIllegalXMLCharacters(ZENRITEC_ExtractFieldInfo(aField(iFieldNo), "BBRET_Name"))
                                    sCustomerAdr1 = RemoveIllegalXMLCharacters(ZENRITEC_ExtractFieldInfo(aField(iFieldNo), "BBRET_Adr2"))
                                    sCustomerCity = ZENRITEC_ExtractFieldInfo(aField(iFieldNo), "BBRET_City")
                                    sCustomerZip = ZENRITEC_ExtractFieldInfo(aField(iFieldNo), "BBRET_Zip")

                                    bLastMatch = True

                                    If bLastMatch Then
                                        sReturnString = sReturnString & "<Result>" & vbCrLf
                                        sReturnString = sReturnString & "    <BBRET_CustomerNo>" & sCustomerNo & "</BBRET_CustomerNo>" & vbCrLf
                                        sReturnString = sReturnString & "    <BBRET_Name>" & sCustomerName & "</BBRET_Name>" & vbCrLf
                                        sReturnString = sReturnString & "    <BBRET_Adr2>" & sCustomerAdr1 & "</BBRET_Adr2>" & vbCrLf
                                        sReturnString = sReturnString & "    <BBRET_Zip>" & sCustomerZip & "</BBRET_Zip>" & vbCrLf
                                        sReturnString = sReturnString & "    <BBRET_City>" & sCustomerCity & "</BBRET_City>" & vbCrLf
                                        sReturnString = sReturnString & "</Result>" & vbCrLf
                                    End If
                                Next
                            End If
                            If iRecordCount > 30 Then
                                Exit For
                            End If
                        Next
                    End If
                    sReturnString = sReturnString & "</Returns>"

                Case "CremulSokBetaler", "CremulSokBankkonto"
                    If sVTF = "CremulSokBetaler" Then
                        ' A payer search with an empty value, or with one made only of the
                        ' characters # ( ) 4 { }, skips the service call. For example, "(#4)"
                        ' strips down to "" and yields a Returns element with no Result children.
                        If sField = "" Or Len(sField.Replace("#", "").Replace("(", "").Replace(")", "").Replace("4", "").Replace("{", "").Replace("}", "")) = 0 Then
                            aCustomerNo = Nothing
                        Else
                            aCustomerNo = GARRALIX_CremulSokBetaler(sCriteria, sField)
                        End If
                    Else
                        aCustomerNo = GARRALIX_CremulSokBankkonto(sCriteria, sField)
                    End If

                    sReturnString = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf
                    sReturnString = sReturnString & "<Returns>" & vbCrLf

                    If Not aCustomerNo Is Nothing Then
                        For i = 0 To aCustomerNo.GetUpperBound(0)
                            ' For bank account hits, each customer number is searched again with
                            ' the payer search to fetch address, city and zip from its first
                            ' result. sCriteria and sField are overwritten here, so after the
                            ' first pass they no longer hold the request values.
                            sCriteria = "BBRET_CustomerNo"
                            sField = ZENRITEC_ExtractFieldInfo(aCustomerNo(i), "BBRET_CustomerNo")
                            If sVTF = "CremulSokBankkonto" Then
                                aResult = GARRALIX_CremulSokBetaler(sCriteria, sField)
                            End If

                            sCustomerNo = ZENRITEC_ExtractFieldInfo(aCustomerNo(i), "BBRET_CustomerNo")
                            sMatchCode = "NOK"

                            sCustomerName = RemoveIllegalXMLCharacters(ZENRITEC_ExtractFieldInfo(aCustomerNo(i), "BBRET_Name"))
                            If sVTF = "CremulSokBankkonto" Then
                                ' The name still comes from the bank account reply, but the
                                ' address fields come from aResult. If the payer search returns
                                ' Nothing or an empty array, aResult(0) throws, and the Catch
                                ' rethrows it as error 11151.
                                sCustomerAdr1 = RemoveIllegalXMLCharacters(ZENRITEC_ExtractFieldInfo(aResult(0), "BBRET_Adr2"))
                                sCustomerCity = ZENRITEC_ExtractFieldInfo(aResult(0), "BBRET_City")
                                sCustomerZip = ZENRITEC_ExtractFieldInfo(aResult(0), "BBRET_Zip")
                            Else
                                sCustomerAdr1 = RemoveIllegalXMLCharacters(ZENRITEC_ExtractFieldInfo(aCustomerNo(i), "BBRET_Adr2"))
                                sCustomerCity = ZENRITEC_ExtractFieldInfo(aCustomerNo(i), "BBRET_City")
                                sCustomerZip = ZENRITEC_ExtractFieldInfo(aCustomerNo(i), "BBRET_Zip")
                            End If


                            bLastMatch = True

                            If bLastMatch Then
                                sReturnString = sReturnString & "<Result>" & vbCrLf
                                ' In this branch every Result carries an amount of 0 and a match
                                ' id of 00000.
                                sReturnString = sReturnString & "    <BBRET_Amount>" & "0" & "</BBRET_Amount>" & vbCrLf

                                sReturnString = sReturnString & "    <BBRET_CustomerNo>" & sCustomerNo & "</BBRET_CustomerNo>" & vbCrLf
                                sReturnString = sReturnString & "    <BBRET_Name>" & sCustomerName & "</BBRET_Name>" & vbCrLf
                                sReturnString = sReturnString & "    <BBRET_Adr2>" & sCustomerAdr1 & "</BBRET_Adr2>" & vbCrLf
                                sReturnString = sReturnString & "    <BBRET_Zip>" & sCustomerZip & "</BBRET_Zip>" & vbCrLf
                                sReturnString = sReturnString & "    <BBRET_City>" & sCustomerCity & "</BBRET_City>" & vbCrLf
                                sReturnString = sReturnString & "    <BBRET_MatchID>" & "00000" & "</BBRET_MatchID>" & vbCrLf
                                sReturnString = sReturnString & "</Result>" & vbCrLf
                            End If
                            If iRecordCount > 50 Then
                                Exit For
                            End If
                        Next
                    End If
                    sReturnString = sReturnString & "</Returns>"

            End Select

            ' Loading runs for every request type. If sVTF matches neither case, sReturnString is
            ' still empty at this point.
            readerWCF.LoadXMLDefintions("TorsaVexTotal")

            readerWCF.LoadFromXMLString(sReturnString, "/ISO:Returns/ISO:Result")

            ' The read-state flags change only when at least one record was loaded. With zero
            ' records they keep their earlier values.
            If readerWCF.RecordCount > 0 Then
                bReader_HasRows = True
                bFirstRecordRead = False
                bLastRecordRead = False
            End If

            Net.WebRequest.GetSystemWebProxy()

        Catch ex As Exception
            ' The raised error carries the XML built up to the failure, which shows how far record
            ' building got.
            Err.Raise(11151, "DAL.RunWCF_GARRALIX", "Message: " & ex.Message & vbCrLf & "sXMLString: " & sReturnString)
        End Try

    End Function


#End Region

#Region "GARRALIX - Webservices Torsavex"
    ''' <summary>
    ''' The payer search posts to the CremulSokBetaler endpoint. sVTF stays empty, so nothing is added
    ''' to the URL. The reply is parsed by GARRALIX_ParseManually into field/value strings.
    ''' </summary>
    Friend Function GARRALIX_CremulSokBetaler(ByVal sField As String, ByVal sCriteria As String) As String()
        Dim sVTF As String = ""
        Dim sUrl As String
        Dim sResult As String = ""
        Dim aField() As String = Nothing
        Dim oValues As Object = New Collections.Generic.Dictionary(Of String, String)


        sUrl = ERPServiceURL("https://ws.service.example/Rest/CremulSokBetaler") & sVTF

        If bDebug Then MsgBox("url: " & sUrl)

        sResult = ""
        ' Credentials come from the class fields sERPUID and sERPPWD. The service method name is
        ' passed as the second argument, not as part of the URL.
        sResult = GARRALIX_PostHttpClient(sUrl, "CremulSokBetaler", sField, sCriteria, sERPUID, sERPPWD)

        If bDebug Then MsgBox("sResult: " & sResult)

        aField = GARRALIX_ParseManually(sResult)

        'Return a string array with fieldnames and values
        Return aField
    End Function
    ''' <summary>
    ''' The bank account search posts to the same URL as the payer search under the method name
    ''' CremulSokBankkonto. Its reply is parsed by GARRALIX_ParseManuallyKonto.
    ''' </summary>
    Friend Function GARRALIX_CremulSokBankkonto(ByVal sField As String, ByVal sCriteria As String) As String()
        Dim sVTF As String = ""
        Dim sUrl As String
        Dim sResult As String = ""
        Dim aField() As String = Nothing
        Dim oValues As Object = New Collections.Generic.Dictionary(Of String, String)


        Select Case sField
            Case "BBRET_Bankkonto"
        End Select
        sUrl = ERPServiceURL("https://ws.service.example/Rest/CremulSokBetaler") & sVTF

        If bDebug Then MsgBox("url: " & sUrl)

        sResult = ""
        ' The method name sent here is what tells the service this is a bank account search and
        ' not a payer search.
        sResult = GARRALIX_PostHttpClient(sUrl, "CremulSokBankkonto", sField, sCriteria, sERPUID, sERPPWD)

        If bDebug Then MsgBox("sResult: " & sResult)

        aField = GARRALIX_ParseManuallyKonto(sResult)

        'Return a string array with fieldnames and values
        Return aField
    End Function
    ''' <summary>
    ''' Sends a lookup to the CremulKidKonto endpoint and parses the reply with
    ''' GARRALIX_ParseManually. sField is the field name and sCriteria the search value. Of the
    ''' listed field names, only BBRET_Belop changes the value before sending; the other cases leave
    ''' it as given.
    ''' </summary>
    Friend Function GARRALIX_CremulKidKonto(ByVal sField As String, ByVal sCriteria As String) As String()
        Dim sVTF As String = ""
        Dim sUrl As String
        Dim sResult As String = ""
        Dim aField() As String = Nothing
        Dim oValues As Object = New Collections.Generic.Dictionary(Of String, String)


        Select Case sField
            Case "BBRET_CustomerNo"
            Case "BBRET_Name"
            Case "BBRET_Bankkonto"
            Case "BBRET_Belop"
                'Sjekke om vi har med totalbeløp og restbeløp i feltspesifikasjonen. Første deles på siste
                If InStr(sCriteria, "/") > 0 Then
                    sCriteria = (CDbl(vb_Utils.xDelim(sCriteria, "/", 1)) / CDbl(vb_Utils.xDelim(sCriteria, "/", 2))).ToString
                End If
            Case "BBRET_RestBelop"
        End Select

        ' Unlike the payer and bank account searches, nothing is appended to this URL.
        sUrl = ERPServiceURL("https://ws.service.example/Rest/CremulKidKonto")

        If bDebug Then MsgBox("url: " & sUrl)

        sResult = ""
        sResult = GARRALIX_PostHttpClient(sUrl, "CremulKidKonto", sField, sCriteria, sERPUID, sERPPWD)

        If bDebug Then MsgBox("sResult: " & sResult)

        aField = GARRALIX_ParseManually(sResult)

        'Return a string array with fieldnames and values
        Return aField
    End Function

    ''' <summary>
    ''' Posts the method name CremulSokKampanje to the CremulKidKonto URL and parses the reply the
    ''' same way as the KID lookup. The field value is sent unchanged.
    ''' </summary>
    Friend Function GARRALIX_CremulSokKampanje(ByVal sField As String, ByVal sCriteria As String) As String()
        Dim sVTF As String = ""
        Dim sUrl As String
        Dim sResult As String = ""
        Dim aField() As String = Nothing


        sUrl = ERPServiceURL("https://ws.service.example/Rest/CremulKidKonto")


        If bDebug Then MsgBox("url: " & sUrl)

        sResult = ""
        sResult = GARRALIX_PostHttpClient(sUrl, "CremulSokKampanje", sField, sCriteria, sERPUID, sERPPWD)

        If bDebug Then MsgBox("sResult: " & sResult)

        aField = GARRALIX_ParseManually(sResult)

        'Return a string array with fieldnames and values
        Return aField
    End Function

#End Region

End Class
