' Maps one payment sequence of an EDI bank file, held as an MSXML node, onto the fields of this
' Payment and onto its Invoices collection, reading each value through vbEDI_utils.GetPropValue
' with a mapping element. A BANSTA sequence stops early with one status invoice. The other formats
' first fill party, date, amount and charge fields, then pick the remittance groups and turn them
' into Invoice objects, mostly through Invoice.ImportEDI. A later call with bJustAddMoreInvoices
' set only appends FTX text to the first invoice. sPayType, sPayCode, oCargo and iImportFormat are
' read here but not set first, and every text comparison in the file ignores case.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment
    ''' <summary>
    ''' Returns bReturnValue at the end, which holds the result of the last Invoice.ImportEDI call
    ''' on the path taken, True on the DEBMUL single-invoice path, and False when neither happens.
    ''' The BANSTA path returns True directly. Most of the work is done through side effects on the
    ''' payment's fields, on oInvoices and on the shared oCargo object. oEDIMapping tells
    ''' GetPropValue where each named property sits under oSEQ or under a group node.
    ''' </summary>
    Private Function ReadEDIFile(ByRef oSEQ As MSXML2.IXMLDOMNode, ByRef oEDIMapping As MSXML2.IXMLDOMElement, ByRef bJustAddMoreInvoices As Boolean) As Boolean
        Dim oInvoice As Invoice
        Dim oNodes As MSXML2.IXMLDOMNodeList
        Dim counter As Integer
        Dim sSTATEBANK_Code As String
        Dim sSTATEBANK_Text As String
        Dim aTexts() As String
        Dim sCurrency As String
        Dim sEDIStructure As String
        Dim bGroupsInFormat As Boolean
        Dim oGroupNode As MSXML2.IXMLDOMNode
        Dim oFOr As MSXML2.IXMLDOMNode
        Dim oGroupNodeList As MSXML2.IXMLDOMNodeList
        Dim bNETScanSalaryFile As Boolean
        Dim oFreeText As Freetext
        Dim oNode As MSXML2.IXMLDOMNode
        Dim oAttribute As MSXML2.IXMLDOMAttribute
        Dim nInnerItem As Integer
        Dim bReturnValue As Boolean
        Dim bx As Boolean
        Dim sChargeWho As String
        Dim sTmp As String
        Dim sCodeQualifier As String
        Dim sCode As String
        Dim nAmount As Double
        Dim sCountryCode As String
        Dim sCLE As String
        Dim sInvalidText As String
        Dim nItem As Short
        Dim bAllStructured As Boolean
        Dim sRefKID As String = ""
        Dim bAllUniqueID As Boolean
        Dim bAllInvoiceNo As Boolean
        Dim bOneOrMoreCredit As Boolean
        Dim bStructuredInvoiceAdded As Boolean

        ' Starts False so that branches which build invoices without calling ImportEDI report
        ' False, unless a later line sets a value, as the DEBMUL branch does.
        bReturnValue = False
        ' Sets sFormatType from the import format. The Select on sFormatType further down uses it
        ' to choose which group nodes hold the remittance data. A format outside these four leaves
        ' sFormatType as it was before the call.
        Select Case iImportFormat
            Case BabelFiles.FileType.PelnoVik_CREMUL
                sFormatType = "CREMUL"
            Case BabelFiles.FileType.PelnoVik_PAYMUL
                sFormatType = "PAYMUL"
            Case BabelFiles.FileType.PelnoVik_DEBMUL
                sFormatType = "DEBMUL"
            ' For BANSTA only the bank references, the own reference and the status code and text
            ' are read. One invoice is added to carry the status, and the function returns before
            ' any of the currency, party or remittance logic below.
            Case BabelFiles.FileType.PelnoVik_BANSTA
                sFormatType = "BANSTA"

                sREF_Bank1 = vbEDI_utils.GetPropValue("payment/ref_bank1", oSEQ, oEDIMapping, 0)
                sREF_Bank2 = vbEDI_utils.GetPropValue("payment/ref_bank2", oSEQ, oEDIMapping, 0)
                ' For these two bank values the own reference is not read here, so sREF_Own keeps
                ' whatever it held before the call, and that value is still passed to
                ' CheckAccountNo below.
                If Not (oCargo.Bank = BabelFiles.Bank.DnBNOR_INPS) And Not (oCargo.Bank = BabelFiles.Bank.SEB_NO) Then
                    sREF_Own = vbEDI_utils.GetPropValue("payment/ref_own", oSEQ, oEDIMapping, 0)
                End If
                ' The Trim matters because the length tests that follow count characters, and a
                ' padded code would look longer than it is.
                sStatusCode = Trim(vbEDI_utils.GetPropValue("payment/statuscode", oSEQ, oEDIMapping, 0))
                sStatusText = vbEDI_utils.GetPropValue("payment/statustext", oSEQ, oEDIMapping, 0)

                If oCargo.Bank = BabelFiles.Bank.DnBNOR_INPS Then
                    ' A status code of two or more characters flags rejects on the shared cargo
                    ' object, which other payments of the file also see. A one-character or empty
                    ' code leaves the flag as it was, so nothing on this path ever clears it.
                    If Len(sStatusCode) > 1 Then
                        oCargo.RejectsExists = True
                    End If
                ElseIf oCargo.Bank = BabelFiles.Bank.Danske_Bank_NO Then
                    REM StatusCode for Danske Bank NO is 5 digits. Move the rest to the status text
                    If Len(sStatusCode) > 5 Then
                        ' Example: a code field of "12345 REJECTED" becomes status text "REJECTED"
                        ' and status code "12345". Whatever came from payment/statustext is
                        ' overwritten in that case.
                        sStatusText = Trim(Mid(sStatusCode, 6))
                        sStatusCode = Left(sStatusCode, 5)
                    End If
                End If

                ' Setting the function result right before Exit Function is what makes BANSTA
                ' report success; bReturnValue is not used on this path.
                ReadEDIFile = True
                ' The invoice carries only the status code and the links to file, profile and
                ' cargo, with no amounts, so that the status reaches invoice level for the code
                ' that reads invoices.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.StatusCode = sStatusCode
                oInvoice.ImportFormat = iImportFormat
                ' With a profile in use, the account is matched against the profile to get the
                ' output file id. When this payment has no own-side account, the literal "1" is
                ' passed in place of I_Account. The last argument False is passed to
                ' CheckAccountNo's bThrowError parameter.
                If bProfileInUse Then
                    If EmptyString(sI_Account) Then
                        iFilenameOut_ID = resource.CheckAccountNo("1", sREF_Own, oProfile, False) 'OPPTER-10893 Added optional parameter bThrowError 
                    Else
                        iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False) 'OPPTER-10893 Added optional parameter bThrowError 
                    End If
                End If
                Exit Function
        End Select

        'For formats with a grouped structure, set the country and currency
        oAttribute = oEDIMapping.selectSingleNode("//HEADER").Attributes.getNamedItem("countrycode")
        If Not oAttribute Is Nothing Then
            sCountryCode = oAttribute.nodeValue
        Else
        End If
        oAttribute = oEDIMapping.selectSingleNode("//HEADER").Attributes.getNamedItem("currencycode")
        If Not oAttribute Is Nothing Then
            sCurrency = oAttribute.nodeValue
        Else
        End If
        ' A default country and currency are derived from the bank only when the mapping gives no
        ' currency. sCurrency is later the last fallback for the invoice, transfer, account and
        ' local currencies.
        If EmptyString(sCurrency) Then
            Select Case oCargo.Bank
                Case BabelFiles.Bank.DnBNOR_SE
                    sCountryCode = "SE"
                    sCurrency = "SEK"
                ' For this bank the receiving BIC picks the pair. The two cases that only hold
                ' comments, and any BIC not listed, leave both values empty, so the later
                ' fallbacks get an empty currency.
                Case BabelFiles.Bank.Miderel_eGateway
                    Select Case sBANK_I_SWIFTCode
                        Case "NDEAFIHH"
                            sCountryCode = "FI"
                            sCurrency = "EUR"
                        Case "NDEADKKK"
                            sCountryCode = "DK"
                            sCurrency = "DKK"
                        Case "NDEAEE2X", "NDEALV2X", "NDEALT2X"
                            'Countrycode and Currency must be found by analyzing
                            ' payment/e_countrycode
                        Case "NDEANOKK"
                            sCountryCode = "NO"
                            sCurrency = "NOK"
                        Case "NDEAPLP2"
                            'Countrycode and Currency must be found by analyzing
                            ' payment/e_countrycode
                        Case "NDEASESS"
                            sCountryCode = "SE"
                            sCurrency = "SEK"
                    End Select
                ' Only for CREMUL with a profile in use: oCargo.Temp holds both values separated
                ' by ";", the currency taken with index 1 and the country with index 2. An empty
                ' Temp leaves both values empty.
                Case BabelFiles.Bank.Danske_Bank_dk
                    If iImportFormat = BabelFiles.FileType.PelnoVik_CREMUL Then
                        If bProfileInUse Then
                            If Not EmptyString(oCargo.Temp) Then
                                sCountryCode = xDelim(oCargo.Temp, ";", 2, "", "", "")
                                sCurrency = xDelim(oCargo.Temp, ";", 1, "", "", "")
                            End If
                        End If
                    End If
                Case Else
                    ' A BIC of 8 or 11 characters has its country code in positions 5 and 6; for
                    ' example "ABCDSEXX" gives "SE", and FindDomesticCurrency turns that into a
                    ' currency. A BIC of any other length, including an empty one, falls back to
                    ' NO and NOK.
                    If Len(sBANK_I_SWIFTCode) = 8 Or Len(sBANK_I_SWIFTCode) = 11 Then
                        sCountryCode = Mid(sBANK_I_SWIFTCode, 5, 2)
                        sCurrency = FindDomesticCurrency(sCountryCode, False)
                    Else
                        sCountryCode = "NO"
                        sCurrency = "NOK"
                    End If
            End Select
        End If

        ' False means the first read of this sequence: all payment fields are filled and the
        ' invoices built. True jumps to the Else branch near the end, which only appends FTX text
        ' to the first invoice already present.
        If Not bJustAddMoreInvoices Then

            If iImportFormat = BabelFiles.FileType.PelnoVik_PAYMUL Then
                ' Only for this special cargo setting is the pay code replaced by a three-digit
                ' code chosen from paycode2 and oCargo.PayCode. The values Z1, Z2 and 52 set a
                ' flag instead and leave sPayCode holding the raw value from the file, which later
                ' maps to NoAccountType.
                If oCargo.Special = "VALROBEX_PAIN001_SE" Then
                    sPayCode = vbEDI_utils.GetPropValue("payment/paycode2", oSEQ, oEDIMapping, 0)
                    ' Example: with cargo pay code "PGI" and a raw code of "42", pay type S gives
                    ' 348, M gives 349 and any other pay type 346. An unlisted raw code such as
                    ' "7" becomes 343, which is refined again after the invoices are read.
                    If oCargo.PayCode = "PGI" Then
                        Select Case sPayCode
                            Case "9"
                                sPayCode = "345"
                            Case "10"
                                sPayCode = "347"
                            Case "42"
                                If sPayType = "S" Then
                                    'Resolved for OPPTER-19610
                                    sPayCode = "348"
                                ElseIf sPayType = "M" Then
                                    sPayCode = "349"
                                Else
                                    sPayCode = "346"
                                End If
                            Case "Z1"
                                bToOwnAccount = True
                            Case "Z2", "52"
                                bPriority = True
                            Case Else
                                sPayCode = "343"
                        End Select
                    Else
                        ' Without "PGI" the same raw codes map to a different set, for example "8"
                        ' to 333 and anything not listed to 334. After the invoices are read, 334
                        ' may still become 332 or 333.
                        Select Case sPayCode
                            Case "8"
                                sPayCode = "333"
                            Case "10"
                                sPayCode = "337"
                            Case "42"
                                sPayCode = "335"
                            Case "Z1"
                                bToOwnAccount = True
                            Case "Z2", "52"
                                bPriority = True
                            Case Else
                                sPayCode = "334"
                        End Select
                    End If
                End If
            End If

            ' All three references are read again for every format except BANSTA. sREF_Bank1 later
            ' goes onto each invoice as REF_Bank, and sREF_Bank2 is tested for prefixes and for
            ' the value "IBK" further down.
            sREF_Own = vbEDI_utils.GetPropValue("payment/ref_own", oSEQ, oEDIMapping, 0)
            sREF_Bank1 = vbEDI_utils.GetPropValue("payment/ref_bank1", oSEQ, oEDIMapping, 0)
            sREF_Bank2 = vbEDI_utils.GetPropValue("payment/ref_bank2", oSEQ, oEDIMapping, 0)

            ' Only the account is trimmed. The name and address fields keep the text as returned,
            ' which matters for the zip and city splits below that look at fixed positions.
            sE_Account = Trim(vbEDI_utils.GetPropValue("payment/e_account", oSEQ, oEDIMapping, 0))
            sE_Name = vbEDI_utils.GetPropValue("payment/e_name", oSEQ, oEDIMapping, 1)
            ' For PAYMUL and DEBMUL the name may continue in e_name1 and e_name2, appended with no
            ' separator; e_name2 is only read when e_name1 had text. Example: "NORTHERN TRAD" plus
            ' "ING LTD" gives "NORTHERN TRADING LTD".
            If iImportFormat = BabelFiles.FileType.PelnoVik_PAYMUL Or iImportFormat = BabelFiles.FileType.PelnoVik_DEBMUL Then
                sTmp = ""
                sTmp = vbEDI_utils.GetPropValue("payment/e_name1", oSEQ, oEDIMapping, 1)
                If Len(sTmp) > 0 Then
                    sE_Name = sE_Name & sTmp
                    sTmp = ""
                    sTmp = vbEDI_utils.GetPropValue("payment/e_name2", oSEQ, oEDIMapping, 1)
                    If Len(sTmp) > 0 Then
                        sE_Name = sE_Name & sTmp
                        sTmp = ""
                    End If
                End If
            End If

            ' This test uses the ImportFormat property rather than the iImportFormat field used
            ' elsewhere. For CREMUL a last name, when present, is appended after one space.
            If ImportFormat = BabelFiles.FileType.PelnoVik_CREMUL Then
                sTmp = ""
                sTmp = vbEDI_utils.GetPropValue("payment/e_lastname", oSEQ, oEDIMapping, 1)
                If Not EmptyString(sTmp) Then
                    sE_Name = sE_Name & " " & sTmp
                    sTmp = ""
                End If
            End If

            'Fellesdata - account can only handle private payments
            If oCargo.Bank = BabelFiles.Bank.Fellesdata Then
                ' For this bank and CREMUL, pay code 602 with a payer name becomes 601, so only
                ' nameless 602 payments keep their code.
                If iImportFormat = BabelFiles.FileType.PelnoVik_CREMUL Then
                    If sPayCode = "602" Then
                        'If it has name, interpret the payment as private
                        If sE_Name <> "" Then
                            sPayCode = "601"
                        End If
                    End If
                End If
            End If

            ' The address, zip, city and country are read here. Several bank-specific blocks
            ' further down move zip and city text between these fields, so these reads must stay
            ' ahead of them.
            sE_Adr1 = vbEDI_utils.GetPropValue("payment/e_adr1", oSEQ, oEDIMapping, 2)
            sE_Adr2 = vbEDI_utils.GetPropValue("payment/e_adr2", oSEQ, oEDIMapping, 2)
            sE_Adr3 = vbEDI_utils.GetPropValue("payment/e_adr3", oSEQ, oEDIMapping, 2)
            sE_Zip = vbEDI_utils.GetPropValue("payment/e_zip", oSEQ, oEDIMapping, 1)
            sE_City = vbEDI_utils.GetPropValue("payment/e_city", oSEQ, oEDIMapping, 1)
            sE_CountryCode = vbEDI_utils.GetPropValue("payment/e_countrycode", oSEQ, oEDIMapping, 1)

            If oCargo.Bank = BabelFiles.Bank.Miderel_eGateway Then
                If EmptyString(sE_Adr1) Then
                    sE_Adr1 = vbEDI_utils.GetPropValue("payment/e_name2", oSEQ, oEDIMapping, 2)
                    sE_Adr2 = vbEDI_utils.GetPropValue("payment/e_adr11", oSEQ, oEDIMapping, 2)
                    sE_Adr3 = vbEDI_utils.GetPropValue("payment/e_adr21", oSEQ, oEDIMapping, 2)
                    sE_City = vbEDI_utils.GetPropValue("payment/e_adr31", oSEQ, oEDIMapping, 1)
                End If
            End If

            ' Country codes are cut to two characters, so "NOR" becomes "NO". The own-side and
            ' bank country codes are cut the same way below.
            If Len(sE_CountryCode) > 2 Then
                sE_CountryCode = Left(sE_CountryCode, 2)
            End If

            ' The organisation number is kept only when its qualifier is KUN or PBS. With any
            ' other qualifier sE_OrgNo keeps the value it held before the call.
            sTmp = ""
            sTmp = vbEDI_utils.GetPropValue("payment/e_orgno", oSEQ, oEDIMapping, 1)
            If Not EmptyString(sTmp) Then
                sCodeQualifier = vbEDI_utils.GetPropValue("payment/e_orgnoqualifier", oSEQ, oEDIMapping, 1)
                If sCodeQualifier = "KUN" Then
                    sE_OrgNo = sTmp
                ElseIf sCodeQualifier = "PBS" Then
                    sE_OrgNo = sTmp
                End If
                sCodeQualifier = ""
                sTmp = ""
            End If

            ' CREMUL only: dates are set, then bank-specific and general repairs of the payer
            ' name, zip and city are applied in that order.
            If iImportFormat = BabelFiles.FileType.PelnoVik_CREMUL Then

                If oCargo.Bank = BabelFiles.Bank.DnBNOR_INPS Then
                    ' DateSerial(1990, 1, 1) serves as the not-set value for dates in this code.
                    ' When the payment date still holds it, payment/date_payment is parsed, and
                    ' when that entry is empty the value date is used.
                    If dDate_Payment = DateSerial(1990, 1, 1) Then
                        'Use BGC-date
                        sTmp = vbEDI_utils.GetPropValue("payment/date_payment", oSEQ, oEDIMapping, 0)
                        If Len(sTmp) > 0 Then
                            ' Characters 1 to 4, 5 to 6 and 7 to 8 give the year, month and day,
                            ' so the field must be an eight-digit date in that order.
                            dDate_Payment = DateSerial(Mid(sTmp, 1, 4), Mid(sTmp, 5, 2), Mid(sTmp, 7, 2))
                        Else
                            dDate_Payment = dDATE_Value 'The value date
                        End If
                    End If
                End If

                ' The initiated date comes from the file when present. Otherwise it is the value
                ' date, unless that still holds the not-set date, in which case it is the payment
                ' date.
                sTmp = vbEDI_utils.GetPropValue("payment/date_initiated", oSEQ, oEDIMapping, 0)
                If Len(sTmp) > 0 Then
                    dDATE_Initiated = DateSerial(Mid(sTmp, 1, 4), Mid(sTmp, 5, 2), Mid(sTmp, 7, 2))
                Else
                    If dDATE_Value <> DateSerial(1990, 1, 1) Then
                        dDATE_Initiated = dDATE_Value
                    Else
                        dDATE_Initiated = dDate_Payment
                    End If
                End If

                ' For these two special settings a separate mapping entry replaces the payment
                ' date, but only when it has a value.
                If oCargo.Special = "DRAVOBEX" Or oCargo.Special = "COAST" Then
                    sTmp = vbEDI_utils.GetPropValue("payment/date_payment_syvadex", oSEQ, oEDIMapping, 0)
                    If Len(sTmp) > 0 Then
                        dDate_Payment = DateSerial(Mid(sTmp, 1, 4), Mid(sTmp, 5, 2), Mid(sTmp, 7, 2))
                    End If
                End If

                ' Bank-specific repairs. The cases with empty bodies are listed so that those
                ' banks do nothing here.
                Select Case oCargo.Bank
                    Case BabelFiles.Bank.BBS
                        'On BBS files there is no BGM-segment
                        'No e_name if GROUP 14 or 15, get this from GROUP 20, 21 or 22 instead
                        If Len(sE_Name) = 0 Then
                            ' The name is kept only when the text begins with one of three
                            ' prefixes, and anything from " BETAL" onwards is cut off. Example:
                            ' "FRA: A B BETALING" gives "A B". A text with none of the prefixes
                            ' clears the name.
                            sE_Name = vbEDI_utils.GetPropValue("payment/e_namebbs", oSEQ, oEDIMapping, 1)
                            sE_Name = Trim(sE_Name)
                            If Len(sE_Name) > 0 Then
                                If UCase(Left(sE_Name, 5)) = "FRA: " Then
                                    ' Right with the length less five removes the five-character
                                    ' prefix; the two 14-character prefixes below are removed with
                                    ' Mid from position 15.
                                    sE_Name = Right(sE_Name, Len(sE_Name) - 5)
                                    'Remove " BETAL" from text
                                    If InStr(sE_Name, " BETAL", CompareMethod.Text) > 0 Then
                                        sE_Name = Left(sE_Name, InStr(sE_Name, " BETAL", CompareMethod.Text) - 1)
                                    End If
                                ElseIf UCase(Left(sE_Name, 14)) = "NETTGIRO FRA: " Then
                                    sE_Name = Mid(sE_Name, 15)
                                    'Remove " BETAL" from text
                                    If InStr(sE_Name, " BETAL", CompareMethod.Text) > 0 Then
                                        sE_Name = Left(sE_Name, InStr(sE_Name, " BETAL", CompareMethod.Text) - 1)
                                    End If
                                ElseIf UCase(Left(sE_Name, 14)) = "TELEGIRO FRA: " Then
                                    sE_Name = Mid(sE_Name, 15)
                                    'Remove " BETAL" from text
                                    If InStr(sE_Name, " BETAL", CompareMethod.Text) > 0 Then
                                        sE_Name = Left(sE_Name, InStr(sE_Name, " BETAL", CompareMethod.Text) - 1)
                                    End If
                                Else
                                    sE_Name = ""
                                End If
                            End If
                        End If
                    ' A zip of "0000" with a city that starts with four digits is split, so a city
                    ' of "1234 TOWN" gives zip "1234" and city "TOWN".
                    Case BabelFiles.Bank.Fellesdata
                        'If no Zip-code but address is NN-CITY, then move the code and city
                        If sE_Zip = "0000" And vbIsNumeric(Left(sE_City, 4), "") Then
                            'Move the first 4 values to Zip and the rest to City
                            sE_Zip = Left(sE_City, 4)
                            sE_City = Trim(Mid(sE_City, 5))
                        End If
                    Case BabelFiles.Bank.ZenmeTro
                    Case BabelFiles.Bank.DnBNOR_SE
                        ' For this bank the own reference is replaced by the cargo reference,
                        ' discarding the value read from payment/ref_own. When bank reference 2
                        ' starts with OCOC or LBOC, pay code 510 is set on both the payment and
                        ' the shared cargo, so payments read later in the file see it as well.
                        sREF_Own = oCargo.REF
                        'Cremul for betalingsoppdrag SE
                        If Left(sREF_Bank2, 4) = "OCOC" Or Left(sREF_Bank2, 4) = "LBOC" Then
                            ' outgoing international payment from Sweden
                            sPayCode = "510"
                            oCargo.PayCode = "510"
                        End If
                    Case BabelFiles.Bank.Danske_Bank_NO
                        ' For pay type D, a zip longer than four characters that starts with four
                        ' digits carries the city: "1234 TOWN" becomes zip "1234" and city "TOWN",
                        ' and the old city text moves to the first empty address line, or is
                        ' dropped when all three are in use. Without four leading digits the zip
                        ' is only cut to eight characters.
                        If sPayType = "D" Then
                            If Len(sE_Zip) > 4 Then
                                'See if we have a 9999 Something-code
                                If vbIsNumeric(Left(sE_Zip, 4), "0123456789") Then
                                    ' Seems to be a new e_zip with code County
                                    'Remove one space
                                    If Mid(sE_Zip, 5, 1) = " " Then
                                        ' Removing the space at position 5 first lets Mid from
                                        ' position 5 below return the city with no leading blank.
                                        sE_Zip = Left(sE_Zip, 4) & Mid(sE_Zip, 6)
                                    End If
                                    If Not EmptyString(sE_City) Then
                                        If EmptyString(sE_Adr1) Then
                                            sE_Adr1 = sE_City
                                        ElseIf EmptyString(sE_Adr2) Then
                                            sE_Adr2 = sE_City
                                        ElseIf EmptyString(sE_Adr3) Then
                                            sE_Adr3 = sE_City
                                        End If
                                    End If
                                    ' The city must be taken before the zip is cut, since both
                                    ' come from the same string.
                                    sE_City = Mid(sE_Zip, 5)
                                    sE_Zip = Left(sE_Zip, 4)
                                Else
                                    ' to handle euro-account, 8 digits in stead of 4.
                                    sE_Zip = Left(sE_Zip, 8)
                                End If
                            End If
                        End If
                    Case BabelFiles.Bank.Sparebank1
                    Case BabelFiles.Bank.Sparebanken_Midt_Norge
                End Select

                'To be sure
                If sPayType = "D" Then
                    ' Runs for every bank. When pay type D has neither zip nor city, the first of
                    ' the three address lines that starts with four digits and is longer than four
                    ' characters is tested. If its fifth character is a space or a dash, it is
                    ' split into zip and city and the line is cleared; otherwise the later lines
                    ' are not tried.
                    If Len(sE_Zip) = 0 And Len(sE_City) = 0 Then

                        If vbIsNumeric(Left(sE_Adr1, 4), "0123456789") And Len(sE_Adr1) > 4 Then
                            If Mid(sE_Adr1, 5, 1) = " " Or Mid(sE_Adr1, 5, 1) = "-" Then
                                sE_Zip = Left(sE_Adr1, 4)
                                sE_City = Trim(Mid(sE_Adr1, 5))
                                sE_Adr1 = vbNullString '31.08.2009
                            End If
                        ElseIf vbIsNumeric(Left(sE_Adr2, 4), "0123456789") And Len(sE_Adr2) > 4 Then
                            If Mid(sE_Adr2, 5, 1) = " " Or Mid(sE_Adr2, 5, 1) = "-" Then
                                sE_Zip = Left(sE_Adr2, 4)
                                sE_City = Trim(Mid(sE_Adr2, 5))
                                sE_Adr2 = vbNullString '31.08.2009
                            End If
                        ElseIf vbIsNumeric(Left(sE_Adr3, 4), "0123456789") And Len(sE_Adr3) > 4 Then
                            If Mid(sE_Adr3, 5, 1) = " " Or Mid(sE_Adr3, 5, 1) = "-" Then
                                sE_Zip = Left(sE_Adr3, 4)
                                sE_City = Trim(Mid(sE_Adr3, 5))
                                sE_Adr3 = vbNullString '31.08.2009
                            End If
                        End If
                    End If
                End If
            ElseIf iImportFormat = BabelFiles.FileType.PelnoVik_PAYMUL Or iImportFormat = BabelFiles.FileType.PelnoVik_DEBMUL Then
                sTmp = ""
                sTmp = vbEDI_utils.GetPropValue("payment/e_country", oSEQ, oEDIMapping, 1)
                If Len(sTmp) > 0 Then
                    If Len(sE_Adr1) > 0 Then
                        If Len(sE_Adr2) > 0 Then
                            sE_Adr3 = sE_Adr3 & " " & sTmp
                        Else
                            sE_Adr2 = sTmp
                        End If
                    Else
                        sE_Adr1 = sTmp
                    End If
                End If
            End If

            ' The statement text is right-trimmed. It later becomes either freetexts with
            ' qualifier 2 or the CargoFTX of each invoice, depending on the branch.
            sText_I_Statement = vbEDI_utils.GetPropValue("payment/text_i_statement", oSEQ, oEDIMapping, 0)
            sText_I_Statement = RTrim(sText_I_Statement)

            sI_Name = vbEDI_utils.GetPropValue("payment/i_name", oSEQ, oEDIMapping, 1)
            ' The continuation lines of the own-side name are joined the same way as those of the
            ' payer name above.
            If iImportFormat = BabelFiles.FileType.PelnoVik_PAYMUL Or iImportFormat = BabelFiles.FileType.PelnoVik_DEBMUL Then
                sTmp = ""
                sTmp = vbEDI_utils.GetPropValue("payment/i_name1", oSEQ, oEDIMapping, 1)
                If Len(sTmp) > 0 Then
                    sI_Name = sI_Name & sTmp
                    sTmp = ""
                    sTmp = vbEDI_utils.GetPropValue("payment/i_name2", oSEQ, oEDIMapping, 1)
                    If Len(sTmp) > 0 Then
                        sI_Name = sI_Name & sTmp
                        sTmp = ""
                    End If
                End If
            End If
            sI_Adr1 = vbEDI_utils.GetPropValue("payment/i_adr1", oSEQ, oEDIMapping, 1)
            sI_Adr2 = vbEDI_utils.GetPropValue("payment/i_adr2", oSEQ, oEDIMapping, 1)
            sI_Adr3 = vbEDI_utils.GetPropValue("payment/i_adr3", oSEQ, oEDIMapping, 1)
            sI_Zip = vbEDI_utils.GetPropValue("payment/i_zip", oSEQ, oEDIMapping, 1)
            sI_City = vbEDI_utils.GetPropValue("payment/i_city", oSEQ, oEDIMapping, 1)
            sI_CountryCode = vbEDI_utils.GetPropValue("payment/i_countrycode", oSEQ, oEDIMapping, 1)

            If Len(sI_CountryCode) > 2 Then
                sI_CountryCode = Left(sI_CountryCode, 2)
            End If

            If sPayType = "I" Then

                If iImportFormat = BabelFiles.FileType.PelnoVik_CREMUL Then
                    ' Val returns 0 for an empty field, so a missing amount reads as zero. Val
                    ' only accepts "." as the decimal separator, which is why the exchange rate
                    ' has commas replaced before it is read.
                    nMON_AccountAmount = Val(vbEDI_utils.GetPropValue("payment/mon_accountamount", oSEQ, oEDIMapping, 0))
                    sMON_AccountCurrency = vbEDI_utils.GetPropValue("payment/mon_accountcurrency", oSEQ, oEDIMapping, 0)
                    nMON_TransferredAmount = Val(vbEDI_utils.GetPropValue("payment/mon_transferredamount", oSEQ, oEDIMapping, 0))
                    bAmountSetTransferred = True
                    sMON_TransferCurrency = vbEDI_utils.GetPropValue("payment/mon_transfercurrency", oSEQ, oEDIMapping, 0)

                    ' When the transfer currency is empty the fallback depends on the bank:
                    ' another mapping entry, the cargo currency, or a third entry. Banks not
                    ' listed keep it empty.
                    If EmptyString(sMON_TransferCurrency) Then
                        If oCargo.Bank = BabelFiles.Bank.Danske_Bank_NO Then
                            sMON_TransferCurrency = vbEDI_utils.GetPropValue("payment/mon_transfercurrency2", oSEQ, oEDIMapping, 0)
                        ElseIf oCargo.Bank = BabelFiles.Bank.Fellesdata Then
                            sMON_TransferCurrency = oCargo.MONCurrency
                        ElseIf oCargo.Bank = BabelFiles.Bank.Danske_Bank_dk Then
                            sMON_TransferCurrency = vbEDI_utils.GetPropValue("payment/mon_transfercurrency1", oSEQ, oEDIMapping, 0)
                        End If
                    End If
                    ' Example: "10,25" becomes "10.25" and Val gives 10.25; without the replace
                    ' Val would stop at the comma and return 10.
                    sTmp = Replace(vbEDI_utils.GetPropValue("payment/mon_accountexchrate", oSEQ, oEDIMapping, 0), ",", ".")
                    nMON_AccountExchRate = Val(sTmp)
                    nMON_LocalAmount = Val(vbEDI_utils.GetPropValue("payment/mon_localamount", oSEQ, oEDIMapping, 0))
                    sMON_LocalCurrency = vbEDI_utils.GetPropValue("payment/mon_localcurrency", oSEQ, oEDIMapping, 0)

                    sERA_DealMadeWith = vbEDI_utils.GetPropValue("payment/era_dealmadewith", oSEQ, oEDIMapping, 0)
                    nFRW_ForwardContractRate = Val(vbEDI_utils.GetPropValue("payment/frw_forwardcontractrate", oSEQ, oEDIMapping, 0))
                    sBANK_SWIFTCode = vbEDI_utils.GetPropValue("payment/bank_swiftcode", oSEQ, oEDIMapping, 0)
                    sBANK_BranchNo = vbEDI_utils.GetPropValue("payment/bank_branchno", oSEQ, oEDIMapping, 0)
                    sBANK_CountryCode = vbEDI_utils.GetPropValue("payment/bank_countrycode", oSEQ, oEDIMapping, 0)
                    If Len(sBANK_CountryCode) > 2 Then
                        sBANK_CountryCode = Left(sBANK_CountryCode, 2)
                    End If

                    ' For CREMUL the invoice amount and currency are the transferred ones. The
                    ' value in payment/mon_invoiceamount is kept as the originally paid amount
                    ' instead, with its currency taken from the bank-specific entry first.
                    nMON_InvoiceAmount = nMON_TransferredAmount
                    sMON_InvoiceCurrency = sMON_TransferCurrency
                    bAmountSetInvoice = True
                    nMON_OriginallyPaidAmount = Val(vbEDI_utils.GetPropValue("payment/mon_invoiceamount", oSEQ, oEDIMapping, 0))
                    If oCargo.Bank = BabelFiles.Bank.Danske_Bank_NO Then
                        sMON_OriginallyPaidCurrency = vbEDI_utils.GetPropValue("payment/mon_invoicecurrency2", oSEQ, oEDIMapping, 0)
                        If EmptyString(sMON_OriginallyPaidCurrency) Then
                            sMON_OriginallyPaidCurrency = vbEDI_utils.GetPropValue("payment/mon_invoicecurrency", oSEQ, oEDIMapping, 0)
                        End If
                    Else
                        sMON_OriginallyPaidCurrency = vbEDI_utils.GetPropValue("payment/mon_invoicecurrency", oSEQ, oEDIMapping, 0)
                    End If
                    ' A zero originally paid amount falls back to the transferred amount only for
                    ' ZenmeTro.
                    If nMON_OriginallyPaidAmount = 0 Then
                        If oCargo.Bank = BabelFiles.Bank.ZenmeTro Then
                            nMON_OriginallyPaidAmount = nMON_TransferredAmount
                        End If
                    End If

                End If

                ' For PAYMUL the currencies are taken only when exactly three characters long, so
                ' an empty or malformed value leaves the field as it was before the call.
                If iImportFormat = BabelFiles.FileType.PelnoVik_PAYMUL Then
                    nMON_InvoiceAmount = Val(vbEDI_utils.GetPropValue("payment/mon_invoiceamount", oSEQ, oEDIMapping, 0))
                    bAmountSetInvoice = True
                    sCLE = vbEDI_utils.GetPropValue("payment/mon_transfercurrency", oSEQ, oEDIMapping, 0)
                    If Len(sCLE) = 3 Then
                        sMON_TransferCurrency = sCLE
                    End If
                    sCLE = vbEDI_utils.GetPropValue("payment/mon_invoicecurrency", oSEQ, oEDIMapping, 0)
                    If Len(sCLE) = 3 Then
                        sMON_InvoiceCurrency = sCLE
                    End If

                    sBANK_Name = vbEDI_utils.GetPropValue("payment/bank_name", oSEQ, oEDIMapping, 0)
                    sBANK_CountryCode = vbEDI_utils.GetPropValue("payment/bank_countrycode", oSEQ, oEDIMapping, 0)
                    If Len(sBANK_CountryCode) > 2 Then
                        sBANK_CountryCode = Left(sBANK_CountryCode, 2)
                    End If
                    sBANK_SWIFTCode = vbEDI_utils.GetPropValue("payment/bank_swiftcode", oSEQ, oEDIMapping, 0)
                    ' Any BIC sets the branch type to SWIFT. When no bank country was read,
                    ' positions 5 and 6 of a BIC longer than six characters supply it.
                    If Len(sBANK_SWIFTCode) > 0 Then
                        eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                        If Len(sBANK_CountryCode) = 0 Then
                            If Len(sBANK_SWIFTCode) > 6 Then
                                sBANK_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
                            End If
                        End If
                    End If
                    sBANK_BranchNo = vbEDI_utils.GetPropValue("payment/bank_branchno", oSEQ, oEDIMapping, 0)
                    ' A branch number changes the branch type according to a qualifier. When the
                    ' first qualifier read is "5", a second mapping entry is read instead. Each
                    ' qualifier listed below also forces the bank country, overriding one taken
                    ' from the BIC. Any other qualifier keeps the SWIFT type set above when a BIC
                    ' was present.
                    If Len(sBANK_BranchNo) > 0 Then
                        'OPPTER-5615
                        sCode = vbEDI_utils.GetPropValue("payment/bank_branchtype2", oSEQ, oEDIMapping, 0)
                        If sCode = "5" Then
                            sCode = vbEDI_utils.GetPropValue("payment/bank_branchtype22", oSEQ, oEDIMapping, 0)
                        End If
                        Select Case sCode
                            Case "19"
                                eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                                sBANK_CountryCode = "US"
                            Case "114"
                                eBANK_BranchType = BabelFiles.BankBranchType.US_ABA
                                sBANK_CountryCode = "US"
                            Case "131"
                                eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                                sBANK_CountryCode = "DE"
                            Case "133"
                                eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                                sBANK_CountryCode = "GB"
                            Case "137"
                                eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl_Austria
                                sBANK_CountryCode = "AT"
                            Case Else

                                'Do nothing

                        End Select
                    End If

                ElseIf iImportFormat = BabelFiles.FileType.PelnoVik_DEBMUL Then

                    ' DEBMUL sets status "02" whatever status the file gave; the Else branch below
                    ' does the same.
                    sStatusCode = "02"

                    nMON_InvoiceAmount = Val(vbEDI_utils.GetPropValue("payment/mon_invoiceamount", oSEQ, oEDIMapping, 0))
                    bAmountSetInvoice = True
                    sCLE = vbEDI_utils.GetPropValue("payment/mon_invoicecurrency", oSEQ, oEDIMapping, 0)
                    If Len(sCLE) = 3 Then
                        sMON_InvoiceCurrency = sCLE
                    End If
                    nMON_AccountAmount = Val(vbEDI_utils.GetPropValue("payment/mon_accountamount", oSEQ, oEDIMapping, 0))
                    sCLE = vbEDI_utils.GetPropValue("payment/mon_accountcurrency", oSEQ, oEDIMapping, 0)
                    If Len(sCLE) = 3 Then
                        sMON_AccountCurrency = sCLE
                    End If
                    nMON_TransferredAmount = Val(vbEDI_utils.GetPropValue("payment/mon_transferredamount", oSEQ, oEDIMapping, 0))
                    bAmountSetTransferred = True
                    sCLE = vbEDI_utils.GetPropValue("payment/mon_transfercurrency", oSEQ, oEDIMapping, 0)
                    If Len(sCLE) = 3 Then
                        sMON_TransferCurrency = sCLE
                    End If

                    nMON_OriginallyPaidAmount = Val(vbEDI_utils.GetPropValue("payment/mon_originallypaidamount", oSEQ, oEDIMapping, 0))
                    bAmountSetTransferred = True
                    sCLE = vbEDI_utils.GetPropValue("payment/mon_originallypaidcurrency", oSEQ, oEDIMapping, 0)
                    If Len(sCLE) = 3 Then
                        sMON_OriginallyPaidCurrency = sCLE
                    End If

                    ' The invoice currency takes the transfer currency, or sCurrency when both are
                    ' empty; then the transfer currency takes the invoice currency. Example:
                    ' invoice empty and transfer "EUR" gives EUR for both, and both empty gives
                    ' sCurrency for both. The same pair of checks is repeated in the Else branch.
                    If Len(sMON_InvoiceCurrency) = 0 Then
                        If Len(sMON_TransferCurrency) = 0 Then
                            sMON_InvoiceCurrency = sCurrency
                        Else
                            sMON_InvoiceCurrency = sMON_TransferCurrency
                        End If
                    End If
                    If Len(sMON_TransferCurrency) = 0 Then
                        If Len(sMON_InvoiceCurrency) = 0 Then
                            sMON_TransferCurrency = sCurrency
                        Else
                            sMON_TransferCurrency = sMON_InvoiceCurrency
                        End If
                    End If


                    ' For these banks an account exchange rate is used only when the field is
                    ' present and not "0", with a comma turned into a point before Val. Otherwise
                    ' nMON_AccountExchRate keeps the value it held before.
                    If oCargo.Bank = BabelFiles.Bank.SEB_NO Or oCargo.Bank = BabelFiles.Bank.SEB_SE Then
                        'For some reason we get an AccountExchRate on DEBMUL.
                        'But only if there are more than one invoice on the payment
                        sCLE = ""
                        sCLE = vbEDI_utils.GetPropValue("payment/mon_accountexchrate", oSEQ, oEDIMapping, 0)
                        If Not EmptyString(sCLE) Then
                            If Trim(sCLE) <> "0" Then
                                sCLE = Replace(sCLE, ",", ".")
                                nMON_AccountExchRate = Val(sCLE)
                            End If
                        End If

                    ElseIf oCargo.Bank = BabelFiles.Bank.Danske_Bank_NO Or oCargo.Bank = BabelFiles.Bank.Danske_Bank_dk Then
                        sCLE = ""
                        sCLE = vbEDI_utils.GetPropValue("payment/mon_accountexchrate", oSEQ, oEDIMapping, 0)
                        If Not EmptyString(sCLE) Then
                            If Trim(sCLE) <> "0" Then
                                sCLE = Replace(sCLE, ",", ".")
                                nMON_AccountExchRate = Val(sCLE)
                            End If
                        End If
                    Else
                        ' Banks not listed read the rate straight through Val, with no check for
                        ' "0" and no comma replacement.
                        nMON_AccountExchRate = Val(vbEDI_utils.GetPropValue("payment/mon_accountexchrate", oSEQ, oEDIMapping, 0))
                    End If

                End If

                sSTATEBANK_Code = Trim(vbEDI_utils.GetPropValue("payment/statebankcode", oSEQ, oEDIMapping, 0))
                sSTATEBANK_Text = Trim(vbEDI_utils.GetPropValue("payment/statebanktext", oSEQ, oEDIMapping, 0))
            Else 'Payment coming from a debet file (type D)

                ' For PAYMUL the status is set to "00". Only the invoice amount is read, and the
                ' two currencies fall back to each other and then to sCurrency.
                If iImportFormat = BabelFiles.FileType.PelnoVik_PAYMUL Then
                    nMON_InvoiceAmount = Val(vbEDI_utils.GetPropValue("payment/mon_invoiceamount", oSEQ, oEDIMapping, 0))
                    bAmountSetInvoice = True
                    sStatusCode = "00"
                    sMON_TransferCurrency = vbEDI_utils.GetPropValue("payment/mon_transfercurrency", oSEQ, oEDIMapping, 0)
                    sMON_InvoiceCurrency = vbEDI_utils.GetPropValue("payment/mon_invoicecurrency", oSEQ, oEDIMapping, 0)
                    If Len(sMON_InvoiceCurrency) = 0 Then
                        If Len(sMON_TransferCurrency) = 0 Then
                            sMON_InvoiceCurrency = sCurrency
                        Else
                            sMON_InvoiceCurrency = sMON_TransferCurrency
                        End If
                    End If
                    If Len(sMON_TransferCurrency) = 0 Then
                        If Len(sMON_InvoiceCurrency) = 0 Then
                            sMON_TransferCurrency = sCurrency
                        Else
                            sMON_TransferCurrency = sMON_InvoiceCurrency
                        End If
                    End If
                ElseIf iImportFormat = BabelFiles.FileType.PelnoVik_DEBMUL Then
                    nMON_InvoiceAmount = Val(vbEDI_utils.GetPropValue("payment/mon_invoiceamount", oSEQ, oEDIMapping, 0))
                    bAmountSetInvoice = True
                    sMON_InvoiceCurrency = vbEDI_utils.GetPropValue("payment/mon_invoicecurrency", oSEQ, oEDIMapping, 0)

                    sStatusCode = "02"

                    nMON_AccountAmount = Val(vbEDI_utils.GetPropValue("payment/mon_accountamount", oSEQ, oEDIMapping, 0))
                    sMON_AccountCurrency = vbEDI_utils.GetPropValue("payment/mon_accountcurrency", oSEQ, oEDIMapping, 0)

                    nMON_TransferredAmount = Val(vbEDI_utils.GetPropValue("payment/mon_transferredamount", oSEQ, oEDIMapping, 0))
                    bAmountSetTransferred = True
                    sMON_TransferCurrency = vbEDI_utils.GetPropValue("payment/mon_transfercurrency", oSEQ, oEDIMapping, 0)

                    If Len(sMON_InvoiceCurrency) = 0 Then
                        If Len(sMON_TransferCurrency) = 0 Then
                            sMON_InvoiceCurrency = sCurrency
                        Else
                            sMON_InvoiceCurrency = sMON_TransferCurrency
                        End If
                    End If
                    If Len(sMON_TransferCurrency) = 0 Then
                        If Len(sMON_InvoiceCurrency) = 0 Then
                            sMON_TransferCurrency = sCurrency
                        Else
                            sMON_TransferCurrency = sMON_InvoiceCurrency
                        End If
                    End If
                Else
                    'OPPTER-6148
                    sMON_LocalCurrency = sCurrency
                    ' Remaining formats, in practice CREMUL: the local currency is set from
                    ' sCurrency before the bank override below, so it keeps the header or
                    ' bank-derived currency even when the cargo currency replaces sCurrency.
                    nMON_AccountAmount = Val(vbEDI_utils.GetPropValue("payment/mon_accountamount", oSEQ, oEDIMapping, 0))
                    sMON_AccountCurrency = vbEDI_utils.GetPropValue("payment/mon_accountcurrency", oSEQ, oEDIMapping, 0)
                    ' For this bank a cargo currency, when present, replaces sCurrency, so the
                    ' account and transfer currency fallbacks below use it.
                    If oCargo.Bank = BabelFiles.Bank.ZenmeTro Then
                        If Not EmptyString(oCargo.MONCurrency) Then
                            sCurrency = Trim(oCargo.MONCurrency)
                        End If
                    End If
                    If Len(sMON_AccountCurrency) = 0 Then
                        sMON_AccountCurrency = sCurrency
                    End If
                    nMON_TransferredAmount = Val(vbEDI_utils.GetPropValue("payment/mon_transferredamount", oSEQ, oEDIMapping, 0))
                    bAmountSetTransferred = True
                    ' The transfer currency tries two mapping entries before falling back to
                    ' sCurrency.
                    sMON_TransferCurrency = vbEDI_utils.GetPropValue("payment/mon_transfercurrency", oSEQ, oEDIMapping, 1)
                    If Len(sMON_TransferCurrency) = 0 Then
                        sMON_TransferCurrency = vbEDI_utils.GetPropValue("payment/mon_transfercurrency2", oSEQ, oEDIMapping, 1)
                    End If
                    If Len(sMON_TransferCurrency) = 0 Then
                        sMON_TransferCurrency = sCurrency
                    End If
                    ' The invoice amount and currency are the transferred ones. For banks other
                    ' than the one tested below, a zero originally paid amount falls back to the
                    ' transferred amount, and an empty currency to the transfer currency.
                    nMON_InvoiceAmount = nMON_TransferredAmount
                    bAmountSetInvoice = True
                    sMON_InvoiceCurrency = sMON_TransferCurrency
                    If oCargo.Bank = BabelFiles.Bank.SEB_NO Then
                        nMON_OriginallyPaidAmount = Val(vbEDI_utils.GetPropValue("payment/mon_invoiceamount_do", oSEQ, oEDIMapping, 0))
                        sMON_OriginallyPaidCurrency = vbEDI_utils.GetPropValue("payment/mon_invoicecurrency_do", oSEQ, oEDIMapping, 0)
                    Else
                        nMON_OriginallyPaidAmount = Val(vbEDI_utils.GetPropValue("payment/mon_invoiceamount", oSEQ, oEDIMapping, 0))
                        If nMON_OriginallyPaidAmount = 0 Then
                            nMON_OriginallyPaidAmount = nMON_TransferredAmount
                        End If
                        sMON_OriginallyPaidCurrency = vbEDI_utils.GetPropValue("payment/mon_invoicecurrency", oSEQ, oEDIMapping, 1)
                        If Len(sMON_OriginallyPaidCurrency) = 0 Then
                            sMON_OriginallyPaidCurrency = sMON_TransferCurrency
                        End If
                    End If
                    ' An account amount of 0 is replaced by the transferred amount, so amount
                    ' fields that are zero or absent from the file end up equal to the transferred
                    ' amount.
                    If nMON_AccountAmount = 0 Then
                        nMON_AccountAmount = nMON_TransferredAmount
                    End If
                End If
            End If

            ' For these two banks the charge-who code is read directly, and the charge amount and
            ' currency only when a code is present.
            If oCargo.Bank = BabelFiles.Bank.Miderel_NO Or oCargo.Bank = BabelFiles.Bank.Miderel_eGateway Then
                sChargeWho = vbEDI_utils.GetPropValue("payment/mon_chargewho", oSEQ, oEDIMapping, 0)
                If Len(sChargeWho) <> 0 Then
                    ' Code 13 sets both charge flags, 14 only the domestic one, 15 neither. Any
                    ' other non-empty code leaves both flags as they were.
                    If sChargeWho = "13" Then
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = True
                    ElseIf sChargeWho = "14" Then
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = False
                    ElseIf sChargeWho = "15" Then
                        bMON_ChargeMeDomestic = False
                        bMON_ChargeMeAbroad = False
                    End If
                    nMON_ChargesAmount = Val(vbEDI_utils.GetPropValue("payment/mon_chargesamount", oSEQ, oEDIMapping, 0))
                    sMON_ChargesCurrency = vbEDI_utils.GetPropValue("payment/mon_chargescurrency", oSEQ, oEDIMapping, 0)
                End If
            Else
                ' Other banks prefer the ALC charge fields. A zero ALC amount falls back to the
                ' ordinary charge amount and currency.
                nMON_ChargesAmount = Val(vbEDI_utils.GetPropValue("payment/mon_chargesALCamount", oSEQ, oEDIMapping, 0))
                ' Only use mon_chargesALC if we have a value used. Otherwise use mon_charges
                If nMON_ChargesAmount <> 0 Then
                    ' For this receiving BIC and a pay type other than I, the ALC amount is kept,
                    ' but its currency is not read and no deduction is made.
                    If sBANK_I_SWIFTCode = "DNBAFIHX" And sPayType <> "I" Then
                        ' OPPTER-7856 Danske Bank FI insists on deleting for DEBMUL
                    Else
                        sMON_ChargesCurrency = vbEDI_utils.GetPropValue("payment/mon_chargesALCcurrency", oSEQ, oEDIMapping, 0)
                        sChargeWho = vbEDI_utils.GetPropValue("payment/mon_chargeALCwho", oSEQ, oEDIMapping, 0)

                        ' Example: a charge of 50 with code 30 and no currency, or the invoice
                        ' currency, turns a transferred amount of 1000 into 950 and an invoice
                        ' amount of 1000 into 950. A charge in another currency leaves both
                        ' amounts untouched.
                        If sChargeWho = "30" Then
                            If EmptyString(sMON_ChargesCurrency) Or sMON_ChargesCurrency = sMON_InvoiceCurrency Then
                                nMON_TransferredAmount = nMON_TransferredAmount - nMON_ChargesAmount
                                nMON_InvoiceAmount = nMON_InvoiceAmount - nMON_ChargesAmount
                            End If
                        End If
                    End If
                    'Else use charges
                Else
                    nMON_ChargesAmount = Val(vbEDI_utils.GetPropValue("payment/mon_chargesamount", oSEQ, oEDIMapping, 0))
                    sMON_ChargesCurrency = vbEDI_utils.GetPropValue("payment/mon_chargescurrency", oSEQ, oEDIMapping, 0)
                End If
                ' The charge-who code is read again for these banks. For CREMUL, 13 sets both
                ' flags True and 15 both False; the other formats treat 13 and 15 the other way
                ' round. An empty code gives domestic True and abroad False in both cases.
                sChargeWho = vbEDI_utils.GetPropValue("payment/mon_chargewho", oSEQ, oEDIMapping, 0)
                If iImportFormat = BabelFiles.FileType.PelnoVik_CREMUL Then
                    If Len(sChargeWho) <> 0 Then
                        If sChargeWho = "13" Then
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = True
                        ElseIf sChargeWho = "14" Then
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = False
                        ElseIf sChargeWho = "15" Then
                            bMON_ChargeMeDomestic = False
                            bMON_ChargeMeAbroad = False
                        End If
                    Else
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = False
                    End If
                Else
                    ' For formats other than CREMUL, 13 clears both flags and 15 sets both. A code
                    ' not listed here leaves the flags unchanged.
                    If Len(sChargeWho) <> 0 Then
                        If sChargeWho = "13" Then
                            bMON_ChargeMeDomestic = False
                            bMON_ChargeMeAbroad = False
                        ElseIf sChargeWho = "14" Then
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = False
                        ElseIf sChargeWho = "15" Then
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = True
                        End If
                    Else
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = False
                    End If
                End If
            End If

            'If profile in use, check account prefix against profile
            If bProfileInUse Then
                ' The account check again, now after the payment fields are read. It always passes
                ' I_Account, unlike the BANSTA path, which substitutes "1" when the account is
                ' empty.
                iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False) 'OPPTER-10893 Added optional parameter bThrowError 
            End If

            ' Chooses oNodes, the remittance groups that become invoices. The group attributes are
            ' matched with a leading space, as in ' 21', so the mapping must write the group
            ' numbers padded that way.
            Select Case sFormatType
                Case "CREMUL"
                    bGroupsInFormat = False
                    ' Pay code 629 takes the group 21 nodes nested one level under the sequence's
                    ' groups.
                    If sPayCode = "629" Then
                        'Structured payment, read the remittance groups
                        oNodes = oSEQ.selectNodes("GROUP/GROUP[@group = ' 21']")
                    Else
                        oNodes = oSEQ.selectNodes("GROUP/GROUP[@group = ' 21']")
                        ' When no nested group 21 exists, the top-level group 20 nodes are used
                        ' instead, and bGroupsInFormat records this so the mode detection below
                        ' picks UNSTRUCTURED20.
                        If oNodes.length = 0 Then
                            'Miderel Sweden SEKSTR11
                            oNodes = oSEQ.selectNodes("GROUP[@group = ' 20']")
                            bGroupsInFormat = True
                        Else
                            ' For this bank, pay type D in SEK marks the payment so that the
                            ' bank-list branch below builds one invoice holding all the amounts
                            ' and turns each group into text lines.
                            If oCargo.Bank = BabelFiles.Bank.Danske_Bank_dk Then
                                If sPayType = "D" And sMON_InvoiceCurrency = "SEK" Then
                                    ' need a special treatment for this file, to handle also MONvalues in the ftx-record
                                    sEDIStructure = "STRUCTUREDWITHOUTAMOUNT"
                                End If
                            End If

                        End If
                    End If
                Case "PAYMUL"
                    ' Find out if we have a DISPO-child in LIN 16. i.e not for really structured payments
                    oNode = oSEQ.selectSingleNode("GROUP[@group = ' 16']/PRC")
                    ' A PRC of 8 in the first group 16 sets the pay code to 629 before the nodes
                    ' are chosen, replacing any code mapped earlier.
                    If Not oNode Is Nothing Then
                        If oNode.nodeTypedValue = "8" Then
                            'May be a structured invoice
                            sPayCode = "629"
                        End If
                    End If

                    If sPayCode = "629" Then
                        oNodes = oSEQ.selectNodes("GROUP/GROUP[@group = ' 17']")
                    Else
                        oNodes = oSEQ.selectNodes("GROUP[@group = ' 16']")
                    End If
                    ' For these special settings, when exactly one group is found and it has
                    ' exactly one child node, the nested group '999' nodes are used instead.
                    If Left(oCargo.Special, 16) = "VALROBEX_PAIN001" Then
                        ' New 30.08.2019
                        ' no specific PayCode, it's regulated in Modulus check
                        ' Due to the limitation in Mapping concerning mandatory fields, we can get into
                        ' a problem if the file includes ONLY GROUP 12 of pain.008
                        If oNodes.length = 1 Then
                            If Not oNodes.item(0).hasChildNodes Then
                                If oNodes.item(0).childNodes.length = 1 Then
                                    oNodes = oSEQ.selectNodes("GROUP/GROUP[@group = '999']")
                                End If
                            Else
                                If oNodes.item(0).childNodes.length = 1 Then
                                    oNodes = oSEQ.selectNodes("GROUP/GROUP[@group = '999']")
                                End If
                            End If

                        End If
                    End If
                ' DEBMUL uses the same node choice as PAYMUL, without the PRC check.
                Case "DEBMUL"
                    If sPayCode = "629" Then
                        oNodes = oSEQ.selectNodes("GROUP/GROUP[@group = ' 17']")
                    Else
                        oNodes = oSEQ.selectNodes("GROUP[@group = ' 16']")
                    End If
            End Select

            ' 629 path: one invoice per remittance node, each read by ImportEDI in STRUCTURED
            ' mode, followed by a check of the totals. With no nodes at all, one invoice carries
            ' the payment amounts instead.
            If sPayCode = "629" Then
                'A structured payment
                If oNodes.length = 0 Then
                    'A structured payment without any invoicerecords

                    oInvoice = oInvoices.Add("")
                    ' This invoice gets the payment's amounts, references and status directly,
                    ' since there is no node for ImportEDI to read.
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.Cargo = oCargo
                    oInvoice.StatusCode = sStatusCode
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                    oInvoice.REF_Bank = sREF_Bank1
                    oInvoice.REF_Own = sREF_Own

                    If sPayType = "I" Then
                        oInvoice.STATEBANK_Code = sSTATEBANK_Code
                        oInvoice.STATEBANK_Text = sSTATEBANK_Text
                    End If

                    'Insert the text_I_statement as freetext
                    If Len(sText_I_Statement) > 0 Then
                        sTmp = sText_I_Statement
                        ' The statement text is stored as freetexts of at most 40 characters with
                        ' qualifier 2; a 95-character text gives pieces of 40, 40 and 15. The same
                        ' loop recurs in every branch that builds a single invoice.
                        Do While Len(sTmp) > 0
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Qualifier = "2"
                            If Len(sTmp) > 40 Then
                                oFreeText.Text = Left(sTmp, 40)
                                sTmp = Right(sTmp, Len(sTmp) - 40)
                            Else
                                oFreeText.Text = Mid(sTmp, 1, Len(sTmp))
                                sTmp = ""
                            End If
                        Loop
                    End If

                Else

                    ' Each invoice gets the shared links, references and status before ImportEDI
                    ' reads the node's own amounts and texts. bReturnValue keeps only the result
                    ' of the last call.
                    For counter = 0 To oNodes.length - 1
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.Cargo = oCargo
                        oInvoice.REF_Bank = sREF_Bank1
                        oInvoice.REF_Own = sREF_Own
                        oInvoice.StatusCode = sStatusCode
                        oInvoice.ImportFormat = iImportFormat
                        If sPayType = "I" Then
                            oInvoice.STATEBANK_Code = sSTATEBANK_Code
                            oInvoice.STATEBANK_Text = sSTATEBANK_Text
                        End If
                        oInvoice.CargoFTX = sText_I_Statement
                        ' The statement text goes to CargoFTX rather than to freetexts, so
                        ' ImportEDI is the one that uses it.
                        bReturnValue = oInvoice.ImportEDI(oNodes.item(counter), oEDIMapping, "STRUCTURED")

                    Next counter

                    'If sum assigned to each invoice <> amount of whole transfer file,
                    'set the whole amount to 601-payment, with all freetexts assigned (from the 629-payments)
                    nAmount = 0
                    ' Sums the invoice amounts of every invoice in the collection to compare with
                    ' the payment's invoice amount.
                    For Each oInvoice In oInvoices
                        nAmount = nAmount + oInvoice.MON_InvoiceAmount
                    Next oInvoice

                    ' A mismatch drops the per-invoice split. Example: invoices of 300 and 200
                    ' against a payment of 600 lead to one merged invoice of 600.
                    If nAmount <> nMON_InvoiceAmount Then
                        'Collect all freetexts in aTexts()
                        counter = 0
                        ' Every freetext of every invoice is copied into aTexts in order, growing
                        ' the array by one element each time.
                        For Each oInvoice In oInvoices
                            For Each oFreeText In oInvoice.Freetexts
                                ReDim Preserve aTexts(counter)
                                aTexts(counter) = oFreeText.Text
                                counter = counter + 1
                            Next oFreeText
                        Next oInvoice
                        'Delete all invoices
                        oInvoices = Nothing
                        ' Replacing the collection discards every invoice with its references and
                        ' ImportEDI data; only the texts saved in aTexts survive.
                        oInvoices = New Invoices
                        'Then add a new Invoice, for all money
                        oInvoice = oInvoices.Add("")
                        ' The merged invoice holds the whole payment amounts. The saved texts are
                        ' added with qualifier 1, and the statement text is added again as
                        ' qualifier 2 pieces after them. The pay code then becomes 601, so the
                        ' checks near the end of the function no longer see 629.
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.Cargo = oCargo
                        oInvoice.StatusCode = sStatusCode
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                        oInvoice.REF_Bank = sREF_Bank1
                        oInvoice.REF_Own = sREF_Own
                        ' Array_IsEmpty guards the UBound call for the case where no invoice had
                        ' any freetext.
                        If Not Array_IsEmpty(aTexts) Then
                            For counter = 0 To UBound(aTexts)
                                oFreeText = oInvoice.Freetexts.Add("")
                                oFreeText.Text = aTexts(counter)
                                oFreeText.Qualifier = "1"
                            Next counter
                        End If

                        If sPayType = "I" Then
                            oInvoice.STATEBANK_Code = sSTATEBANK_Code
                            oInvoice.STATEBANK_Text = sSTATEBANK_Text
                        End If
                        'Insert the text_I_statement as freetext
                        If Len(sText_I_Statement) > 0 Then
                            sTmp = sText_I_Statement
                            Do While Len(sTmp) > 0
                                oFreeText = oInvoice.Freetexts.Add("")
                                oFreeText.Qualifier = "2"
                                If Len(sTmp) > 40 Then
                                    oFreeText.Text = Left(sTmp, 40)
                                    sTmp = Right(sTmp, Len(sTmp) - 40)
                                Else
                                    oFreeText.Text = Mid(sTmp, 1, Len(sTmp))
                                    sTmp = ""
                                End If
                            Loop
                        End If

                        'Then we change the paymentcode:
                        sPayCode = "601"

                    End If

                End If

            Else
                ' Non-629 path, split by format and, for CREMUL, by bank.
                Select Case iImportFormat
                    Case BabelFiles.FileType.PelnoVik_CREMUL
                        ' bStructuredInvoiceAdded records whether a structured invoice has been
                        ' created in this loop. Once one exists, unstructured groups only add
                        ' their FTX text to the last invoice.
                        bStructuredInvoiceAdded = False
                        Select Case oCargo.Bank
                            Case BabelFiles.Bank.DnBNOR_INPS
                                ' With no remittance groups, one invoice holds the payment amounts
                                ' and the statement text.
                                If oNodes.length = 0 Then
                                    'No PaymentRemittance informations - one single invoice
                                    oInvoice = oInvoices.Add("")
                                    oInvoice.objFile = oFile
                                    oInvoice.VB_Profile = oProfile
                                    oInvoice.Cargo = oCargo
                                    oInvoice.StatusCode = sStatusCode
                                    oInvoice.ImportFormat = iImportFormat
                                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                    oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                                    oInvoice.REF_Bank = sREF_Bank1
                                    oInvoice.REF_Own = sREF_Own

                                    If sPayType = "I" Then
                                        oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                        oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                    End If

                                    'Insert the text_I_statement as freetext
                                    If Len(sText_I_Statement) > 0 Then
                                        sTmp = sText_I_Statement
                                        Do While Len(sTmp) > 0
                                            oFreeText = oInvoice.Freetexts.Add("")
                                            oFreeText.Qualifier = "2"
                                            If Len(sTmp) > 40 Then
                                                oFreeText.Text = Left(sTmp, 40)
                                                sTmp = Right(sTmp, Len(sTmp) - 40)
                                            Else
                                                oFreeText.Text = Mid(sTmp, 1, Len(sTmp))
                                                sTmp = ""
                                            End If
                                        Loop
                                    End If
                                Else
                                    ' For each group the mode passed to ImportEDI is chosen. A MOA
                                    ' child means STRUCTURED. Otherwise a PRC of 11 in the group
                                    ' or, when it has none, in its parent means UNSTRUCTURED, or
                                    ' UNSTRUCTURED20 when group 20 nodes were taken. Any other PRC
                                    ' means STRUCTURED, and no PRC anywhere means UNSTRUCTURED.
                                    For counter = 0 To oNodes.length - 1
                                        'Find what qualifier we have
                                        sEDIStructure = ""
                                        oNode = oNodes.item(counter).selectSingleNode("MOA")
                                        If Not oNode Is Nothing Then
                                            sEDIStructure = "STRUCTURED"
                                            oNode = Nothing
                                        Else
                                            oNode = oNodes.item(counter).selectSingleNode("PRC")
                                            If Not oNode Is Nothing Then
                                                If oNode.text = "11" Then
                                                    If bGroupsInFormat Then
                                                        sEDIStructure = "UNSTRUCTURED20"
                                                        ' Only when the PRC sits in the group itself does
                                                        ' UNSTRUCTURED20 also change the pay code to 601;
                                                        ' the parent-node check below leaves the code alone.
                                                        sPayCode = "601" 'OPPTER-6376
                                                    Else
                                                        sEDIStructure = "UNSTRUCTURED"
                                                    End If
                                                Else
                                                    sEDIStructure = "STRUCTURED"
                                                End If
                                                oNode = Nothing
                                            Else
                                                oNode = oNodes.item(counter).parentNode.selectSingleNode("PRC")
                                                If Not oNode Is Nothing Then
                                                    If oNode.text = "11" Then
                                                        If bGroupsInFormat Then
                                                            sEDIStructure = "UNSTRUCTURED20"
                                                        Else
                                                            sEDIStructure = "UNSTRUCTURED"
                                                        End If
                                                    Else
                                                        sEDIStructure = "STRUCTURED"
                                                    End If
                                                    oNode = Nothing
                                                Else
                                                    sEDIStructure = "UNSTRUCTURED"
                                                End If
                                            End If
                                        End If

                                        ' These four pay codes import every group in STRUCTURED
                                        ' mode, whatever mode was found above.
                                        If sPayCode = "510" Or sPayCode = "518" Or sPayCode = "611" Or sPayCode = "612" Then

                                            oInvoice = oInvoices.Add("")
                                            oInvoice.objFile = oFile
                                            oInvoice.VB_Profile = oProfile
                                            oInvoice.Cargo = oCargo
                                            oInvoice.REF_Bank = sREF_Bank1
                                            oInvoice.REF_Own = sREF_Own
                                            oInvoice.StatusCode = sStatusCode
                                            oInvoice.ImportFormat = iImportFormat

                                            If sPayType = "I" Then
                                                oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                                oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                            End If
                                            oInvoice.CargoFTX = sText_I_Statement
                                            bReturnValue = oInvoice.ImportEDI(oNodes.item(counter), oEDIMapping, "STRUCTURED")
                                            ' With code 510, the avtalegiro reference is compared
                                            ' with the Unique_Id that ImportEDI has just set. A
                                            ' non-empty match changes the code to 515, so later
                                            ' groups in the loop fall into the Else branch.
                                            If sPayCode = "510" Then
                                                ' get avsender referanse from post 1, and compare with KID from invoice
                                                ' If the same, then proprietary payment, use code 515
                                                sTmp = ""
                                                sTmp = vbEDI_utils.GetPropValue("payment/ref_avtalegiro", oSEQ, oEDIMapping, 1)
                                                ' An empty reference never matches, even when the
                                                ' invoice's Unique_Id is empty too.
                                                If sTmp = oInvoice.Unique_Id And Not EmptyString(sTmp) Then
                                                    sPayCode = "515"
                                                End If
                                            End If
                                            ' With the code still 510, an invoice that ImportEDI
                                            ' left at zero gets the payment's invoice and
                                            ' transferred amounts.
                                            If oCargo.Bank = BabelFiles.Bank.DnBNOR_INPS Then
                                                If sPayCode = "510" Then
                                                    'If maximum one paymentrecord
                                                    If oInvoice.MON_InvoiceAmount = 0 Then
                                                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                                        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' An unstructured group that comes before any
                                            ' structured invoice produces one invoice read from
                                            ' the group's parent node, with the transferred amount
                                            ' set as its invoice amount.
                                            If sEDIStructure = "UNSTRUCTURED" Or sEDIStructure = "UNSTRUCTURED20" Then
                                                If Not bStructuredInvoiceAdded Then
                                                    oInvoice = oInvoices.Add("")
                                                    oInvoice.objFile = oFile
                                                    oInvoice.VB_Profile = oProfile
                                                    oInvoice.Cargo = oCargo
                                                    oInvoice.REF_Bank = sREF_Bank1
                                                    oInvoice.REF_Own = sREF_Own
                                                    oInvoice.StatusCode = sStatusCode
                                                    oInvoice.ImportFormat = iImportFormat
                                                    If sPayType = "I" Then
                                                        oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                                        oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                                    End If
                                                    oInvoice.CargoFTX = sText_I_Statement
                                                    '12.01.2007 Addet next line
                                                    oInvoice.MON_InvoiceAmount = nMON_TransferredAmount
                                                    ' The parent node is imported rather than the group
                                                    ' itself, so that ImportEDI reads the text of every
                                                    ' group under it.
                                                    bReturnValue = oInvoice.ImportEDI(oNodes.item(counter).parentNode, oEDIMapping, sEDIStructure)
                                                    ' Exit For stops the loop after this invoice, so the
                                                    ' remaining groups are not visited.
                                                    Exit For
                                                Else
                                                    'Seems like the rest is in freetext/elements within FTX, group 22
                                                    oGroupNodeList = oNodes.item(counter).selectNodes("FTX")
                                                    ' Invoices is a 1-based collection, so Count
                                                    ' addresses the last invoice added, which receives
                                                    ' the FTX text in 40-character freetexts with no
                                                    ' qualifier.
                                                    oInvoice = Me.Invoices.Item(Me.Invoices.Count)
                                                    For nInnerItem = 0 To oGroupNodeList.length - 1
                                                        sTmp = vbEDI_utils.GetPropValue("freetext/text", oGroupNodeList.item(nInnerItem).parentNode, oEDIMapping, 0)
                                                        Do While Len(sTmp) > 0
                                                            oFreeText = oInvoice.Freetexts.Add("")
                                                            If Len(sTmp) > 40 Then
                                                                oFreeText.Text = Left(sTmp, 40)
                                                                sTmp = Right(sTmp, Len(sTmp) - 40)
                                                            Else
                                                                oFreeText.Text = Mid(sTmp, 1, Len(sTmp))
                                                                sTmp = ""
                                                            End If
                                                        Loop
                                                    Next nInnerItem

                                                End If
                                            Else
                                                oInvoice = oInvoices.Add("")
                                                oInvoice.objFile = oFile
                                                oInvoice.VB_Profile = oProfile
                                                oInvoice.Cargo = oCargo
                                                oInvoice.REF_Bank = sREF_Bank1
                                                oInvoice.REF_Own = sREF_Own
                                                oInvoice.StatusCode = sStatusCode
                                                oInvoice.ImportFormat = iImportFormat
                                                If sPayType = "I" Then
                                                    oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                                    oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                                End If
                                                oInvoice.CargoFTX = sText_I_Statement
                                                'From 28.02.2006
                                                If oNodes.length = 1 Then
                                                    ' With exactly one group, the invoice amount is set
                                                    ' to the transferred amount before ImportEDI, which
                                                    ' may still replace it from the node.
                                                    oInvoice.MON_InvoiceAmount = nMON_TransferredAmount
                                                End If
                                                bReturnValue = oInvoice.ImportEDI(oNodes.item(counter), oEDIMapping, sEDIStructure)
                                                ' Marks that later unstructured groups must append
                                                ' text to this invoice rather than create one of
                                                ' their own.
                                                bStructuredInvoiceAdded = True
                                            End If
                                        End If

                                    Next counter
                                End If

                            ' The banks listed share this logic. The STRUCTUREDWITHOUTAMOUNT case
                            ' set during node selection is handled first; the rest matches the
                            ' branch above without the parent-node PRC check.
                            Case BabelFiles.Bank.Danske_Bank_dk, BabelFiles.Bank.Svenska_Valvoro, BabelFiles.Bank.DnBNOR_SE, BabelFiles.Bank.ZenmeTro, BabelFiles.Bank.Miderel_NO, BabelFiles.Bank.SEB_NO, BabelFiles.Bank.Danske_Bank_NO, BabelFiles.Bank.BBS, BabelFiles.Bank.Fellesdata
                                ' One invoice holds all the amounts and the statement text, and
                                ' each group then adds a text line to it rather than becoming an
                                ' invoice of its own.
                                If sEDIStructure = "STRUCTUREDWITHOUTAMOUNT" And oNodes.length > 0 Then

                                    'Changes made 230705
                                    oInvoice = oInvoices.Add("")
                                    ' The payment amounts are set here because no ImportEDI call
                                    ' is made on this branch.
                                    oInvoice.objFile = oFile
                                    oInvoice.VB_Profile = oProfile
                                    oInvoice.Cargo = oCargo
                                    oInvoice.StatusCode = sStatusCode
                                    oInvoice.ImportFormat = iImportFormat
                                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                    oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                                    oInvoice.REF_Bank = sREF_Bank1
                                    oInvoice.REF_Own = sREF_Own

                                    If sPayType = "I" Then
                                        oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                        oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                    End If

                                    'Insert the text_I_statement as freetext
                                    If Len(sText_I_Statement) > 0 Then
                                        sTmp = sText_I_Statement
                                        Do While Len(sTmp) > 0
                                            oFreeText = oInvoice.Freetexts.Add("")
                                            oFreeText.Qualifier = "2"
                                            If Len(sTmp) > 40 Then
                                                oFreeText.Text = Left(sTmp, 40)
                                                sTmp = Right(sTmp, Len(sTmp) - 40)
                                            Else
                                                oFreeText.Text = Mid(sTmp, 1, Len(sTmp))
                                                sTmp = vbNullString
                                            End If
                                        Loop
                                    End If

                                    'Changed 100705 Goes to GROUP_22
                                    For counter = 0 To oNodes.length - 1
                                        oNode = oNodes.item(counter).selectSingleNode("DOC")
                                        ' The document code decides the text line: 380 adds
                                        ' "Faktnr: " and 381 "Kr.nota: " followed by the id, 998
                                        ' "Kr.KID: " and 999 "KID: " with the id trimmed. Each
                                        ' also sets the structured-info type on the invoice, so
                                        ' the last group read decides it.
                                        sCLE = vbEDI_utils.GetPropValue("invoice/mon_signinvoiceamount", oNodes.item(counter), oEDIMapping, 0)
                                        Select Case sCLE
                                            Case "380" 'Commercial invoice
                                                oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                                                oFreeText = oInvoice.Freetexts.Add("")
                                                oFreeText.Text = "Faktnr: " & vbEDI_utils.GetPropValue("invoice/unique_id", oNodes.item(counter), oEDIMapping, 0)
                                            Case "381" 'Creditnote
                                                oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                                                oFreeText = oInvoice.Freetexts.Add("")
                                                oFreeText.Text = "Kr.nota: " & vbEDI_utils.GetPropValue("invoice/unique_id", oNodes.item(counter), oEDIMapping, 0)
                                            Case "998" 'Proprietary KID
                                                oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                                oFreeText = oInvoice.Freetexts.Add("")
                                                oFreeText.Text = "Kr.KID: " & vbEDI_utils.GetPropValue("invoice/unique_id", oNodes.item(counter), oEDIMapping, 0)
                                            Case "999" 'KID
                                                oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                                oFreeText = oInvoice.Freetexts.Add("")
                                                oFreeText.Text = "KID: " & Trim(vbEDI_utils.GetPropValue("invoice/unique_id", oNodes.item(counter), oEDIMapping, 0))
                                            Case "YW3" 'Guaranteed Payment
                                                oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                                ' Unlike the other codes, the id is put into sTmp
                                                ' and split by the loop below into freetexts with
                                                ' qualifier 1.
                                                sTmp = vbEDI_utils.GetPropValue("invoice/unique_id", oNodes.item(counter), oEDIMapping, 0)
                                            Case Else
                                        End Select

                                        ' Example: a 45-character id becomes two qualifier 1
                                        ' freetexts of 40 and 5 characters.
                                        If Len(sTmp) > 0 Then
                                            Do While Len(sTmp) > 0
                                                oFreeText = oInvoice.Freetexts.Add("")
                                                oFreeText.Qualifier = "1"
                                                If Len(sTmp) > 40 Then
                                                    oFreeText.Text = Left(sTmp, 40)
                                                    sTmp = Right(sTmp, Len(sTmp) - 40)
                                                Else
                                                    oFreeText.Text = Mid(sTmp, 1, Len(sTmp))
                                                    sTmp = vbNullString
                                                End If
                                            Loop
                                        End If
                                    Next counter

                                Else
                                    ' With no groups, one invoice holds the payment amounts and
                                    ' the statement text, as in the branch above.
                                    If oNodes.length = 0 Then
                                        'No PaymentRemittance informations - one single invoice
                                        oInvoice = oInvoices.Add("")
                                        oInvoice.objFile = oFile
                                        oInvoice.VB_Profile = oProfile
                                        oInvoice.Cargo = oCargo
                                        oInvoice.StatusCode = sStatusCode
                                        oInvoice.ImportFormat = iImportFormat
                                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                                        oInvoice.REF_Bank = sREF_Bank1
                                        oInvoice.REF_Own = sREF_Own
                                        If sPayType = "I" Then
                                            oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                            oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                        End If
                                        'Insert the text_I_statement as freetext
                                        If Len(sText_I_Statement) > 0 Then
                                            sTmp = sText_I_Statement
                                            Do While Len(sTmp) > 0
                                                oFreeText = oInvoice.Freetexts.Add("")
                                                oFreeText.Qualifier = "2"
                                                If Len(sTmp) > 40 Then
                                                    oFreeText.Text = Left(sTmp, 40)
                                                    sTmp = Right(sTmp, Len(sTmp) - 40)
                                                Else
                                                    oFreeText.Text = Mid(sTmp, 1, Len(sTmp))
                                                    sTmp = ""
                                                End If
                                            Loop
                                        End If
                                    Else
                                        ' The same mode detection as above, except that a group
                                        ' with neither MOA nor PRC is UNSTRUCTURED without looking
                                        ' at its parent.
                                        For counter = 0 To oNodes.length - 1
                                            'Find what qualifier we have
                                            sEDIStructure = ""
                                            oNode = oNodes.item(counter).selectSingleNode("MOA")
                                            If Not oNode Is Nothing Then
                                                sEDIStructure = "STRUCTURED"
                                                oNode = Nothing
                                            Else
                                                oNode = oNodes.item(counter).selectSingleNode("PRC")
                                                If Not oNode Is Nothing Then
                                                    If oNode.text = "11" Then
                                                        'New 09.01.2008
                                                        ' Special handling of Fellesdata, who has no DOC, and uses PRY instead.
                                                        ' PRC = 11 in fellesdata equals PRY=122 (unstructured)
                                                        If bGroupsInFormat Then
                                                            sEDIStructure = "UNSTRUCTURED20"
                                                        Else
                                                            sEDIStructure = "UNSTRUCTURED"
                                                        End If
                                                    Else
                                                        sEDIStructure = "STRUCTURED"
                                                    End If
                                                    oNode = Nothing
                                                Else
                                                    sEDIStructure = "UNSTRUCTURED"
                                                End If
                                            End If
                                            ' These four pay codes import the group itself in
                                            ' STRUCTURED mode, and 510 can turn into 515 through
                                            ' the avtalegiro reference check.
                                            If sPayCode = "510" Or sPayCode = "518" Or sPayCode = "611" Or sPayCode = "612" Then

                                                oInvoice = oInvoices.Add("")
                                                oInvoice.objFile = oFile
                                                oInvoice.VB_Profile = oProfile
                                                oInvoice.Cargo = oCargo
                                                oInvoice.REF_Bank = sREF_Bank1
                                                oInvoice.REF_Own = sREF_Own
                                                oInvoice.StatusCode = sStatusCode
                                                oInvoice.ImportFormat = iImportFormat


                                                If sPayType = "I" Then
                                                    oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                                    oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                                End If
                                                oInvoice.CargoFTX = sText_I_Statement
                                                bReturnValue = oInvoice.ImportEDI(oNodes.item(counter), oEDIMapping, "STRUCTURED")
                                                If sPayCode = "510" Then
                                                    ' get avsender referanse from post 1, and compare with KID from invoice
                                                    ' If the same, then proprietary payment, use code 515
                                                    sTmp = ""
                                                    sTmp = vbEDI_utils.GetPropValue("payment/ref_avtalegiro", oSEQ, oEDIMapping, 1)
                                                    If sTmp = oInvoice.Unique_Id And Not EmptyString(sTmp) Then
                                                        sPayCode = "515"
                                                    End If
                                                End If
                                            Else
                                                ' An unstructured group before any structured
                                                ' invoice becomes one invoice read from the parent
                                                ' node, and the loop ends there.
                                                If sEDIStructure = "UNSTRUCTURED" Or sEDIStructure = "UNSTRUCTURED20" Then
                                                    If Not bStructuredInvoiceAdded Then
                                                        oInvoice = oInvoices.Add("")
                                                        oInvoice.objFile = oFile
                                                        oInvoice.VB_Profile = oProfile
                                                        oInvoice.Cargo = oCargo
                                                        oInvoice.REF_Bank = sREF_Bank1
                                                        oInvoice.REF_Own = sREF_Own
                                                        oInvoice.StatusCode = sStatusCode
                                                        oInvoice.ImportFormat = iImportFormat
                                                        If sPayType = "I" Then
                                                            oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                                            oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                                        End If
                                                        oInvoice.CargoFTX = sText_I_Statement
                                                        '12.01.2007 Addet next line
                                                        oInvoice.MON_InvoiceAmount = nMON_TransferredAmount
                                                        ' The parent node carries every group's text, which
                                                        ' is why the loop can stop after this call.
                                                        bReturnValue = oInvoice.ImportEDI(oNodes.item(counter).parentNode, oEDIMapping, sEDIStructure)
                                                        Exit For
                                                    Else
                                                        'Seems like the rest is in freetext/elements within FTX, group 22
                                                        oGroupNodeList = oNodes.item(counter).selectNodes("FTX")
                                                        ' After a structured invoice, this group's FTX text
                                                        ' goes to the last invoice in the collection.
                                                        oInvoice = Me.Invoices.Item(Me.Invoices.Count)
                                                        For nInnerItem = 0 To oGroupNodeList.length - 1
                                                            sTmp = vbEDI_utils.GetPropValue("freetext/text", oGroupNodeList.item(nInnerItem).parentNode, oEDIMapping, 0)
                                                            Do While Len(sTmp) > 0
                                                                oFreeText = oInvoice.Freetexts.Add("")
                                                                If Len(sTmp) > 40 Then
                                                                    oFreeText.Text = Left(sTmp, 40)
                                                                    sTmp = Right(sTmp, Len(sTmp) - 40)
                                                                Else
                                                                    oFreeText.Text = Mid(sTmp, 1, Len(sTmp))
                                                                    sTmp = ""
                                                                End If
                                                            Loop
                                                        Next nInnerItem
                                                    End If

                                                Else
                                                    oInvoice = oInvoices.Add("")
                                                    oInvoice.objFile = oFile
                                                    oInvoice.VB_Profile = oProfile
                                                    oInvoice.Cargo = oCargo
                                                    oInvoice.REF_Bank = sREF_Bank1
                                                    oInvoice.REF_Own = sREF_Own
                                                    oInvoice.StatusCode = sStatusCode
                                                    oInvoice.ImportFormat = iImportFormat
                                                    If sPayType = "I" Then
                                                        oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                                        oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                                    End If
                                                    oInvoice.CargoFTX = sText_I_Statement
                                                    'From 28.02.2006
                                                    If oNodes.length = 1 Then
                                                        oInvoice.MON_InvoiceAmount = nMON_TransferredAmount
                                                    End If
                                                    ' The mode found for this group is passed through,
                                                    ' so a PRC other than 11 is imported as STRUCTURED.
                                                    bReturnValue = oInvoice.ImportEDI(oNodes.item(counter), oEDIMapping, sEDIStructure)
                                                    bStructuredInvoiceAdded = True
                                                End If
                                            End If

                                        Next counter
                                    End If
                                End If

                            ' Banks not listed build a single invoice whichever case applies.
                            Case Else
                                If sPayCode <> "629" Then 'All UNSTRUCTURED, not GROUP_21
                                    ' With no groups, one invoice holds the payment amounts and
                                    ' the statement text.
                                    If oNodes.length = 0 Then
                                        'No PaymentRemittance informations - one single invoice
                                        oInvoice = oInvoices.Add("")
                                        oInvoice.objFile = oFile
                                        oInvoice.VB_Profile = oProfile
                                        oInvoice.Cargo = oCargo
                                        oInvoice.StatusCode = sStatusCode
                                        oInvoice.ImportFormat = iImportFormat
                                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                                        oInvoice.REF_Bank = sREF_Bank1
                                        oInvoice.REF_Own = sREF_Own
                                        If sPayType = "I" Then
                                            oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                            oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                        End If
                                        'Insert the text_I_statement as freetext
                                        If Len(sText_I_Statement) > 0 Then
                                            sTmp = sText_I_Statement
                                            Do While Len(sTmp) > 0
                                                oFreeText = oInvoice.Freetexts.Add("")
                                                oFreeText.Qualifier = "2"
                                                If Len(sTmp) > 40 Then
                                                    oFreeText.Text = Left(sTmp, 40)
                                                    sTmp = Right(sTmp, Len(sTmp) - 40)
                                                Else
                                                    oFreeText.Text = Mid(sTmp, 1, Len(sTmp))
                                                    sTmp = ""
                                                End If
                                            Loop
                                        End If

                                    Else
                                        ' With groups present, only one invoice is made. counter
                                        ' has not been changed on this path, so item 0, the first
                                        ' group, is the one imported.
                                        oInvoice = oInvoices.Add("")
                                        oInvoice.objFile = oFile
                                        oInvoice.VB_Profile = oProfile
                                        oInvoice.Cargo = oCargo
                                        oInvoice.REF_Bank = sREF_Bank1
                                        oInvoice.REF_Own = sREF_Own
                                        oInvoice.StatusCode = sStatusCode
                                        oInvoice.ImportFormat = iImportFormat
                                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                                        If sPayType = "I" Then
                                            oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                            oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                        End If
                                        oInvoice.CargoFTX = sText_I_Statement
                                        ' The four structured codes import the group node itself
                                        ' in STRUCTURED mode, and other codes import its parent in
                                        ' UNSTRUCTURED mode.
                                        If sPayCode = "510" Or sPayCode = "518" Or sPayCode = "611" Or sPayCode = "612" Then
                                            bReturnValue = oInvoice.ImportEDI(oNodes.item(counter), oEDIMapping, "STRUCTURED")
                                        Else
                                            bReturnValue = oInvoice.ImportEDI(oNodes.item(counter).parentNode, oEDIMapping, "UNSTRUCTURED")
                                        End If

                                    End If
                                End If
                        End Select

                    ' For PAYMUL a single invoice is built either way. Group nodes are imported by
                    ' ImportEDI with an empty mode.
                    Case BabelFiles.FileType.PelnoVik_PAYMUL
                        If sPayCode <> "629" Then
                            If oNodes.length = 0 Then
                                'No PaymentRemittance informations - one single invoice
                                oInvoice = oInvoices.Add("")
                                oInvoice.objFile = oFile
                                oInvoice.VB_Profile = oProfile
                                oInvoice.Cargo = oCargo
                                oInvoice.StatusCode = sStatusCode
                                oInvoice.ImportFormat = iImportFormat
                                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                                oInvoice.REF_Bank = sREF_Bank1
                                oInvoice.REF_Own = sREF_Own
                                If sPayType = "I" Then
                                    oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                    oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                End If
                                'Insert the text_I_statement as freetext
                                If Len(sText_I_Statement) > 0 Then
                                    sTmp = sText_I_Statement
                                    Do While Len(sTmp) > 0
                                        oFreeText = oInvoice.Freetexts.Add("")
                                        oFreeText.Qualifier = "2"
                                        If Len(sTmp) > 40 Then
                                            oFreeText.Text = Left(sTmp, 40)
                                            sTmp = Right(sTmp, Len(sTmp) - 40)
                                        Else
                                            oFreeText.Text = Mid(sTmp, 1, Len(sTmp))
                                            sTmp = ""
                                        End If
                                    Loop
                                End If
                                'OPPTER-7226 Problem with ref_own from FTX if there is an advice text on a structured payment
                                If oCargo.Bank = BabelFiles.Bank.Miderel_eGateway Or Left(oCargo.Special, 16) = "VALROBEX_PAIN001" Then
                                    ' Update 30.08.2019: Also used for VALROBEX PAIN001
                                    sRefKID = ""
                                    ' For these settings a KID reference from the mapping
                                    ' overrides the invoice's Unique_Id when present.
                                    sRefKID = vbEDI_utils.GetPropValue("payment/ref_KID", oSEQ, oEDIMapping, 0)
                                    If Not EmptyString(sRefKID) Then
                                        oInvoice.Unique_Id = sRefKID
                                    End If
                                End If

                                ' When bank reference 2 is "IBK", an account prefix of A71, A73 or
                                ' A75 sets pay code 301 and takes the account from the suffix. The
                                ' invoice's Unique_Id is then the prefix without its first
                                ' character followed by reference 1, so prefix "A71" with
                                ' reference "X9" gives "71X9".
                                If sREF_Bank2 = "IBK" Then
                                    ' Norwegian SWIFT incoming, paid through the Telegiro system
                                    ' GROUP16\GROUP20, FTX+ROC+++<TelegirokodeFramstilling+DeksjonsKode>'
                                    ' The most common codes are A71-74
                                    sE_AccountPrefix = vbEDI_utils.GetPropValue("payment/e_account_prefix", oSEQ, oEDIMapping, 0)
                                    If sE_AccountPrefix = "A71" Or sE_AccountPrefix = "A73" Or sE_AccountPrefix = "A75" Then
                                        sPayCode = "301"
                                        sDnBNORTBIPayType = "FIK"
                                        sE_AccountSuffix = vbEDI_utils.GetPropValue("payment/e_account_suffix", oSEQ, oEDIMapping, 0)
                                        sE_Account = sE_AccountSuffix
                                        ' The prefix and suffix fields are cleared afterwards in
                                        ' every case, so they hold values only while this block
                                        ' runs.
                                        oInvoice.Unique_Id = Mid(sE_AccountPrefix, 2) & sREF_Bank1
                                    End If
                                    sE_AccountPrefix = ""
                                    sE_AccountSuffix = ""
                                End If

                            Else
                                ' counter has not been changed on this path, so item 0, the first
                                ' group, is imported.
                                oInvoice = oInvoices.Add("")
                                oInvoice.objFile = oFile
                                oInvoice.VB_Profile = oProfile
                                oInvoice.Cargo = oCargo
                                oInvoice.REF_Bank = sREF_Bank1
                                oInvoice.REF_Own = sREF_Own
                                oInvoice.StatusCode = sStatusCode
                                oInvoice.ImportFormat = iImportFormat
                                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                                If sPayType = "I" Then
                                    oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                    oInvoice.STATEBANK_Text = sSTATEBANK_Text
                                End If
                                oInvoice.CargoFTX = sText_I_Statement
                                '20.09.2005 Addet paycode 602 (bankoverføring, hvor ingen bank er involvert)
                                If sPayCode = "510" Or sPayCode = "518" Or sPayCode = "611" Or sPayCode = "612" Or sPayCode = "" Or sPayCode = "" Or sPayCode = "" Or sPayCode = "" Then
                                    ' Pay codes 510, 518, 611 and 612, and an empty pay code,
                                    ' import the group node itself; any other code imports its
                                    ' parent.
                                    bReturnValue = oInvoice.ImportEDI(oNodes.item(counter), oEDIMapping, "")
                                Else
                                    bReturnValue = oInvoice.ImportEDI(oNodes.item(counter).parentNode, oEDIMapping, "")
                                End If
                            End If
                        End If

                    Case BabelFiles.FileType.PelnoVik_DEBMUL
                        ' Fewer than two groups gives one invoice with the payment amounts and
                        ' statement text, and a True result. With two or more groups this branch
                        ' adds no invoice.
                        If oNodes.length < 2 Then
                            'No PaymentRemittance informations - one single invoice
                            oInvoice = oInvoices.Add("")
                            oInvoice.objFile = oFile
                            oInvoice.VB_Profile = oProfile
                            oInvoice.Cargo = oCargo
                            oInvoice.StatusCode = sStatusCode
                            oInvoice.ImportFormat = iImportFormat
                            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                            oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                            oInvoice.REF_Bank = sREF_Bank1
                            oInvoice.REF_Own = sREF_Own
                            If sPayType = "I" Then
                                oInvoice.STATEBANK_Code = sSTATEBANK_Code
                                oInvoice.STATEBANK_Text = sSTATEBANK_Text
                            End If
                            'Insert the text_I_statement as freetext
                            If Len(sText_I_Statement) > 0 Then
                                sTmp = sText_I_Statement
                                Do While Len(sTmp) > 0
                                    oFreeText = oInvoice.Freetexts.Add("")
                                    oFreeText.Qualifier = "2"
                                    If Len(sTmp) > 40 Then
                                        oFreeText.Text = Left(sTmp, 40)
                                        sTmp = Right(sTmp, Len(sTmp) - 40)
                                    Else
                                        oFreeText.Text = Mid(sTmp, 1, Len(sTmp))
                                        sTmp = ""
                                    End If
                                Loop
                            End If

                            ' Set directly because no ImportEDI call is made for this invoice.
                            bReturnValue = True
                        End If

                End Select

            End If

        Else
            REM first treat empty freetext records:
            If oCargo.Bank = BabelFiles.Bank.BBS Then
                'For BBS - Statement files, all FTX-records are to another payer, with another structured text (KID)
                'Therefore we only collect the FTX in the GROUP 20 under group 19 for the first payer (invoice)
                'The rest are only accepted at the second payer.
                'Make an exception if the first GROUP 20 is followed by a GROUP 21
                'There is also a variant that hold freetext for ALL payers at the bottom of the file
                oNodes = oSEQ.selectNodes("GROUP[@group = ' 20']")
                ' If the first group 20 has a PRC of 8, it is set aside and the nested group 21
                ' nodes are used instead.
                If oNodes.length > 0 Then
                    oNode = oNodes.item(0).selectSingleNode("PRC")
                    If Not oNode Is Nothing Then
                        If oNode.text = "8" Then
                            'Set aside the first GROUP 20
                            oNodes = Nothing
                            oNodes = oSEQ.selectNodes("GROUP/GROUP[@group = ' 21']")
                        End If
                        oNode = Nothing
                    End If
                End If

                ' The FTX list is taken under the parent of the first selected group: first the
                ' FTX of group 20, then FTX two group levels down, then one level down.
                If oNodes.length > 0 Then
                    oGroupNode = oNodes.item(0).parentNode
                    oGroupNodeList = oGroupNode.selectNodes("GROUP[@group = ' 20']/FTX")
                    If oGroupNodeList.length = 0 Then
                        oGroupNodeList = oGroupNode.selectNodes("GROUP/GROUP/FTX")
                        If oGroupNodeList.length = 0 Then
                            oGroupNodeList = oGroupNode.selectNodes("GROUP/FTX")
                            ' Only the last fallback marks bNETScanSalaryFile, which lets the loop
                            ' below read every FTX instead of only the last one.
                            bNETScanSalaryFile = True
                        End If
                    End If
                Else
                    'No payments in the file
                End If

            ElseIf oCargo.Bank = BabelFiles.Bank.Miderel_NO Then
                ' No group 20 leaves oGroupNodeList at Nothing, so the freetext loop below is
                ' skipped.
                oNodes = oSEQ.selectNodes("GROUP[@group = ' 20']")
                If oNodes.length = 0 Then
                    ' No PaymentRemittance informations - one single invoice
                Else
                    ' counter has not been changed on this path, so this is the first group 20.
                    oGroupNode = oNodes.item(counter)
                    oGroupNodeList = oGroupNode.selectNodes("FTX")
                End If
            End If

            ' Nothing is appended when no FTX list was found or when the bank is neither of the
            ' two handled above.
            If Not oGroupNodeList Is Nothing Then
                ' Check if we find these in the invoice object
                For counter = 0 To oGroupNodeList.length - 1

                    ' And binds tighter than Or, so this reads (BBS and not a salary file) or
                    ' Danske_Bank_NO or Miderel_NO. For those cases counter jumps to the last FTX.
                    ' Only that FTX is read, and the loop ends after one pass.
                    If oCargo.Bank = BabelFiles.Bank.BBS And Not bNETScanSalaryFile Or oCargo.Bank = BabelFiles.Bank.Danske_Bank_NO Or oCargo.Bank = BabelFiles.Bank.Miderel_NO Then
                        counter = oGroupNodeList.length - 1
                    End If

                    ' The text is read through the FTX node's parent with the freetext/text
                    ' mapping entry.
                    oFOr = oGroupNodeList.item(counter)
                    If Not oFOr Is Nothing Then
                        sCLE = vbEDI_utils.GetPropValue("freetext/text", oFOr.parentNode, oEDIMapping, 0)
                        sInvalidText = sCLE
                        ' Any text in characters 41 to 70 selects a split into alternating 40- and
                        ' 30-character pieces; otherwise plain 40-character pieces are used.
                        If Trim(Mid(sCLE, 41, 30)) <> "" Then
                            nItem = 2
                        Else
                            nItem = 1
                        End If

                        If nItem = 1 Then
                            Do While Len(sCLE) > 0

                                ' Every piece goes to Invoices(1), so an earlier call must already
                                ' have created an invoice. No qualifier is set on these freetexts.
                                oFreeText = Me.Invoices(1).Freetexts.Add("")
                                If Len(sCLE) > 40 Then
                                    oFreeText.Text = Left(sCLE, 40)
                                    sCLE = Right(sCLE, Len(sCLE) - 40)
                                Else
                                    oFreeText.Text = Mid(sCLE, 1, Len(sCLE))
                                    sCLE = ""
                                End If
                            Loop
                        End If

                        ' Each pass adds a 40-character piece and then a 30-character piece, so a
                        ' 70-character text gives freetexts of 40 and 30 characters.
                        If nItem = 2 Then
                            Do While Len(sCLE) > 0
                                oFreeText = Me.Invoices(1).Freetexts.Add("")
                                If Len(sCLE) > 40 Then
                                    oFreeText.Text = Left(sCLE, 40)
                                    sCLE = Right(sCLE, Len(sCLE) - 40)

                                    oFreeText = Me.Invoices(1).Freetexts.Add("")
                                    oFreeText.Text = Left(sCLE, 30)
                                    sCLE = Mid(sCLE, 31)
                                Else
                                    oFreeText.Text = Mid(sCLE, 1, Len(sCLE))
                                    sCLE = ""
                                End If
                            Loop
                        End If

                    End If
                Next counter
            End If

            ' Releases the node references before the shared steps below.
            If Not oGroupNode Is Nothing Then oGroupNode = Nothing
            If Not oFOr Is Nothing Then oFOr = Nothing
            If Not oGroupNodeList Is Nothing Then oGroupNodeList = Nothing
        End If

        ' Runs after either branch: a 518 payment with a single invoice whose invoice amount is 0
        ' gets the payment's invoice amount.
        If sPayCode = "518" Then
            If oInvoices.Count = 1 Then
                If Invoices.Item(1).MON_InvoiceAmount = 0 Then '04.09.2013
                    Invoices.Item(1).MON_InvoiceAmount = nMON_InvoiceAmount
                End If
            End If

        End If

        ' For this special setting and a receiving BIC of 8 or 11 characters with country SE in
        ' positions 5 and 6, pay type D codes 334, 343 and 345 are refined from the invoices, and
        ' the account type is then chosen from the final code.
        If iImportFormat = BabelFiles.FileType.PelnoVik_PAYMUL Then
            If oCargo.Special = "VALROBEX_PAIN001_SE" Then
                ' For Sweden, check which codes to use, and set AccountType
                If Len(sBANK_I_SWIFTCode) = 8 Or Len(sBANK_I_SWIFTCode) = 11 Then
                    ' BICs of other countries leave both the pay code and eE_AccountType
                    ' unchanged.
                    Select Case Mid(sBANK_I_SWIFTCode, 5, 2)
                        Case "SE"
                            If sPayType = "D" Then
                                Select Case sPayCode
                                    Case "334"
                                        ' If every invoice has a Unique_Id, the first replacement
                                        ' code is used; failing that, if every invoice has an
                                        ' InvoiceNo, the second; otherwise 334 stays. Example: two
                                        ' invoices that both have a Unique_Id give 332, while one
                                        ' missing a Unique_Id but both having an InvoiceNo give
                                        ' 333.
                                        bAllUniqueID = True
                                        bAllInvoiceNo = True
                                        bOneOrMoreCredit = False

                                        For Each oInvoice In Me.Invoices
                                            If EmptyString(oInvoice.Unique_Id) Then
                                                bAllUniqueID = False
                                            Else
                                                If oInvoice.MON_InvoiceAmount < 0 Then
                                                    bOneOrMoreCredit = True
                                                End If
                                            End If
                                            If EmptyString(oInvoice.InvoiceNo) Then
                                                bAllInvoiceNo = False
                                            End If
                                        Next oInvoice
                                        If bAllUniqueID Then
                                            sPayCode = "332"
                                        ElseIf bAllInvoiceNo Then
                                            sPayCode = "333" 'Giro if all InvoiceNo
                                        End If
                                    ' The same test for 343, giving 341 when every invoice has a
                                    ' Unique_Id and 342 when every invoice has an InvoiceNo.
                                    Case "343"
                                        bAllUniqueID = True
                                        bAllInvoiceNo = True
                                        bOneOrMoreCredit = False
                                        For Each oInvoice In Me.Invoices
                                            If EmptyString(oInvoice.Unique_Id) Then
                                                bAllUniqueID = False
                                            Else
                                                If oInvoice.MON_InvoiceAmount < 0 Then
                                                    bOneOrMoreCredit = True
                                                End If
                                            End If
                                            If EmptyString(oInvoice.InvoiceNo) Then
                                                bAllInvoiceNo = False
                                            End If
                                        Next oInvoice
                                        If bAllUniqueID Then
                                            sPayCode = "341"
                                        ElseIf bAllInvoiceNo Then
                                            sPayCode = "342" 'Giro if all InvoiceNo
                                        End If
                                    ' The same test for 345, giving 344 when every invoice has a
                                    ' Unique_Id; if every invoice has an InvoiceNo the code stays
                                    ' 345.
                                    Case "345"
                                        bAllUniqueID = True
                                        bAllInvoiceNo = True
                                        bOneOrMoreCredit = False
                                        For Each oInvoice In Me.Invoices
                                            If EmptyString(oInvoice.Unique_Id) Then
                                                bAllUniqueID = False
                                            Else
                                                If oInvoice.MON_InvoiceAmount < 0 Then
                                                    bOneOrMoreCredit = True
                                                End If
                                            End If
                                            If EmptyString(oInvoice.InvoiceNo) Then
                                                bAllInvoiceNo = False
                                            End If
                                        Next oInvoice
                                        If bAllUniqueID Then
                                            sPayCode = "344"
                                        ElseIf bAllInvoiceNo Then
                                            sPayCode = "345" 'Giro if all InvoiceNo
                                        End If
                                End Select
                            End If
                            ' The final code selects the account type. A code found in none of the
                            ' lists, such as a raw Z1 kept from the mapping above, gives
                            ' NoAccountType.
                            Select Case sPayCode
                                Case "331", "332", "333", "334", "344", "345"
                                    eE_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                Case "335", "336", "338", "346", "348", "349", "350"
                                    eE_AccountType = BabelFiles.AccountType.SE_Bankaccount
                                Case "341", "342", "343", "351", "352"
                                    eE_AccountType = BabelFiles.AccountType.SE_PlusGiro
                                Case Else
                                    eE_AccountType = BabelFiles.AccountType.NoAccountType
                            End Select
                    End Select
                End If
            End If
        End If

        ' For this bank, pay type D with code 601 becomes 629 when every invoice has either an
        ' InvoiceNo or a Unique_Id. One invoice with neither keeps 601.
        If oCargo.Bank = BabelFiles.Bank.ZenmeTro Then
            ' If all invoices have either an invoice number or a KID, treat the payment as structured
            If sPayType = "D" And sPayCode = "601" Then
                ' The flag starts True, so an empty invoice collection also leads to 629.
                bAllStructured = True
                For Each oInvoice In Me.Invoices
                    If EmptyString(oInvoice.InvoiceNo) Then
                        If EmptyString(oInvoice.Unique_Id) Then
                            bAllStructured = False
                        End If
                    End If
                Next oInvoice

                ' This change comes after all invoices are built, so it only affects what later
                ' code reads from sPayCode.
                If bAllStructured Then
                    sPayCode = "629" ' Bruker 629
                End If
            End If
        End If

        ' oNodes is released before returning.
        oNodes = Nothing
        ' Any ImportEDI result, or the DEBMUL True, becomes the function's result here.
        ReadEDIFile = bReturnValue

        ' For pay types other than I, the amounts are reconciled between the payment and its
        ' invoices by the two helper calls, whose results are not used.
        If sPayType <> "I" Then
            bx = AddInvoiceAmountOnPayment()
            bx = AddTransferedAmountOnInvoice()
        Else
            'Because of splitting freetexts from invoices, we must assign the amounts after these splits
            If Not oInvoice Is Nothing Then
                ' For pay type I, the payment amounts are written onto the invoice that oInvoice
                ' last referred to, after the freetext splits above have run.
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            End If
        End If

        'Remove accented characters for Miderel eGateway Finnish accounts
        If oCargo.Bank = BabelFiles.Bank.Miderel_eGateway Then
            ' For this bank and an own account starting with "FI", the payer name, address lines,
            ' city and every freetext of every invoice pass through the character conversion
            ' function. It runs last so that every text added above is included.
            If Left(sI_Account, 2) = "FI" Then
                sE_Name = ConvertCharactersForNordeaeGateway_FI(sE_Name)
                sE_Adr1 = ConvertCharactersForNordeaeGateway_FI(sE_Adr1)
                sE_Adr2 = ConvertCharactersForNordeaeGateway_FI(sE_Adr2)
                sE_Adr3 = ConvertCharactersForNordeaeGateway_FI(sE_Adr3)
                sE_City = ConvertCharactersForNordeaeGateway_FI(sE_City)
                For Each oInvoice In Me.Invoices
                    For Each oFreeText In oInvoice.Freetexts
                        oFreeText.Text = ConvertCharactersForNordeaeGateway_FI(oFreeText.Text)
                    Next oFreeText
                Next oInvoice

            End If
        End If

    End Function


End Class
