' Shared helpers for payment handling: message references built by summing file, payment and
' account figures; tidying of bank address lines; removal of control characters; a login-prompt
' check; mapping of SWIFT country letters; classification of Swedish accounts; reading XML text by
' XPath; and conversion of dates to a year-and-day number. Most functions are independent,
' although IsBaltic is meant to take the result of FindCountryNameFromSWIFT. The address and
' Swedish-account routines change the Payment they receive rather than returning a value. With
' Option Compare Text, every Select Case and "=" string test here ignores case, so "se" matches
' "SE" and "bankgiro" matches "BANKGIRO".
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module bb_utils
    ''' <summary>
    ''' Builds a reference from one file by adding the file's MON_InvoiceAmount, the numeric value
    ''' of every payment's DATE_Payment, the last ten digits of every usable E_Account, and
    ''' nMsgIDVariable. The reference depends only on these sums, so two files with equal totals get
    ''' the same text; a different nMsgIDVariable gives a different reference for the same file.
    ''' </summary>
    Function CreateMessageReference(ByRef oBabelFile As BabelFile, Optional ByVal nMsgIDVariable As Double = 0) As String
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim sTmp As String
        Dim nInvoiceAmount As Double = 0
        Dim nPaymentDateTotal As Double = 0
        Dim nAccountNoTotal As Double = 0
        ' This is added once per file, not once per payment, so the invoice total is counted a
        ' single time.
        nInvoiceAmount = nInvoiceAmount + oBabelFile.MON_InvoiceAmount
        For Each oBatch In oBabelFile.Batches
            For Each oPayment In oBatch.Payments
                ' Val reads leading digits and stops at the first other character, so an empty or
                ' non-numeric DATE_Payment adds 0 rather than raising an error.
                nPaymentDateTotal = nPaymentDateTotal + Val(oPayment.DATE_Payment)
                ' Remove non-numeric chars:
                sTmp = RemoveCharacters(UCase(Trim(oPayment.E_Account)), "ABCDEFGHIJKLMNOPQRSTUVWXYZ", False)
                ' An account that still fails the digit check after letters are removed adds
                ' nothing to the total.
                If vbIsNumeric(sTmp, "0123456789") Then
                    ' Right keeps at most the last ten digits, so no account can add 10^10 or
                    ' more; for example "12345678901234" adds 5678901234.
                    nAccountNoTotal = nAccountNoTotal + Val(Right(sTmp, 10))
                End If
            Next oPayment
        Next oBatch
        ' Str puts a leading space before a positive number, which Trim removes. Right(…, 35)
        ' keeps the last 35 characters, so the "PELNOVIK" prefix is cut once the number grows
        ' past 26 characters. For example, totals of 150 + 40 + 10 give "PELNOVIK200".
        CreateMessageReference = Right("PELNOVIK" & Trim(Str(nInvoiceAmount + nPaymentDateTotal + nAccountNoTotal + nMsgIDVariable)), 35)

    End Function
    ''' <summary>
    ''' Uses the same formula as CreateMessageReference, but over every file in the collection and
    ''' without an extra variable. For a collection holding one file, it gives the same text as
    ''' CreateMessageReference with nMsgIDVariable left at 0. If the formula changes in one of these
    ''' functions, the other must change with it, or the two will give different references for the
    ''' same data.
    ''' </summary>
    Function CreateUniqueReferenceFromBabelFiles(ByRef oBabelFiles As BabelFiles) As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim sTmp As String
        Dim nInvoiceAmount As Double = 0
        Dim nPaymentDateTotal As Double = 0
        Dim nAccountNoTotal As Double = 0
        For Each oBabelFile In oBabelFiles
            nInvoiceAmount = nInvoiceAmount + oBabelFile.MON_InvoiceAmount
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    nPaymentDateTotal = nPaymentDateTotal + Val(oPayment.DATE_Payment)
                    ' Remove non-numeric chars:
                    sTmp = RemoveCharacters(UCase(Trim(oPayment.E_Account)), "ABCDEFGHIJKLMNOPQRSTUVWXYZ", False)
                    If vbIsNumeric(sTmp, "0123456789") Then
                        nAccountNoTotal = nAccountNoTotal + Val(Right(sTmp, 10))
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        ' The same 35-character cut applies, so a very large total can push the "PELNOVIK" prefix
        ' off the front.
        CreateUniqueReferenceFromBabelFiles = Right("PELNOVIK" & Trim(Str(nInvoiceAmount + nPaymentDateTotal + nAccountNoTotal)), 35)

    End Function
    ''' <summary>
    ''' Moves non-empty address lines upward so that the gaps collect at the end, keeping the lines
    ''' in their order. The receiving bank uses three lines and the correspondent bank four; the two
    ''' flags work independently. For example, the receiving lines "", "", "Oslo" become "Oslo", "",
    ''' "".
    ''' </summary>
    Sub RearrangeBankAddress(ByRef oPayment As Payment, Optional ByVal bE_Bank As Boolean = True, Optional ByVal bCorr_Bank As Boolean = False)
        ' Sometimes imported bank-address is wrong - free some lines.
        Dim sAdr1 As String = ""
        Dim sAdr2 As String = ""
        Dim sAdr3 As String = ""
        Dim sAdr4 As String = ""
        Dim sAdrTot As String

        ' E_Bank first:
        If bE_Bank Then

            sAdr1 = oPayment.BANK_Adr1
            sAdr2 = oPayment.BANK_Adr2
            sAdr3 = oPayment.BANK_Adr3
            sAdrTot = sAdr1 & sAdr2 & sAdr3

            ' When every line is empty, nothing is moved, but the lines are still written back
            ' below.
            If Not EmptyString(sAdrTot) Then
                If EmptyString(sAdr1) Then
                    If EmptyString(sAdr2) Then
                        ' 2 free lines, move sAdr3 to Adr1
                        sAdr1 = sAdr3
                        sAdr3 = ""
                    Else
                        ' 1 free line, move sAdr2 to Adr1 and sAdr3 to sAdr2
                        sAdr1 = sAdr2
                        sAdr2 = sAdr3
                        sAdr3 = ""
                    End If
                Else
                    ' No free lines, perhaps move sAdr3 to sAdr2
                    If EmptyString(sAdr2) Then
                        sAdr2 = sAdr3
                        sAdr3 = ""
                    End If
                End If
            End If

            ' These are written back on every call with bE_Bank set, even when no line moved.
            oPayment.BANK_Adr1 = sAdr1
            oPayment.BANK_Adr2 = sAdr2
            oPayment.BANK_Adr3 = sAdr3

        End If

        ' Runs after the receiving-bank step and does not depend on it; the working variables are
        ' loaded again from the correspondent fields.
        If bCorr_Bank Then
            sAdr1 = oPayment.BANK_NameAddressCorrBank1
            sAdr2 = oPayment.BANK_NameAddressCorrBank2
            sAdr3 = oPayment.BANK_NameAddressCorrBank3
            sAdr4 = oPayment.BANK_NameAddressCorrBank4
            sAdrTot = sAdr1 & sAdr2 & sAdr3 & sAdr4

            If Not EmptyString(sAdrTot) Then
                If EmptyString(sAdr1) Then
                    If EmptyString(sAdr2) Then
                        ' 3 free lines, move sAdr4 to Adr1
                        If EmptyString(sAdr3) Then
                            sAdr1 = sAdr4
                            sAdr4 = ""
                        Else
                            ' 2 free lines, move sAdr3 to Adr1
                            ' and sAdr4 to Adr2
                            sAdr1 = sAdr3
                            sAdr2 = sAdr4
                            sAdr3 = ""
                            sAdr4 = ""
                        End If
                    Else
                        ' 1 free line
                        sAdr1 = sAdr2
                        ' sAdr2 has already moved into the first line, so the second line is
                        ' filled from sAdr3 if it has text, otherwise from sAdr4. For example, "",
                        ' "Bank", "", "London" become "Bank", "London", "", "".
                        If EmptyString(sAdr3) Then
                            ' 1 free line
                            sAdr2 = sAdr4
                            sAdr3 = ""
                            sAdr4 = ""
                        Else
                            ' 0 free lines
                            ' move sAdr3 to Adr2 and sAdr4 to Adr3
                            sAdr2 = sAdr3
                            sAdr3 = sAdr4
                            sAdr4 = ""
                        End If
                    End If
                Else
                    ' No free lines, perhaps move sAdr3 to sAdr2
                    If EmptyString(sAdr2) Then
                        If EmptyString(sAdr3) Then
                            ' 2 free lines
                            sAdr2 = sAdr4
                            sAdr3 = ""
                            sAdr4 = ""
                        Else
                            ' 1 free line
                            sAdr2 = sAdr3
                            sAdr3 = sAdr4
                            sAdr4 = ""
                        End If
                    Else
                        ' Lines one and two both hold text here, so the only gap left to close is
                        ' line three.
                        If EmptyString(sAdr3) Then
                            ' move sAdr4 to sAdr3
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
    ''' <summary>
    ''' Each Replace removes every occurrence of one character across the whole string, so "A" &amp;
    ''' vbCrLf &amp; "B" gives "AB".
    ''' </summary>
    Function StripSpecialChars(ByVal sInString As String) As String
        ' Removes special characters. Currently only
        ' TAB, ESCAPE, CR and LF are removed.
        Dim sTmpString As String

        ' Replace cannot be called on Nothing, so without this line a Nothing argument would throw
        ' a NullReferenceException; with it, the result is "".
        If sInString Is Nothing Then
            sInString = ""
        End If

        ' XNET 08.09.2011
        ' Chr(13) and Chr(10) cannot be replaced with the constant vbCrLf;
        ' we must do it in the following order.
        sTmpString = sInString.Replace(vbTab, "")
        sTmpString = sTmpString.Replace(Chr(13), "")
        sTmpString = sTmpString.Replace(Chr(10), "")
        sTmpString = sTmpString.Replace(Chr(27), "")

        StripSpecialChars = sTmpString

    End Function
    ''' <summary>
    ''' Returns True when the connection string contains "=UID" or "=PWD" (ignoring case) and the
    ''' matching value passed in is empty. For example, a string containing "Password=PWD" with sPWD
    ''' empty gives True, while a string with neither marker always gives False.
    ''' </summary>
    Function HaveToShowLoginForm(ByVal sConnString As String, ByVal sUID As String, ByVal sPWD As String) As Boolean
        ' Added as bugfix for oracle-logon
        ' Well, can't remember what the bug was ?
        ' 27.03.2019
        ' XNET - 17.07.2013
        ' 19.05.2020 - New idea ! Makes no sense in parsing the counn-string,
        ' Connection-string can be both local and internet-connection
        ' We just have to rely on returned empty values !
        Dim bHave As Boolean
        bHave = False
        ' The two checks only ever set True and never reset it, so one missing value is enough to
        ' require the login form.
        If InStr(1, sConnString, "=UID", CompareMethod.Text) > 0 Then
            If EmptyString(sUID) Then bHave = True
        End If
        If InStr(1, sConnString, "=PWD", CompareMethod.Text) > 0 Then
            If EmptyString(sPWD) Then bHave = True
        End If

        HaveToShowLoginForm = bHave

    End Function
    ''' <summary>
    ''' Reads the country letters from characters 5 and 6 of a SWIFT/BIC code and maps them to a
    ''' CountryName. A two-letter country code is padded to eight characters so that its letters
    ''' land in positions 5 and 6; for example "SE" becomes "XXXXSEXX", which gives Sweden.
    ''' Surrounding spaces are trimmed first.
    ''' </summary>
    Function FindCountryNameFromSWIFT(ByVal sSWIFT As String) As BabelFiles.CountryName
        Dim eShortCountryName As BabelFiles.CountryName = BabelFiles.CountryName.Unknown
        Dim sShortCountryCode As String
        sSWIFT = Trim(sSWIFT)

        ' Treat 8-char SWIFT's only
        If Len(sSWIFT) = 2 Then
            ' 20120409 - added XXXX
            sSWIFT = "XXXX" & sSWIFT & "XX"
        End If
        ' An 11-character code carries a branch suffix but keeps its country in the same place, so
        ' "AAAANOKKXXX" gives Norway; any other length gives Unknown.
        If Len(sSWIFT) = 8 Or Len(sSWIFT) = 11 Then
            sShortCountryCode = Mid(sSWIFT, 5, 2)
            Select Case sShortCountryCode
                Case "NO"
                    eShortCountryName = BabelFiles.CountryName.Norway
                Case "SE"
                    eShortCountryName = BabelFiles.CountryName.Sweden
                Case "DK"
                    eShortCountryName = BabelFiles.CountryName.Denmark
                Case "FI"
                    eShortCountryName = BabelFiles.CountryName.Finland
                Case "IS"
                    eShortCountryName = BabelFiles.CountryName.Iceland
                    ' Baltics
                Case "EE"
                    eShortCountryName = BabelFiles.CountryName.Estonia
                Case "LV"
                    eShortCountryName = BabelFiles.CountryName.Latvia
                Case "LT"
                    eShortCountryName = BabelFiles.CountryName.Lithuania
                Case "GB"
                    eShortCountryName = BabelFiles.CountryName.Great_Britain
                Case "IE"
                    eShortCountryName = BabelFiles.CountryName.Ireland
                Case "DE"
                    eShortCountryName = BabelFiles.CountryName.Germany
                Case "NL"
                    eShortCountryName = BabelFiles.CountryName.Netherlands
                Case "BE"
                    eShortCountryName = BabelFiles.CountryName.Belgium
                Case "LU"
                    eShortCountryName = BabelFiles.CountryName.Luxemburg
                Case "FR"
                    eShortCountryName = BabelFiles.CountryName.France
                Case "PL"
                    eShortCountryName = BabelFiles.CountryName.Poland
                Case "HK"
                    eShortCountryName = BabelFiles.CountryName.Hong_Kong
                Case "SG"
                    eShortCountryName = BabelFiles.CountryName.Singapore
                Case "US"
                    eShortCountryName = BabelFiles.CountryName.USA
                Case "AU"
                    eShortCountryName = BabelFiles.CountryName.Australia
                ' A country code not listed here gives Unknown, even when the code itself is
                ' valid.
                Case Else
                    eShortCountryName = BabelFiles.CountryName.Unknown
            End Select
        Else
            eShortCountryName = BabelFiles.CountryName.Unknown
        End If

        Return eShortCountryName

    End Function
    ''' <summary>
    ''' Returns True only for Estonia, Lithuania and Latvia; for example,
    ''' IsBaltic(FindCountryNameFromSWIFT("LV")) is True.
    ''' </summary>
    Function IsBaltic(ByVal e As BabelFiles.CountryName) As Boolean
        ' Added 25.10.2016
        Dim bResultIsBaltic As Boolean = False

        If e = BabelFiles.CountryName.Estonia Then
            bResultIsBaltic = True
        ElseIf e = BabelFiles.CountryName.Lithuania Then
            bResultIsBaltic = True
        ElseIf e = BabelFiles.CountryName.Latvia Then
            bResultIsBaltic = True
        Else
            bResultIsBaltic = False
        End If

        Return bResultIsBaltic

    End Function
    ''' <summary>
    ''' Sets E_AccountType and, depending on the case, trims E_Account and sets BANK_BranchNo.
    ''' sErrorMessage is written only on failure and is otherwise left as the caller passed it.
    ''' False is returned only when no SWIFT code is given and the trimmed account has a length
    ''' outside the ranges accepted below.
    ''' </summary>
    Function FindTypeOfSwedishAccount(ByRef oPayment As Payment, ByRef sErrorMessage As String) As Boolean
        ' Function added 23.07.2018
        ' Receives an oPayment object with 
        '   - E_Account filled in with bankconto,bankgiro or plusgiro
        '   - BANK_SWIFTCode filled in with BANKGIRO or NDEASESS (plusgiro)
        ' Determines the type of Swedish account and sets properties
        ' By precedence the member BANK_SWIFTCode will determine the type of account. 
        ' If not given, we will rely on the length of the account:
        ' 7-8: Bankgiro
        ' 11-16: Bankkonto
        ' Other lengths: invalid account
        '===============================================================
        Dim bOK As Boolean
        Dim sSwe As String

        bOK = True
        sSwe = oPayment.BANK_SWIFTCode
        If Not EmptyString(sSwe) Then
            ' Determine account
            '------------------
            Select Case oPayment.BANK_SWIFTCode
                Case "BANKGIRO"
                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                    ' Unlike the Bankgiro case chosen by length, which clears BANK_BranchNo, this
                    ' branch keeps the first four characters of the account as the branch.
                    oPayment.BANK_BranchNo = Left(oPayment.E_Account, 4)

                Case "NDEASESS"
                    oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro
                    oPayment.E_Account = Trim$(oPayment.E_Account)

                ' Any other non-empty code, such as a bank's own BIC, is treated as a bank
                ' account, with its first four characters taken as the branch.
                Case Else
                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                    oPayment.E_Account = Trim$(oPayment.E_Account)
                    oPayment.BANK_BranchNo = Left(oPayment.E_Account, 4)
            End Select
        Else
            ' no SWIFTCode found
            oPayment.E_Account = Trim$(oPayment.E_Account)
            ' The length is measured after trimming. "1234567" (7 characters) is a Bankgiro, while
            ' "12345678901" (11 characters) is a bank account with branch "1234".
            Select Case Len(oPayment.E_Account)
                Case 7 To 8
                    ' Bankgiro
                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                    oPayment.BANK_BranchNo = ""

                Case 11 To 16
                    ' Bankkonto
                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                    oPayment.BANK_BranchNo = Left(oPayment.E_Account, 4)

                ' The type is still set to Bankgiro on failure, so callers must check the return
                ' value instead of the account type.
                Case Else
                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                    sErrorMessage = LRS(35024, oPayment.E_Account, Nothing, Nothing) ' Ugyldig kontoformat: %1.
                    bOK = False

            End Select
        End If

        FindTypeOfSwedishAccount = bOK

    End Function
    Function ValidateBBANAccount89(ByVal sAccount As String, ByVal eCountry As BabelFiles.CountryName) As Boolean
        Dim bOK As Boolean
        bOK = False

    End Function
    ''' <summary>
    ''' Returns the InnerText of the first node that sXPath selects, which includes the text of all
    ''' its descendants, or "" when nothing matches.
    ''' </summary>
    Function GetInnerText(ByRef node As Xml.XmlNode, ByRef sXPath As String, Optional ByRef nsMgr As Xml.XmlNamespaceManager = Nothing) As String
        Dim myChildNode As Xml.XmlNode
        Dim sResult As String = ""

        myChildNode = node.SelectSingleNode(sXPath, nsMgr)
        If myChildNode Is Nothing Then
            sResult = ""
        Else
            sResult = myChildNode.InnerText
        End If

        Return sResult

    End Function
    ''' <summary>
    ''' Joins the InnerText of every matching node with single spaces; for example, two matches
    ''' "Main St" and "Oslo" give "Main St Oslo". A match with empty text still adds its separating
    ''' space.
    ''' </summary>
    Function GetInnerTexts(ByRef node As Xml.XmlNode, ByRef sXPath As String, Optional ByRef nsMgr As Xml.XmlNamespaceManager = Nothing) As String
        Dim sResult As String = ""
        Dim myChildNodes As Xml.XmlNodeList
        Dim myChildNode As Xml.XmlNode
        Dim bFirst As Boolean = True

        myChildNodes = node.SelectNodes(sXPath, nsMgr)
        ' A Nothing result and an empty list both give "".
        If myChildNodes Is Nothing Then
            sResult = ""
        Else
            If myChildNodes.Count = 0 Then
                sResult = ""
            Else
                For Each myChildNode In myChildNodes
                    If bFirst Then
                        ' 01.06.2017 - adds first text only - concatenates more
                        sResult = myChildNode.InnerText
                        bFirst = False
                    Else
                        sResult = sResult & " " & myChildNode.InnerText
                    End If
                Next myChildNode
            End If
        End If

        Return sResult

    End Function
    ''' <summary>
    ''' Returns two year digits followed by the three-digit day of the year, where the day is
    ''' counted from 1 January of the same year plus one. Because both parts of "01/01" are 01, the
    ''' day/month order of the culture does not affect the parse. The string is converted implicitly
    ''' to Long, so the 32nd day of a year ending in 18 gives 18032, and a year ending in 05 drops
    ''' its leading zero (day 1 gives 5001).
    ''' </summary>
    Function Date2Julian(ByVal vDate As Date) As Long
        ' Added 12.06.2018
        ' Converts a given date to Julian date
        Date2Julian = VB.Right(Format(DateAndTime.Year(vDate), "0000"), 2) & Format(DateDiff("d", CDate("01/01/" & Format(DateAndTime.Year(vDate), "0000")), vDate) + 1, "000")

    End Function

End Module
