Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Linq
Imports valdeNia.DataLayer

Imports System.Data.SqlClient 'added to be able to send data as xml to a stored procedure
Imports System.Math
Imports System.Reflection.Emit
Imports System.Xml
Imports DidiSoft.Pgp
Partial Module bb_utils

    ''' <summary>
    ''' SEK, EUR and USD look for an account in that same currency, and any other currency looks for
    ''' a GBP account. Returns "" when no account matches. sBranchNo and eBank_BranchType may be
    ''' changed for the caller.
    ''' </summary>
    Public Function TreatLormemexAutomotive(ByVal oProfile As valdeNia.Profile, ByRef sCurrency As String, ByRef sBranchNo As String, ByRef eBank_BranchType As valdeNia.BabelFiles.BankBranchType) As String
        Dim sAcctNo As String = ""
        Dim oAccount As valdeNia.Account
        Dim oClient As valdeNia.Client
        Dim oFilesetup As valdeNia.FileSetup
        Dim bFound As Boolean

        bFound = False

        For Each oFilesetup In oProfile.FileSetups
            For Each oClient In oFilesetup.Clients
                For Each oAccount In oClient.Accounts
                    If sCurrency = "SEK" Or sCurrency = "EUR" Or sCurrency = "USD" Then
                        ' SEK/EUR/USD; Try to match currency
                        ' If not match; match GBP
                        ' if no match GBP, then use the original
                        If oAccount.CurrencyCode = sCurrency Then
                            sAcctNo = oAccount.Account
                            bFound = True
                            Exit For
                        End If
                    Else
                        ' GBP; Try to match GBP
                        ' if no match GBP, then use the original
                        If oAccount.CurrencyCode = "GBP" Then
                            sAcctNo = oAccount.Account
                            bFound = True
                            Exit For
                        End If
                    End If
                Next oAccount
                If bFound Then
                    Exit For
                End If
            Next oClient
            If bFound Then
                Exit For
            End If

        Next oFilesetup

        ' "//SC123456" becomes "123456" and the branch type is set to SPKopen. Other branch
        ' numbers and types are left as given.
        If Left$(sBranchNo, 4) = "//SC" Then
            ' if SCAN => change to sortcode
            sBranchNo = Mid$(sBranchNo, 5)
            eBank_BranchType = valdeNia.BabelFiles.BankBranchType.SPKopen 'Used both Bank/Branchtype
        End If

        TreatLormemexAutomotive = sAcctNo

    End Function
    ''' <summary>
    ''' Equal sums give equal references. nMsgIDVariable is added to the sum, so the same file can
    ''' yield different references.
    ''' </summary>
    Public Function CreateMessageReference(ByRef oBabelFile As valdeNia.BabelFile, Optional ByVal nMsgIDVariable As Double = 0) As String
        ' Create a messageidentification, by using unique values for this file and payment
        ' Sum of Monamount in filehead, sum of all dates and sum of all BBAN (last 10 significant numbers)

        Dim dMsgIDMON_Invoice As Double = 0
        Dim dMsgIDBatchDate_Payment As Double = 0
        Dim dMsgIDPaymentE_Account As Double = 0
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim sTmp As String

        dMsgIDMON_Invoice = dMsgIDMON_Invoice + oBabelFile.MON_InvoiceAmount

        For Each oBatch In oBabelFile.Batches
            For Each oPayment In oBatch.Payments
                ' Val reads the leading digits of the date text, and an empty date adds 0.
                dMsgIDBatchDate_Payment = dMsgIDBatchDate_Payment + Val(oPayment.DATE_Payment)
                ' XNET 16.12.2010
                ' Could also be letters/IBAN in EAccount. Only add positive values if 10 last digits only are numeric
                sTmp = RemoveCharacters(UCase(Trim(oPayment.E_Account)), "ABCDEFGHIJKLMNOPQRSTUVWXYZ", False)
                If vbIsNumeric(sTmp, "0123456789") Then
                    ' Right caps each account's share at its last 10 digits, and a shorter account
                    ' is taken whole.
                    dMsgIDPaymentE_Account = dMsgIDPaymentE_Account + Val(Right(sTmp, 10))
                End If

            Next oPayment
        Next oBatch

        ' Str puts a leading space before positive numbers, hence the Trim. Example: an invoice
        ' total of 250, date values summing to 7 and accounts summing to 1234567890 give
        ' "PELNOVIK1234568147". Right keeps the last 35 characters, so the 9-character prefix is
        ' cut only once the number text passes 26 characters.
        CreateMessageReference = Right("PELNOVIK" & Trim(Str(dMsgIDMON_Invoice + dMsgIDBatchDate_Payment + dMsgIDPaymentE_Account + nMsgIDVariable)), 35)

    End Function

    ''' <summary>
    ''' Same sums as CreateMessageReference, but over every file in the collection and with no extra
    ''' variable. The result changes when any file or payment is added.
    ''' </summary>
    Public Function CreateUniqueReferenceFromBabelFiles(ByRef oBabelFiles As valdeNia.BabelFiles) As String
        ' The "Date" field is part of the reference for Danske Bank (Uniqueid : Short 22, Start 1, Lenght 35)
        ' Because these numbers areunique (for ZenmeTro at least), we can use the old MessageIdentification, made for
        ' Datafordeler batches. THis routine cloned from CreateMessageReference, but compares all files in the collection.
        Dim dMsgIDMON_Invoice As Double = 0
        Dim dMsgIDBatchDate_Payment As Double = 0
        Dim dMsgIDPaymentE_Account As Double = 0
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oBabelFile As valdeNia.BabelFile
        Dim sTmp As String

        For Each oBabelFile In oBabelFiles

            dMsgIDMON_Invoice = dMsgIDMON_Invoice + oBabelFile.MON_InvoiceAmount

            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    dMsgIDBatchDate_Payment = dMsgIDBatchDate_Payment + Val(oPayment.DATE_Payment)
                    ' XNET 16.12.2010
                    ' Could also be letters/IBAN in EAccount. Only add positive values if 10 last digits only are numeric
                    sTmp = RemoveCharacters(UCase(Trim(oPayment.E_Account)), "ABCDEFGHIJKLMNOPQRSTUVWXYZ", False)
                    If vbIsNumeric(sTmp, "0123456789") Then
                        dMsgIDPaymentE_Account = dMsgIDPaymentE_Account + Val(Right(sTmp, 10))
                    End If

                Next oPayment
            Next oBatch
        Next

        CreateUniqueReferenceFromBabelFiles = Right("PELNOVIK" & Trim(Str(dMsgIDMON_Invoice + dMsgIDBatchDate_Payment + dMsgIDPaymentE_Account)), 35)
    End Function
    ''' <summary>
    ''' Closes gaps in the bank address lines by moving later lines up, keeping their order. Only
    ''' the fields of the banks asked for are written back, and an all-empty address is written back
    ''' as it was.
    ''' </summary>
    Public Sub RearrangeBankAddress(ByRef oPayment As valdeNia.Payment, Optional ByVal bE_Bank As Boolean = True, Optional ByVal bCorr_Bank As Boolean = False)
        ' For inbetalingskort /form2 we have to rearrange addresses
        ' At this moment we only check E-Bank and Corr.Bank - other banks?? - Find out when used, and recode.
        ' Do not touch any other codes than bank
        Dim sAdr1 As String = ""
        Dim sAdr2 As String = ""
        Dim sAdr3 As String = ""
        Dim sAdr4 As String = ""
        Dim sString As String

        If bE_Bank Then
            sAdr1 = oPayment.BANK_Adr1
            sAdr2 = oPayment.BANK_Adr2
            sAdr3 = oPayment.BANK_Adr3
            ' testprint;
            sString = sAdr1 & sAdr2 & sAdr3
            ' Example: empty, B, C becomes B, C, empty.
            If Not EmptyString(sString) Then
                ' We have an ordinary address, two or three lines filled in.
                If EmptyString(sAdr1) Then
                    ' This shouldn't happen.. But:
                    If EmptyString(sAdr2) Then
                        ' do it; if both first and 2nd line empty : Place whatever we may have in the 3rd line into the first line: 
                        sAdr1 = sAdr3
                        sAdr3 = ""
                    Else
                        ' If first line empty: move 2nd line into first line, next line into second
                        sAdr1 = sAdr2
                        sAdr2 = sAdr3
                        sAdr3 = ""
                    End If
                Else
                    ' 1st line filled in;
                    If EmptyString(sAdr2) Then
                        sAdr2 = sAdr3
                        sAdr3 = ""
                    End If
                End If
            End If
            oPayment.BANK_Adr1 = sAdr1
            oPayment.BANK_Adr2 = sAdr2
            oPayment.BANK_Adr3 = sAdr3
        End If

        If bCorr_Bank Then
            sAdr1 = oPayment.BANK_NameAddressCorrBank1
            sAdr2 = oPayment.BANK_NameAddressCorrBank2
            sAdr3 = oPayment.BANK_NameAddressCorrBank3
            sAdr4 = oPayment.BANK_NameAddressCorrBank4
            sString = sAdr1 & sAdr2 & sAdr3 & sAdr4
            ' Every branch below moves the filled lines to the top in their order. Example: empty,
            ' B, empty, D becomes B, D, empty, empty.
            If Not EmptyString(sString) Then
                ' We have an ordinary address, up to four lines filled in.
                If EmptyString(sAdr1) Then
                    ' This shouldn't happen.. But:
                    If EmptyString(sAdr2) Then
                        ' Now we know that line 1 and two is empty
                        If EmptyString(sAdr3) Then
                            ' do it; if both first and 2nd and third line empty : Place whatever we may have in of Line 1 to 4
                            ' The last line;
                            sAdr1 = sAdr4
                            sAdr4 = ""
                        Else
                            ' both line one and two empty, Break up line 3 into 1 and 2
                            ' If first line empty: move 3rd line into first line
                            sAdr1 = sAdr3
                            sAdr2 = sAdr4
                            sAdr3 = ""
                            sAdr4 = ""
                        End If
                    Else
                        ' only line 1 is empty; move all 4 lines, if possible
                        sAdr1 = sAdr2
                        If EmptyString(sAdr3) Then
                            ' we only have line 1 and 2
                            ' mov line 4 to line 2
                            sAdr2 = sAdr4
                            sAdr3 = ""
                            sAdr4 = ""
                        Else
                            ' we have all 4 lines filled in.
                            sAdr2 = sAdr3
                            sAdr3 = sAdr4
                            sAdr4 = ""
                        End If
                    End If
                Else
                    ' 1st line filled in;
                    If EmptyString(sAdr2) Then
                        ' second line empty;
                        If EmptyString(sAdr3) Then
                            ' Second and third empty => shift 4 to 2
                            sAdr2 = sAdr4
                            sAdr3 = ""
                            sAdr4 = ""
                        Else
                            ' Second but not third empty;
                            sAdr2 = sAdr3
                            sAdr3 = sAdr4
                            sAdr4 = ""
                        End If
                    Else
                        ' We have all lines filled in, nothing to do, 
                        ' just check for line 4 empty;
                        If EmptyString(sAdr3) Then
                            ' shift 4 to 3 if 3 is empty
                            sAdr3 = sAdr4
                            sAdr4 = ""
                        End If
                    End If
                End If
            End If
            oPayment.BANK_NameAddressCorrBank1 = sAdr1
            oPayment.BANK_NameAddressCorrBank2 = sAdr2
            oPayment.BANK_NameAddressCorrBank3 = sAdr3
            oPayment.BANK_NameAddressCorrBank4 = sAdr4
        End If

    End Sub
    Public Function StripSpecialChars(ByVal sInString As String) As String
        ' Use this to filter out with CRLF etc if they should appear inside the text
        ' NB! The correct way is that illegal characters for the format should be
        ' removed on export (EDIFACT.Exportfile), not here. Why ? Because some formats
        ' Uses new line for special codes. Also for readability;
        If sInString Is Nothing Then
            sInString = ""
        End If
        ' Characters are removed, not replaced by a space, so text split over lines is joined: "A"
        ' CR LF "B" becomes "AB". Other control characters pass through.
        StripSpecialChars = Replace(sInString, Chr(9), "")     'TAB
        StripSpecialChars = Replace(StripSpecialChars, Chr(13), "")    'CARRIAGE RET
        StripSpecialChars = Replace(StripSpecialChars, Chr(10), "")    'LINE FEED
        StripSpecialChars = Replace(StripSpecialChars, Chr(27), "")    'ESCAPE

    End Function
    ''' <summary>
    ''' Returns True when either placeholder is present and its supplied value is empty. A value
    ''' given for one does not cancel the need for the other.
    ''' </summary>
    Public Function HaveToShowLoginForm(ByVal sConnString As String, ByVal sUID As String, ByVal sPWD As String) As Boolean
        ' check if we have to show form for login to database, because of no userID eller PassWord
        Dim bHaveToShowForm As Boolean
        bHaveToShowForm = False
        ' The search is for "=UID", so it matches when a key's value is the placeholder UID, as in
        ' "User Id=uid" (the compare ignores case). It does not match "UID=sa".
        If InStr(1, sConnString, "=UID", CompareMethod.Text) > 0 Then
            If EmptyString(sUID) Then
                bHaveToShowForm = True
            Else
                ' dont overwrite
            End If
        End If
        If InStr(1, sConnString, "=PWD", CompareMethod.Text) > 0 Then
            If EmptyString(sPWD) Then
                bHaveToShowForm = True
            Else
                ' dont overwrite
            End If
        End If
        HaveToShowLoginForm = bHaveToShowForm
    End Function
    Public Function FindCountryNameFromSWIFT(ByVal sSWIFT As String) As valdeNia.BabelFiles.CountryName
        sSWIFT = Trim(sSWIFT)
        If Len(sSWIFT) = 2 Then
            ' Only countrycode given
            sSWIFT = "XXXX" & sSWIFT & "XX"
        End If
        If Len(sSWIFT) = 8 Or Len(sSWIFT) = 11 Then
            ' Characters 5 and 6 of a BIC are the country code, so a bare "NO" padded to
            ' "XXXXNOXX" lands there. Lengths other than 2, 8 or 11 give 0, and so do countries
            ' not listed. Callers must read 0 as unknown.
            Select Case Mid(sSWIFT, 5, 2)
                Case "NO"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Norway
                Case "SE"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Sweden
                Case "DK"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Denmark
                Case "FI"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Finland
                Case "IS"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Iceland
                Case "EE"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Estonia
                Case "LV"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Latvia
                Case "LT"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Lithuania
                Case "GB"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.GreatBritain
                Case "IE"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Ireland
                Case "DE"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Germany
                Case "NL"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Netherlands
                Case "BE"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Belgium
                Case "LU"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Luxembourg
                Case "FR"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.France
                Case "PL"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Poland
                Case "HK"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.HongKong
                Case "SG"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Singapore
                Case "US"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.USA
                Case "AU"
                    FindCountryNameFromSWIFT = valdeNia.BabelFiles.CountryName.Australia
                Case Else
                    FindCountryNameFromSWIFT = 0 'UNKNOWN
            End Select
        Else
            FindCountryNameFromSWIFT = 0 'UNKNOWN
        End If
    End Function
    Public Function IsBaltic(ByVal e As valdeNia.BabelFiles.CountryName) As Boolean
        If e = valdeNia.BabelFiles.CountryName.Estonia Then
            IsBaltic = True
        ElseIf e = valdeNia.BabelFiles.CountryName.Lithuania Then
            IsBaltic = True
        ElseIf e = valdeNia.BabelFiles.CountryName.Latvia Then
            IsBaltic = True
        Else
            IsBaltic = False
        End If
    End Function
    ''' <summary>
    ''' Without a BIC the trimmed length decides: 7 or 8 characters is Bankgiro, and 11 to 16 is
    ''' PlusGiro with the first 4 characters as branch. Lengths 9, 10 and any others fail. With a
    ''' BIC, "BANKGIRO" means Bankgiro, "NDEASESS" means IBAN and any other BIC means PlusGiro.
    ''' Returns False only on a length failure, and sErrorMessage is set only then.
    ''' </summary>
    Public Function FindTypeOfSwedishAccount(ByRef oPayment As valdeNia.Payment, ByRef sErrorMessage As String) As Boolean
        Dim bReturnValue As Boolean = True '24.10.2017 var False
        Dim sSWIFTCode As String

        sSWIFTCode = oPayment.BANK_SWIFTCode
        If EmptyString(sSWIFTCode) Then
            ' Find out Bankgirot/PG ourselves

            oPayment.E_Account = Trim(oPayment.E_Account)
            Select Case Len(oPayment.E_Account)

                Case 7, 8
                    ' Bankgiro
                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.Bankgiro
                    oPayment.BANK_BranchNo = "" 'Not used
                Case 11 To 16
                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.PlusGiro
                    oPayment.BANK_BranchNo = Left(oPayment.E_Account, 4)
                Case Else
                    ' Error - not Bankgiro or Plusgiro
                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.Bankgiro  'XNET - 13.02.2011 - We have to set E_AccountType very early in the process, even for domestic transactions
                    sErrorMessage = LRS(35024, oPayment.E_Account, Nothing, Nothing)
                    bReturnValue = False
            End Select
        Else
            Select Case oPayment.BANK_SWIFTCode
                Case "BANKGIRO"
                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.Bankgiro
                    oPayment.BANK_BranchNo = Left(oPayment.E_Account, 4)
                Case "NDEASESS"
                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.IBAN
                    oPayment.E_Account = Trim(oPayment.E_Account)
                Case Else
                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.PlusGiro
                    oPayment.E_Account = Trim(oPayment.E_Account)
                    oPayment.BANK_BranchNo = Left(oPayment.E_Account, 4)
            End Select
        End If
        FindTypeOfSwedishAccount = bReturnValue

    End Function
    Public Function ValidateBBANAccount89(ByVal sAccount As String, ByVal eCountry As valdeNia.BabelFiles.CountryName) As Boolean
        ' This function validates a BBAN-account according to the Swift Directive for
        ' BBANS.
        ' The directive is defined at: www.swift.com ( ..../IG_BBAN_register )

    End Function

    Public Function GetInnerText(ByRef node As XmlNode, ByRef sXPath As String, Optional ByRef nsMgr As XmlNamespaceManager = Nothing) As String
        ' Return value of a node's first element (XPath)
        ' Added 06.08.2016
        Dim xmlNodePtr As XmlNode

        ' A missing node and an empty node both give "". InnerText includes the text of all
        ' descendants.
        xmlNodePtr = node.SelectSingleNode(sXPath, nsMgr)
        If xmlNodePtr Is Nothing Then
            GetInnerText = ""
        Else
            GetInnerText = xmlNodePtr.InnerText
        End If

    End Function

    Public Function GetInnerTexts(ByRef node As XmlNode, ByRef sXPath As String, Optional ByRef nsMgr As XmlNamespaceManager = Nothing) As String
        ' Return value of a node's all elements (XPath)
        ' Added 06.08.2016
        Dim xmlNodePtr As XmlNode
        Dim xmlNodeList As XmlNodeList
        Dim bFirst As Boolean = True

        GetInnerTexts = ""
        ' Texts of all matches are joined with single spaces in document order. An empty match
        ' still adds its space, so "A", "", "B" gives "A  B". No match gives "".
        xmlNodeList = node.SelectNodes(sXPath, nsMgr)
        If xmlNodeList Is Nothing Then
            GetInnerTexts = ""
        ElseIf xmlNodeList.Count = 0 Then
            GetInnerTexts = ""
        Else
            For Each xmlNodePtr In xmlNodeList
                If bFirst Then
                    GetInnerTexts = xmlNodePtr.InnerText
                    bFirst = False
                Else
                    GetInnerTexts = GetInnerTexts & " " & xmlNodePtr.InnerText
                End If
            Next
        End If

    End Function


    Public Function Date2Julian(ByVal vDate As Date) As Long
        ' Two-digit year followed by the three-digit day of the year, joined as text and then
        ' converted to Long. Day 46 of a year ending in 24 gives 24046. A year ending in 0 loses
        ' its leading zero: day 3 of a year ending in 05 gives 5003, so callers that need five
        ' digits must pad. "01/01/" is the first of January whether the culture reads the day or
        ' the month first.
        Date2Julian = Right(Format(Year(vDate), "0000"), 2) & Format(DateDiff("d", CDate("01/01/" & Format(Year(vDate), "0000")), vDate) + 1, "000")

    End Function

End Module
