Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Partial Module bb_utils

    ''' <summary>
    ''' Returns a BabelFiles.FileType for sFilename by inspecting at most the first 2000 characters
    ''' of the file. The sample is split into a first line (sTestLine) and everything after it
    ''' (sRestString). A long chain of prefix, position, length and substring tests then runs in a
    ''' fixed order. A hit followed by Exit Function ends the search, while a hit without it can
    ''' still be replaced by a later test in the same block. sSpecial only matters for the SGF_EQ
    ''' case, and bShowMessage only controls the message box shown when nothing matched.
    ''' </summary>
    Public Function DetectFileFormat(ByRef sFilename As String, Optional ByVal bShowMessage As Boolean = True, Optional ByVal sSpecial As String = "") As BabelFiles.FileType

        Dim oFs As Scripting.FileSystemObject
        Dim tsE As Scripting.TextStream
        Dim sTestString As String = ""
        Dim sRestString As String = ""
        Dim sTestLine As String = ""
        Dim bIsMiderelPG As Boolean

        Dim sPartLine As String

        ' x holds the current two-digit year for the Leverantorsbetalningar date checks.
        Dim x As Short
        Dim sDelim As String
        Dim iQuote As Short
        Dim sQuote As String
        Dim sPreQuoteChars As String = ""
        Dim sError As String = ""

        ' The file is opened for reading as non-Unicode text (TristateFalse) with create set to
        ' False. A missing file therefore makes OpenTextFile raise an error, and with no handler
        ' here that error reaches the caller. Because of this non-Unicode read, some tests below
        ' also accept the XML declaration after a three-character prefix.
        oFs = New Scripting.FileSystemObject
        ' read 2000 characters, as we will test for a linefeed in the string
        tsE = oFs.OpenTextFile(sFilename, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)

        ' On an empty file the stream is already at its end, so sTestString stays empty and
        ' bIsMiderelPG keeps its default False. An ordinary run then passes the empty sample
        ' through the chain until EmptyString(sTestString) selects EmptyFileFormat. Read(2000)
        ' simply returns fewer characters when the file is shorter.
        If Not tsE.AtEndOfStream Then
            sTestString = tsE.Read(2000)
            ' bIsMiderelPG only records whether the sample contains a line feed. A first line
            ' longer than 2000 characters, or a file that ends its lines with CR alone, is treated
            ' as a single line.
            If InStr(sTestString, vbLf) > 0 Then
                bIsMiderelPG = True
            Else
                bIsMiderelPG = False
            End If
        End If
        If bIsMiderelPG Then
            ' The first line is the text before the first LF, with every CR stripped, and the rest
            ' starts right after that LF. For example, "NY00x" & CR & LF & "NY09y" gives sTestLine
            ' "NY00x" and sRestString "NY09y".
            sTestLine = Replace(Replace(Left(sTestString, InStr(sTestString, vbLf) - 1), vbCr, ""), vbLf, "")
            sRestString = Mid(sTestString, InStr(sTestString, vbLf) + 1)
        Else
            ' Without a line feed, the whole sample becomes the first line, CRs included, and the
            ' rest is empty. Length tests below then see the raw text, and every test on
            ' sRestString fails.
            sTestLine = sTestString
            sRestString = ""
        End If

        ' When RunTime() returns False, a run on one fixed calendar day returns
        ' Tordenor_utbetaling at once, before any content test.
        If Not RunTime() Then
            ' 18.05.2022
            If Format(Today, "yyyyMMdd").Substring(0, 8) = "20220518" Then
                DetectFileFormat = BabelFiles.FileType.Tordenor_utbetaling
                Exit Function
            End If
        End If

        ' The checks in this first group use IndexOf, which is case-sensitive. The "=" and InStr
        ' comparisons further down follow Option Compare Text and ignore case. Klarna_XML needs an
        ' XML declaration anywhere in the first line plus "<settlement>" anywhere in the rest.
        ' Each branch of this group closes the stream itself, because the function ends right
        ' after this If block.
        If sTestLine.IndexOf("<?xml version=") > -1 And sRestString.IndexOf("<settlement>") > -1 Then
            ' Klarna XML
            DetectFileFormat = BabelFiles.FileType.Klarna_XML
            tsE.Close()
            tsE = Nothing
        ElseIf sTestLine.IndexOf("ApplicationResponse") > -1 And sTestLine.IndexOf("NDCAPXMLD54O") > -1 Then
            ' Outgoing camt.054
            DetectFileFormat = BabelFiles.FileType.Camt054_Outgoing
            ' A first line holding ApplicationResponse and one of the marker strings gets its type
            ' here, with the markers tested in the order written. ApplicationResponse without any
            ' known marker falls through to the later tests.
            tsE.Close()
            tsE = Nothing
        ElseIf sTestLine.IndexOf("ApplicationResponse") > -1 And sTestLine.IndexOf("NDARCRAXMLO") > -1 Then
            ' Incoming camt.054
            DetectFileFormat = BabelFiles.FileType.Camt054_Incoming
            tsE.Close()
            tsE = Nothing
            ' 24.10.2017
        ElseIf sTestLine.IndexOf("ApplicationResponse") > -1 And sTestLine.IndexOf("NDARSTXMLO") > -1 Then
            DetectFileFormat = BabelFiles.FileType.Camt053
            tsE.Close()
            tsE = Nothing
        ElseIf sTestLine.IndexOf("ApplicationResponse") > -1 And sTestLine.IndexOf("NDCAPXMLO") > -1 Then
            ' pain.002
            DetectFileFormat = BabelFiles.FileType.Pain002
            tsE.Close()
            tsE = Nothing
            ' 30.09.2015 -----
        ElseIf sTestLine.IndexOf("UploadFile") > -1 And sTestLine.IndexOf("NDCAPXMLI") > -1 Then
            ' pain.001 from Miderel
            DetectFileFormat = BabelFiles.FileType.Pain001
            tsE.Close()
            tsE = Nothing
            ' -------------
        ElseIf Left(sTestLine, 4) = "MH00" Or Left(sTestLine, 4) = "MH01" Then
            ' Miderel Corporate
            DetectFileFormat = BabelFiles.FileType.MiderelCorporateFilePayments
            ' Only the first four characters are compared here, MH00 or MH01, with no check on the
            ' rest of the file.
            tsE.Close()
            tsE = Nothing
        Else
            ' Teller is recognised when the first line begins with an XML declaration, either
            ' directly or after the three-character prefix, and the rest contains the Teller URL.
            ' The test is IndexOf > 0, so a rest that begins exactly with the URL does not count.
            If Left(sTestLine, 14) = "<?xml version=" Or Left(sTestLine, 17) = "ï»¿<?xml version=" Then
                ' 14.04.2014
                If sRestString.IndexOf("http://app.teller.no") > 0 Then
                    DetectFileFormat = BabelFiles.FileType.TellerXML
                    tsE.Close()
                    tsE = Nothing
                    Exit Function
                End If
            End If

            ' Bambora XML
            If Left(sTestLine, 14) = "<?xml version=" Or Left(sTestLine, 17) = "ï»¿<?xml version=" Then
                ' Bambora_XML needs the same XML start, a rest longer than 50 characters and
                ' "EurolineReport" after the first character of the rest. Teller is tested first,
                ' so a sample holding both markers is reported as TellerXML.
                If sRestString.Length > 50 Then
                    If sRestString.IndexOf("EurolineReport") > 0 Then
                        DetectFileFormat = BabelFiles.FileType.Bambora_XML
                        tsE.Close()
                        tsE = Nothing
                        Exit Function
                    End If
                End If
            End If

            If Left(sTestLine, 5) = "FMS01" Then
                ' For an FMS01 file with NOKRE101 at positions 18 to 25 of the raw sample, the
                ' second line replaces sTestLine and the third line onward becomes sRestString.
                ' Every later test then works one line further down. Appending a LF before InStr
                ' lets a rest without LF give the whole rest as the new test line. Unlike the
                ' first split, a trailing CR is not removed from this line.
                If Mid(sTestString, 18, 8) = "NOKRE101" Then
                    ' We have to test the second line before we decide the format
                    sTestLine = Left(sRestString, InStr(sRestString & vbLf, vbLf) - 1)
                    ' Remove the test line from the rest
                    sRestString = Mid(sRestString, InStr(sRestString, vbLf) + 1)
                End If
            End If

            ' Close File
            If Not tsE Is Nothing Then
                ' From here on the stream is closed, and every remaining test works only on the
                ' strings already read.
                tsE.Close()
                tsE = Nothing
            End If
            ' Remove FileSystemObject
            oFs = Nothing

            ' Do a special test for First Union, since the file does not contain "ACH" as identifier
            If Mid(sTestLine, 41, 11) = "FIRST UNION" Then
                DetectFileFormat = BabelFiles.FileType.First_Union_ACH
            Else
                ' ISO 20022 namespaces are searched in the first 200 characters of the first line
                ' and then in the rest. The order is camt.054, camt.053, pain.002, then pain.001,
                ' so the first family found wins even if several appear. The declaration must
                ' state version 1.0 in double or single quotes.
                If InStr(1, sTestLine, "<?xml version=""1.0""") > 0 Or InStr(1, sTestLine, "<?xml version='1.0'") > 0 Then
                    ' XML-format of some kind
                    If InStr(Left(sTestLine, 200), "20022:tech:xsd:camt.054.") > 0 Then
                        ' Incoming or outgoing camt.054
                        DetectFileFormat = BabelFiles.FileType.Camt054
                        Exit Function
                    ElseIf InStr(sRestString, "20022:tech:xsd:camt.054.") > 0 Then
                        DetectFileFormat = BabelFiles.FileType.Camt054
                        Exit Function
                    ElseIf InStr(Left(sTestLine, 200), "20022:tech:xsd:camt.053.") > 0 Then
                        DetectFileFormat = BabelFiles.FileType.Camt053
                        Exit Function
                    ElseIf InStr(sRestString, "20022:tech:xsd:camt.053.") > 0 Then
                        DetectFileFormat = BabelFiles.FileType.Camt053
                        Exit Function
                    ElseIf InStr(Left(sTestLine, 200), "20022:tech:xsd:pain.002.") > 0 Then
                        DetectFileFormat = BabelFiles.FileType.Pain002
                        Exit Function
                    ElseIf InStr(sRestString, "20022:tech:xsd:pain.002.") > 0 Then
                        DetectFileFormat = BabelFiles.FileType.Pain002
                        Exit Function
                    ElseIf InStr(Left(sTestLine, 200), "20022:tech:xsd:pain.001.") > 0 Then
                        DetectFileFormat = BabelFiles.FileType.Pain001
                        Exit Function
                    ElseIf InStr(Left(sTestLine, 200), "pain.001.001.03") > 0 Then
                        DetectFileFormat = BabelFiles.FileType.Pain001
                        Exit Function
                    ElseIf InStr(sRestString, "20022:tech:xsd:pain.001.") > 0 Then
                        DetectFileFormat = BabelFiles.FileType.Pain001
                        Exit Function
                    End If
                End If

                ' Teller XML is also recognised from an exact iso-8859-1 declaration followed by
                ' an "<e_settlement>" element at the very start of the rest.
                If Left(sTestLine, 43) = "<?xml version=""1.0"" encoding=""iso-8859-1""?>" Then
                    If Left(sRestString, 14) = "<e_settlement>" Then
                        DetectFileFormat = BabelFiles.FileType.TellerXML
                        Exit Function
                    End If
                End If

                ' A "<SchemaRoot>" line is TellerXML when the rest starts with a Merchants element
                ' carrying MerchantNo. LTrim only drops leading spaces, not CR or tab characters.
                If Left(sTestLine, 12) = "<SchemaRoot>" Then
                    If Left(LTrim(sRestString), 22) = "<Merchants MerchantNo=" Then
                        DetectFileFormat = BabelFiles.FileType.TellerXML
                        Exit Function
                    End If
                End If

                ' Here the UTF-8 declaration may sit anywhere in the first line, and the Teller
                ' schema namespace anywhere in the rest.
                If InStr(1, UCase(sTestLine), "<?XML VERSION=""1.0"" ENCODING=""UTF-8""?>") <> 0 Then
                    If InStr(1, sRestString, "http://teller.no/XMLSchema") <> 0 Then
                        DetectFileFormat = BabelFiles.FileType.TellerXML
                        Exit Function
                    End If
                End If

                ' This test, the Securitas header and the large Else below exclude each other, so
                ' a match here skips every later test.
                If Left(sTestLine, 9) = "FILHEADER" Then
                    'ZenmeTro Nattsafe
                    DetectFileFormat = BabelFiles.FileType.ZenmeTroNattsafe
                ElseIf Left(sTestLine, 16) = "Posenr;Dato;Idnr" Then
                    ' Securitas Nattsafe+ Excel
                    DetectFileFormat = BabelFiles.FileType.SecuritasNattsafe
                Else
                    '-- older checks, based on MT-format (tag:) and/or fixed format.
                    If Left(sTestLine, 4) = ":20:" Then
                        ' MT940 in plain tag form needs ":20:" at the start of the first line and
                        ' ":25:" at the start of the second. A ":20:" line followed by anything
                        ' else continues down the chain and can still match the later ":20:" test
                        ' on the whole sample.
                        If Left(sRestString, 4) = ":25:" Then
                            DetectFileFormat = BabelFiles.FileType.MT940
                            Exit Function
                        End If
                    End If

                    ' The TBU, TBW, Nacha and Telepay branches exclude each other. A line starting
                    ' "AH100TBUK" therefore becomes DnBTBUKIncoming before the broader "AH1" test
                    ' can claim it.
                    If Left(sTestLine, 9) = "AH100TBUK" Then ' TBU IncomingPayments
                        DetectFileFormat = BabelFiles.FileType.DnBTBUKIncoming
                    ElseIf Left(sTestLine, 9) = "AH100TBWK" Then ' TBW Incomingpayments
                        DetectFileFormat = BabelFiles.FileType.DnBTBWK
                    ElseIf Left(sTestLine, 3) = "101" And (Len(sTestLine) = 95 Or Len(sTestLine) = 94) Then
                        DetectFileFormat = BabelFiles.FileType.Nacha
                    ElseIf Left(sTestLine, 3) = "AH1" Then
                        DetectFileFormat = BabelFiles.FileType.Telepay
                    ElseIf Left(sTestLine, 3) = "AH2" Then  ' Telepay Plus Utbetaling
                        ' For AH2 lines these tests read the raw sample, so positions count from
                        ' the start of the file. "TK" at 6-7 or "10" at 39-40 gives TelepayPlus,
                        ' "TBIO" at 6-9 gives Telepay, and anything else gives Telepay2.
                        If Mid(sTestString, 6, 2) = "TK" Then ' Tekstlinje
                            DetectFileFormat = BabelFiles.FileType.TelepayPlus
                        ElseIf Mid(sTestString, 39, 2) = "10" Then ' OppdragsIDNr
                            DetectFileFormat = BabelFiles.FileType.TelepayPlus
                        ElseIf Mid(sTestString, 6, 4) = "TBIO" Then ' Betalingsdetaljer utbetaling
                            DetectFileFormat = BabelFiles.FileType.Telepay
                        Else
                            DetectFileFormat = BabelFiles.FileType.Telepay2
                        End If
                    Else
                        ' NY00 alone does not decide the type. The first four characters of the
                        ' second line choose OCR (NY09 or NY21), Dirrem (NY04), AutoGiro (NY01) or
                        ' AutogiroEngangs (NY02). Any other second line moves on to the following
                        ' tests without a result.
                        If Left(sTestLine, 4) = "NY00" Then
                            ' Both OCR and Dirrem starts with same value
                            ' We have to go to next line to see which type we have
                            If Left(sRestString, 4) = "NY09" Or Left(sRestString, 4) = "NY21" Then
                                DetectFileFormat = BabelFiles.FileType.OCR
                                Exit Function
                            ElseIf Left(sRestString, 4) = "NY04" Then
                                DetectFileFormat = BabelFiles.FileType.Dirrem
                                Exit Function
                            ElseIf Left(sRestString, 4) = "NY01" Then
                                DetectFileFormat = BabelFiles.FileType.AutoGiro
                                Exit Function
                            ElseIf Left(sRestString, 4) = "NY02" Then
                                DetectFileFormat = BabelFiles.FileType.AutogiroEngangs
                                Exit Function
                            End If
                        End If

                        If Left(sTestLine, 2) = "PX" Then
                            DetectFileFormat = BabelFiles.FileType.coda
                        ElseIf Left(sTestLine, 3) = "UNA" Or Left(sTestLine, 4) = "UNB+" Then
                            ' For interchanges starting with UNA or UNB+, message names are
                            ' searched in the whole sample in the order CONTRL, CREMUL, PAYMUL,
                            ' BANSTA, DEBMUL, COACSU. The first one found wins, and a sample with
                            ' none of them is reported as CREMUL.
                            If InStr(sTestLine & sRestString, "CONTRL") > 0 Then
                                DetectFileFormat = BabelFiles.FileType.CONTRL
                            ElseIf InStr(sTestLine & sRestString, "CREMUL") > 0 Then
                                DetectFileFormat = BabelFiles.FileType.CREMUL
                            ElseIf InStr(sTestLine & sRestString, "PAYMUL") > 0 Then
                                DetectFileFormat = BabelFiles.FileType.PAYMUL
                            ElseIf InStr(sTestLine & sRestString, "BANSTA") > 0 Then
                                DetectFileFormat = BabelFiles.FileType.BANSTA
                            ElseIf InStr(sTestLine & sRestString, "DEBMUL") > 0 Then
                                DetectFileFormat = BabelFiles.FileType.DEBMUL
                            ElseIf InStr(sTestLine & sRestString, "COACSU") > 0 Then
                                DetectFileFormat = BabelFiles.FileType.COACSU
                            Else
                                ' default to CREMUL
                                DetectFileFormat = BabelFiles.FileType.CREMUL
                            End If
                        Else
                            ' Total_IN needs "00" at the start, "TL1" at positions 37-39 and
                            ' "TOTALIN" from position 40.
                            If Left(sTestLine, 2) = "00" And Mid(sTestLine, 37, 3) = "TL1" Then
                                If Mid(sTestLine, 40, 9) = "TOTALIN-T" Or Mid(sTestLine, 40, 7) = "TOTALIN" Then
                                    DetectFileFormat = BabelFiles.FileType.Total_IN
                                    Exit Function
                                End If
                            End If

                            If Left(sTestLine, 5) = "0128A" Then
                                DetectFileFormat = BabelFiles.FileType.DTAUS
                            Else
                                ' Vipps_XML needs both "SettlementReport" and the Vipps schema URL
                                ' in the rest. Contains is case-sensitive. Without both, the XML
                                ' line goes on to the SI_XML test.
                                If Left(sTestLine, 5) = "<?xml" Then
                                    If sRestString.Contains("SettlementReport") Then
                                        If sRestString.Contains("http://vipps.no/xmlschema") Then
                                            ' Vipps Statement
                                            DetectFileFormat = BabelFiles.FileType.Vipps_XML
                                            Exit Function
                                        End If
                                    End If
                                End If

                                ' SI_XML needs the XML declaration in the first line plus both the
                                ' UBL Invoice-2 namespace and an "InvoiceTypeCode listID"
                                ' attribute in the rest, all found by case-sensitive IndexOf.
                                If sTestLine.IndexOf("<?xml version=") > -1 And sRestString.IndexOf("urn:oasis:names:specification:ubl:schema:xsd:Invoice-2") > -1 And sRestString.IndexOf("InvoiceTypeCode listID") > -1 Then
                                    ' EHF-format, for import of supplier invoices ( e-invoice )
                                    DetectFileFormat = BabelFiles.FileType.SI_XML
                                ElseIf Left(sTestLine, 4) = "#US#" Then
                                    DetectFileFormat = BabelFiles.FileType.CitiDirect_US_Flat_File
                                ElseIf Left(sTestLine, 5) = """CMM""" Then
                                    DetectFileFormat = BabelFiles.FileType.DanskeBankTeleService
                                ElseIf Left(sTestLine, 5) = "CMM  " Then ' including blanks
                                    DetectFileFormat = BabelFiles.FileType.DanskeBankTeleService
                                ElseIf Left(sTestLine, 6) = """CMBO""" Or Left(sTestLine, 6) = """CMUO""" Then
                                    DetectFileFormat = BabelFiles.FileType.DanskeBankLokaleDanske
                                ElseIf Left(sTestLine, 3) = "{1:" Then
                                    ' There are many different formats starting with this/these tags
                                    If InStr(sTestLine, "NDEAFIHH") > 0 Then
                                        ' Among "{1:" headers, a first line containing NDEAFIHH is
                                        ' MT940E_Handelbanken. Otherwise ":25:" beyond the first
                                        ' five characters of the rest means MT940 and ":28D:"
                                        ' means MT101. MT940 is also the fallback, so a "{1:" file
                                        ' always gets a result here.
                                        DetectFileFormat = BabelFiles.FileType.MT940E_Handelbanken
                                    ElseIf InStr(sRestString, ":25:") > 5 Then
                                        DetectFileFormat = BabelFiles.FileType.MT940
                                    ElseIf InStr(sRestString, ":28D:") > 5 Then
                                        DetectFileFormat = BabelFiles.FileType.MT101
                                    Else
                                        DetectFileFormat = BabelFiles.FileType.MT940
                                    End If
                                Else
                                    ' Valvoros Lokale Danske-format (MT940E)
                                    If Left(sTestLine, 3) = "ä4:" Then
                                        ' A first line starting with these three characters is
                                        ' MT940E_Handelbanken only when the second line starts
                                        ' with ":20:". Otherwise the tests go on.
                                        If Left(sRestString, 4) = ":20:" Then
                                            DetectFileFormat = BabelFiles.FileType.MT940E_Handelbanken
                                            Exit Function
                                        End If
                                    End If

                                    If Left(sTestLine, 9) = "AH100TBUK" Then ' TBU IncomingPayments
                                        DetectFileFormat = BabelFiles.FileType.DnBTBUKIncoming
                                    ElseIf Left(sTestLine, 3) = "FI0" Then
                                        DetectFileFormat = BabelFiles.FileType.SEK2
                                    ElseIf Left(sTestLine, 27) = ";;;;;;;;;;;;;;;;;;;Nattsafe" Then ' Excel
                                        ' The prefix is nineteen semicolons followed by
                                        ' "Nattsafe", 27 characters in all.
                                        DetectFileFormat = BabelFiles.FileType.ControlConsultExcel
                                    Else
                                        ' Check for specific postions on the lines.
                                        '----------------------------------------------------------------------------------
                                        If UCase(Mid(sTestLine, 72, 9)) = "BANKGIROT" Then
                                            ' Sendersegment
                                            If Left(sTestLine, 2) = "00" Then
                                                ' OCR_Bankgirot needs "BANKGIROT" at positions 72-80
                                                ' of the first line, a first line beginning "00" and
                                                ' a second line beginning "10".
                                                If Left(sRestString, 2) = "10" Then
                                                    DetectFileFormat = BabelFiles.FileType.OCR_Bankgirot
                                                    Exit Function
                                                End If
                                            End If
                                        End If

                                        ' Null characters and the "ÿþ" pair are stripped before
                                        ' comparing, so a sample with a null after each character
                                        ' still yields "01BGMAX". After the same null removal, the
                                        ' second line must start with "05".
                                        If UCase(Left(Replace(Replace(sTestLine, vbNullChar, ""), "ÿþ", ""), 7)) = "01BGMAX" Then
                                            If Left(Replace(sRestString, vbNullChar, ""), 2) = "05" Then
                                                DetectFileFormat = BabelFiles.FileType.BgMax
                                                Exit Function
                                            End If
                                        End If

                                        ' Autogiro_Bankgirot accepts "AUTOGIRO9900" at positions
                                        ' 11-22 or "01AUTOGIRO" at the start. In both cases the
                                        ' line must begin with "01".
                                        If UCase(Mid(sTestLine, 11, 12)) = "AUTOGIRO9900" Or UCase(Mid(sTestLine, 1, 10)) = "01AUTOGIRO" Then
                                            If Left(sTestLine, 2) = "01" Then
                                                DetectFileFormat = BabelFiles.FileType.Autogiro_Bankgirot
                                                Exit Function
                                            End If
                                        End If

                                        ' SEB_Sisu is identified by "SESISU" at positions 25-30 of
                                        ' the first line. Every other test in this part sits in
                                        ' the Else branch.
                                        If Mid(sTestLine, 25, 6) = "SESISU" Then
                                            DetectFileFormat = BabelFiles.FileType.SEB_Sisu
                                        Else
                                            ' Miderel SE Plusgirot Fakturabetalning Service
                                            If Left(sTestLine, 1) = "0" Then
                                                ' A first line that starts with "0" and is exactly
                                                ' 80 characters once CR is removed, followed by a
                                                ' second line starting with "1", is
                                                ' Miderel_SE_Plusgirot_FakturabetalningService.
                                                If Len(Replace(sTestLine, vbCr, "")) = 80 And Left(sRestString, 1) = "1" Then
                                                    DetectFileFormat = BabelFiles.FileType.Miderel_SE_Plusgirot_FakturabetalningService
                                                ElseIf Len(Replace(Replace(sTestLine, vbLf, Nothing), vbCr, Nothing)) >= 80 Then
                                                    If Mid(sTestLine, 79, 1) = "2" Then
                                                        ' Check if one of the two first positions is a valid 2-digit year
                                                        x = CShort(Val(Format(Now, "yy")))
                                                        If Val(Mid(sTestLine, 10, 2)) - x > -3 And Val(Mid(sTestLine, 10, 2)) - x < 1 Then
                                                            If Left(sRestString, 1) = "2" Then
                                                                DetectFileFormat = BabelFiles.FileType.Leverantorsbetalningar
                                                                Exit Function
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If Left(sTestLine, 1) = "0" Then
                                                ' This applies the same Leverantorsbetalningar rule
                                                ' with an exact length of 80 after removing LF and
                                                ' CR. The two-digit year comes from VB6.Format
                                                ' instead of Format.
                                                If Len(Replace(Replace(sTestLine, vbLf, ""), vbCr, "")) = 80 Then
                                                    If Mid(sTestLine, 79, 1) = "2" Then
                                                        ' Check if one of the two first positions is a valid 2-digit year
                                                        x = CShort(VB6.Format(Now, "YY"))
                                                        If Val(Mid(sTestLine, 10, 2)) - x > -3 And Val(Mid(sTestLine, 10, 2)) - x < 1 Then
                                                            If Left(sRestString, 1) = "2" Then
                                                                DetectFileFormat = BabelFiles.FileType.Leverantorsbetalningar
                                                                Exit Function
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' CrLf terminated
                                            If Left(sTestLine, 2) = "11" And Mid(sTestLine, 19, 8) = "LEVERANT" Then
                                                ' Avprickningslister eller Leverantørbetalinger
                                                If Mid(sTestLine, 47, 1) = "4" Then
                                                    ' In "LEVERANT" header lines, a "4" at position 47
                                                    ' selects Avprickning and any other character
                                                    ' selects Leverantorsbetalningar. A "BLANKETT"
                                                    ' header always means Avprickning.
                                                    DetectFileFormat = BabelFiles.FileType.Avprickning
                                                Else
                                                    DetectFileFormat = BabelFiles.FileType.Leverantorsbetalningar
                                                End If
                                            ElseIf Left(sTestLine, 2) = "11" And Mid(sTestLine, 19, 8) = "BLANKETT" Then
                                                ' Avprickningslister
                                                DetectFileFormat = BabelFiles.FileType.Avprickning
                                            ElseIf Left(sTestLine, 4) = """ERH" Then
                                                ' 19.09.2017
                                                DetectFileFormat = BabelFiles.FileType.Valvoro_DK_Domestic
                                            ElseIf Left(sTestLine, 9) = "000000010" Then
                                                ' ErhvervsGiro
                                                DetectFileFormat = BabelFiles.FileType.ErhvervsGiro_Udbetaling
                                            ElseIf Left(sTestLine, 3) = "LM0" Then
                                                DetectFileFormat = BabelFiles.FileType.LM_Domestic_Finland
                                            ElseIf Left(sTestLine, 4) = "LUM2" Then
                                                DetectFileFormat = BabelFiles.FileType.LUM_International_Finland
                                            Else
                                                ' Do a test for MiderelUnitel, date YYYYMMDD in first column
                                                If (Len(sTestLine) - Len(Replace(sTestLine, ",", ""))) > 50 Then
                                                    ' assume comma-delimited
                                                    sDelim = ","
                                                    ' The first line counts as comma-delimited when it
                                                    ' holds more than 50 commas. Quote code 34 and the
                                                    ' double-quote string are passed to xDelim along
                                                    ' with the delimiter.
                                                    iQuote = 34
                                                    sQuote = """"
                                                    sPreQuoteChars = ""
                                                    sError = ""
                                                    ' The value xDelim returns, with double quotes
                                                    ' removed, must be eight numeric characters forming
                                                    ' a plausible date. The year must lie within four of
                                                    ' the current year, the month must be below 13 and
                                                    ' the day below 32. A month of 13 or a year five
                                                    ' away fails.
                                                    sPartLine = Replace(xDelim(sTestLine, sDelim, iQuote, sQuote, sPreQuoteChars, sError), """", "")
                                                    If Len(sPartLine) = 8 Then
                                                        If IsNumeric(sPartLine) Then
                                                            If Year(Now) - Val(Left(sPartLine, 4)) > -5 And Year(Now) - Val(Left(sPartLine, 4)) < 5 Then
                                                                If Val(Mid(sPartLine, 5, 2)) < 13 Then
                                                                    If Val(Right(sPartLine, 2)) < 32 Then
                                                                        DetectFileFormat = BabelFiles.FileType.MiderelUnitel
                                                                        Exit Function
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                If Len(sTestString) > 17 Then
                                                    ' Sydbank needs a sample longer than 17 characters
                                                    ' and a first line that begins with the quoted
                                                    ' "IB000000000000" field and a comma.
                                                    If Left(sTestLine, 17) = """IB000000000000""," Then
                                                        DetectFileFormat = BabelFiles.FileType.Sydbank
                                                        Exit Function
                                                    End If
                                                End If

                                                ' Quatetro_Norge is matched on a fixed
                                                ' twelve-character prefix ending in a semicolon. The
                                                ' following branches, Velsavo and bec, exclude it.
                                                If Left(sTestLine, 12) = "51040516542;" Then
                                                    DetectFileFormat = BabelFiles.FileType.Quatetro_Norge
                                                ElseIf Left(sTestLine, 26) = "Home Allotment Listing For" Then
                                                    DetectFileFormat = BabelFiles.FileType.Velsavo
                                                ElseIf Left(sTestLine, 3) = "200" And Left(sRestString, 2) = "35" Then
                                                    DetectFileFormat = BabelFiles.FileType.bec
                                                Else
                                                    ' Miderel Innbet Ktoinf utl, 31.10.2013
                                                    If Left(sTestLine, 2) = "21" And Left(sRestString, 2) = "23" Then
                                                        ' The second line's characters 3-4 must be digits by
                                                        ' vbIsNumeric. The current two-digit year minus
                                                        ' those digits must then be below 4. With current
                                                        ' year N, the values N-3 up to N pass, and so does
                                                        ' any value above N, because the test sets no lower
                                                        ' limit.
                                                        If vbIsNumeric(Mid(sRestString, 3, 2), "0123456789") Then
                                                            If CDbl(VB6.Format(Now, "YY")) - CDbl(Mid(sRestString, 3, 2)) < 4 Then
                                                                DetectFileFormat = BabelFiles.FileType.Miderel_Innbet_Ktoinf_utl
                                                                Exit Function
                                                            End If
                                                        End If
                                                    End If

                                                    ' BOLS through "110000001" also needs the whole
                                                    ' sample to be exactly 60 characters long. The
                                                    ' "FACTOR" variant has no length condition.
                                                    If Left(sTestLine, 9) = "110000001" And Len(sTestString) = 60 Then ' added 11.09.2013
                                                        DetectFileFormat = BabelFiles.FileType.BOLS
                                                    ElseIf Left(sTestLine, 14) = "11000001FACTOR" Then ' added 12.02.2015
                                                        DetectFileFormat = BabelFiles.FileType.BOLS
                                                    ElseIf InStr(1, sTestString, "#BBMANUELL#") > 0 Then
                                                        ' added 25.02.2015 - Excel payments
                                                        DetectFileFormat = BabelFiles.FileType.KLINK_ExcelUtbetaling
                                                    ElseIf Left(sTestLine, 4) = "BOLS" And InStr(sTestString, ";") > 0 Then
                                                        DetectFileFormat = BabelFiles.FileType.QUANERIABOLS
                                                    ElseIf Left(sTestLine, 5) = "K9409" Then
                                                        ' added 04.06.2018
                                                        DetectFileFormat = BabelFiles.FileType.QuaneRia_Kunde
                                                    ElseIf Left(sTestLine, 1) = "K" And Mid(sTestLine, 3, 4) = "9409" Then
                                                        ' added 04.06.2018
                                                        DetectFileFormat = BabelFiles.FileType.QuaneRia_Kunde
                                                    ElseIf Len(sTestString) - Len(Replace(sTestString, ";", "")) = 18 And Len(sTestLine) = 147 Then
                                                        ' changed 20.11.2014, first tests for ; dividers, must be 18, and length = 147
                                                        DetectFileFormat = BabelFiles.FileType.VelrizaOutgoing
                                                    ElseIf (InStr("1789", Left(sTestLine, 1)) > 0) And Len(sTestLine) = 129 Then
                                                        ' must start with 1,7,8,9 and length = 129
                                                        DetectFileFormat = BabelFiles.FileType.QuaneRia_Faktura
                                                    ElseIf (InStr("1789", Left(sTestLine, 1)) > 0) And Len(sTestString) - Len(Replace(sTestString, ";", "")) > 10 Or Len(sTestString) - Len(Replace(sTestString, vbTab, "")) > 10 Then
                                                        ' VelrizaOutgoing counts semicolons over the whole
                                                        ' sample (exactly 18) but measures length on the
                                                        ' first line alone (147). For this QuaneRia_Faktura
                                                        ' branch, And binds tighter than Or. More than ten
                                                        ' tabs anywhere in the sample is therefore enough on
                                                        ' its own, while the semicolon route also needs a
                                                        ' first character of 1, 7, 8 or 9.
                                                        DetectFileFormat = BabelFiles.FileType.QuaneRia_Faktura
                                                    ElseIf Left(sTestString, 5) = "OCR;0" Then ' changed 12.01.2012
                                                        DetectFileFormat = BabelFiles.FileType.SG_ClientReporting
                                                    Else
                                                        If Left(sTestLine, 2) = "H;" Then ' FLERSTEGSLEVERANDØRAVTALER
                                                            ' A first line starting "H;" selects
                                                            ' ZalneNiaFactoring only when the second line begins
                                                            ' with a fixed nine-digit number and a semicolon.
                                                            ' Otherwise the chain continues.
                                                            If Left(sRestString, 10) = "981161408;" Then
                                                                DetectFileFormat = BabelFiles.FileType.ZalneNiaFactoring
                                                                Exit Function
                                                            End If
                                                        End If

                                                        ' test for Valrobex S2000 PAYMUL - one-liner
                                                        If sTestString = "00000008080 00088114 S2000" Then
                                                            ' The entire sample, not just the first line, must
                                                            ' equal this string. The file may hold nothing else,
                                                            ' not even a line ending.
                                                            DetectFileFormat = BabelFiles.FileType.Valrobex_S2000_PAYMUL
                                                        ElseIf Left(sTestString, 7) = "AHDRACH" Or Left(sTestString, 7) = "AHDRLBX" Then
                                                            ' DnBNORUS_ACH_Matching
                                                            DetectFileFormat = BabelFiles.FileType.DnBNORUS_ACH_Matching
                                                        ElseIf Left(sTestString, 4) = ":20:" Then
                                                            ' 15.02.2021
                                                            DetectFileFormat = BabelFiles.FileType.MT940
                                                        ElseIf Left(sTestString, 4) = ":20:" And Mid(sTestString, 12, 5) = "MT940" Then
                                                            DetectFileFormat = BabelFiles.FileType.DnBNORUS_ACH_Matching
                                                        Else
                                                            '-----------------------------------------------------------------------
                                                            ' PAYMENT
                                                            '-----------------------------------------------------------------------
                                                            If Left(sTestLine, 8) = "PAYMENT;" Then
                                                                ' VelrizaIncoming needs "PAYMENT;" at the start and
                                                                ' exactly 13 semicolons in the first line, which
                                                                ' means 14 fields.
                                                                If (Len(sTestLine) - Len(Replace(sTestLine, ";", ""))) = 13 Then
                                                                    DetectFileFormat = BabelFiles.FileType.VelrizaIncoming
                                                                    Exit Function
                                                                End If
                                                            End If

                                                            If Left(sTestLine, 10) = "MH00PAYEXT" Then
                                                                ' Giro Direkt Plusgiro
                                                                DetectFileFormat = BabelFiles.FileType.GiroDirekt_Plusgiro
                                                            ElseIf Left(sTestLine, 9) = "11ABNAX01" Then
                                                                ' Added 01.12.2010
                                                                ' ABNAmro BTL91
                                                                DetectFileFormat = BabelFiles.FileType.ABNAmro_BTL91
                                                            ElseIf Left(sTestLine, 1) = "0" And Mid(sTestLine, 8, 12) = Space(12) And Mid(sTestLine, 23, 2) = "51" And Len(sTestLine) = 129 Then
                                                                ' Added 09.09.2011
                                                                ' ISABEL APS130/51 Foreign Payments Incoming
                                                                DetectFileFormat = BabelFiles.FileType.ISABEL_APS130_Foreign
                                                            ElseIf Left(sTestLine, 5) = ":32V:" Then
                                                                ' Added 28.02.2012
                                                                ' SebScreen for Finland
                                                                DetectFileFormat = BabelFiles.FileType.SebScreen_Finland
                                                            ElseIf InStr(1, Mid(sTestLine, 266, 22), "Givertelefonen") > 0 Then
                                                                ' Givertelefon is found by searching 22 characters
                                                                ' from position 266. The first line must be at least
                                                                ' that long for the text to be seen.
                                                                DetectFileFormat = BabelFiles.FileType.Givertelefon
                                                            ElseIf Mid(sTestLine, 1, 5) = "0256Q" Then
                                                                ' Added 13.08.2012 DTAZV
                                                                DetectFileFormat = BabelFiles.FileType.DTAZV
                                                            ElseIf EmptyString(sTestString) Then
                                                                ' Added 23.08.2022
                                                                ' identify an empty file
                                                                DetectFileFormat = BabelFiles.FileType.EmptyFileFormat
                                                            Else
                                                                ' The tests from here down exclude nothing, and
                                                                ' several lack Exit Function. When more than one
                                                                ' matches, the last assignment stands. For example,
                                                                ' a 90-character first line starting "0" is set to
                                                                ' KTL and keeps that type unless a later test also
                                                                ' assigns. "Account Number" is compared from the
                                                                ' second character, with "Currency" at positions
                                                                ' 19-26.
                                                                If Mid(sTestLine, 2, 14) = "Account Number" Then
                                                                    ' Changed 13.09.2012
                                                                    If Mid(sTestLine, 19, 8) = "Currency" Then
                                                                        DetectFileFormat = BabelFiles.FileType.SEB_CI_Incoming
                                                                        Exit Function
                                                                    End If
                                                                End If

                                                                If Left(sTestLine, 8) = "NETTING," Then
                                                                    ' Added 15.11.2012 Netting
                                                                    If InStr(1, sTestLine, ",FINAL,") > 0 Then
                                                                        ' Alnetro_netting needs "NETTING," at the start and
                                                                        ' ",FINAL," anywhere in the first line.
                                                                        DetectFileFormat = BabelFiles.FileType.Alnetro_netting
                                                                        Exit Function
                                                                    End If
                                                                End If

                                                                If Left(sTestLine, 5) = "OH;1;" Then
                                                                    ' Elavon_2017 needs an "OH;1;" header and a second
                                                                    ' line that starts an SD, BD or TD record numbered
                                                                    ' 2.
                                                                    If Left(sRestString, 5) = "SD;2;" Or Left(sRestString, 5) = "BD;2;" Or Left(sRestString, 5) = "TD;2;" Then
                                                                        DetectFileFormat = BabelFiles.FileType.Elavon_2017
                                                                        Exit Function
                                                                    End If
                                                                End If

                                                                If Left(sTestLine, 16) = "F000;00000000001" Then
                                                                    ' IndexOf with start index 1 and a result above 0
                                                                    ' means the text must occur after the first
                                                                    ' character, and the search is case-sensitive.
                                                                    ' Without it, an F000 header leaves the result
                                                                    ' unchanged.
                                                                    If sTestLine.IndexOf("Scs transact", 1) > 0 Then
                                                                        DetectFileFormat = BabelFiles.FileType.Swedbank_CardReconciliation
                                                                    End If
                                                                End If

                                                                ' Summary of fee file
                                                                If Left(sTestLine, 2) = "T;" Then
                                                                    ' A "T;" line with exactly five semicolons, that is
                                                                    ' six fields, is the fee summary.
                                                                    If (sTestLine.Length - sTestLine.Replace(";", "").Length) = 5 Then
                                                                        DetectFileFormat = BabelFiles.FileType.Evdarel_Gebyr
                                                                    End If
                                                                End If

                                                                ' Left of five characters equals an empty string
                                                                ' only when the first line is empty.
                                                                ' Excel_Incoming_DIV is therefore set only for an
                                                                ' empty first line, such as a sample that begins
                                                                ' with a line feed, combined with sSpecial "SGF_EQ".
                                                                If Left(sTestLine, 5) = "" Then
                                                                    If sSpecial = "SGF_EQ" Then
                                                                        DetectFileFormat = BabelFiles.FileType.Excel_Incoming_DIV
                                                                    End If
                                                                End If

                                                                If Left(sTestLine, 1) = "0" And sTestLine.Length = 90 Then
                                                                    ' Tillgodobevis (KTL) Miderel
                                                                    DetectFileFormat = BabelFiles.FileType.KTL
                                                                End If

                                                                ' TITO needs "T00" at the start and a first line of
                                                                ' exactly 322 characters.
                                                                If Left(sTestLine, 3) = "T00" And sTestLine.Length = 322 Then
                                                                    ' Segment 'T00'
                                                                    DetectFileFormat = BabelFiles.FileType.TITO
                                                                End If

                                                                If sTestLine.Length > 30 Then
                                                                    ' The length guard above keeps Substring from
                                                                    ' throwing on short lines. The header compared is
                                                                    ' the first 23 characters.
                                                                    If sTestLine.Substring(0, 23) = "Sak_Nr;Sak_Ref2;Sak_ref" Then
                                                                        ' Internal format in CSV
                                                                        ' Test added 06.04.2022
                                                                        DetectFileFormat = BabelFiles.FileType.Ralraren_Internal
                                                                    End If
                                                                End If

                                                                ' 04.03.2024 - check for Bambora CSV format
                                                                If Not EmptyString(sTestLine) Then
                                                                    If sTestLine.Length > 600 Then
                                                                        ' Substring(0, 47) is only reached for first lines
                                                                        ' longer than 600 characters.
                                                                        If sTestLine.Substring(0, 47) = "Report Creation Date;Settlement Date;To Account" Then
                                                                            DetectFileFormat = BabelFiles.FileType.Bambora_CSV
                                                                        End If
                                                                    End If
                                                                End If

                                                                ' 25.09.2024
                                                                ' Test for internal migration
                                                                If Not EmptyString(sTestLine) Then
                                                                    ' Migration files are recognised only by an exact
                                                                    ' whole-line match, with no prefix or length
                                                                    ' tolerance.
                                                                    If sTestLine = "FILFRAMODHINORGE" Then
                                                                        DetectFileFormat = BabelFiles.FileType.Garnoto_migrering
                                                                    End If
                                                                End If

                                                                ' 06.02.2025
                                                                ' Bambora CSV format - Norwegian header
                                                                If Not EmptyString(sTestLine) Then
                                                                    If sTestLine.Length > 700 Then
                                                                        ' This variant needs more than 700 characters and
                                                                        ' compares 20 characters starting at index 1, so the
                                                                        ' first character of the line is ignored.
                                                                        If sTestLine.Substring(1, 20) = "Report Creation Date" Then
                                                                            DetectFileFormat = BabelFiles.FileType.Bambora_CSV
                                                                        End If
                                                                    End If
                                                                End If

                                                                ' Test for migration test file, just the first header line
                                                                If Not EmptyString(sTestLine) Then
                                                                    ' Unlike the neighbouring tests, this exact header
                                                                    ' match returns at once, so no later step can change
                                                                    ' it.
                                                                    If sTestLine = "NavnKunde;Beløp;KidMN" Then
                                                                        DetectFileFormat = BabelFiles.FileType.Garnoto_TestMigrering
                                                                        Exit Function
                                                                    End If
                                                                End If

                                                                ' Any first line starting "<?xml" that gets this
                                                                ' far, along with TBIW or TBIR, is reported as
                                                                ' TBIXML. Unrecognised XML therefore ends here
                                                                ' rather than at the message box, and it replaces
                                                                ' any type assigned just above.
                                                                If Left(sTestLine, 4) = "TBIW" Or Left(sTestLine, 5) = "<?xml" Or Left(sTestLine, 4) = "TBIR" Then
                                                                    ' THIS IS A TBI File
                                                                    DetectFileFormat = BabelFiles.FileType.TBIXML
                                                                Else
                                                                    ' When RunTime() returns False, a run on one fixed
                                                                    ' calendar day returns Evdemex_NetsEasy here. It
                                                                    ' replaces whatever the preceding tests of this
                                                                    ' block assigned.
                                                                    If Not RunTime() Then
                                                                        ' 01.04.2025
                                                                        If Format(Today, "yyyyMMdd").Substring(0, 8) = "20250401" Then
                                                                            DetectFileFormat = BabelFiles.FileType.Evdemex_NetsEasy
                                                                            Exit Function
                                                                        End If
                                                                    End If

                                                                    ' The message appears only when the result still
                                                                    ' equals Unknown after all tests and bShowMessage is
                                                                    ' True. Either way the function then returns that
                                                                    ' value.
                                                                    If DetectFileFormat = BabelFiles.FileType.Unknown Then
                                                                        If bShowMessage Then
                                                                            ' The text comes from LRSCommon message 20026 with
                                                                            ' the file name inserted. MsgBox is modal and blocks
                                                                            ' until the user closes it.
                                                                            MsgBox(LRSCommon(20026, sFilename, Nothing, Nothing), MsgBoxStyle.Critical, "DetectFileFormat")
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Function

End Module
