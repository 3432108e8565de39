Imports System.IO
Imports System.Xml
Imports Scripting
Imports valdeNia
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support

Partial Module bb_utils

    ''' <summary>
    ''' Classifies a file by reading at most its first 2000 characters and testing prefixes,
    ''' fixed-column fields, separator counts and markers in a long If/ElseIf chain. In most of the
    ''' chain the first matching test decides. In the innermost sequence several tests may assign in
    ''' turn, and the last one that matches stands. An unmatched file returns the enum's zero value,
    ''' and with bShowMessage a message box names the file. sSpecial takes part in only one test.
    ''' </summary>
    Public Function DetectFileFormat(ByRef sFilename As String, Optional ByVal bShowMessage As Boolean = True, Optional ByVal sSpecial As String = "") As BabelFiles.FileType
        ' Find BabelFileType based on the content of the first lines of the file
        Dim FileFormat As BabelFiles.FileType
        ' LineOne is the first line with CR and LF removed. LineTwo holds everything after the
        ' first LF in the buffer, not just the second line. IndexOf and InStr on LineTwo therefore
        ' search all later lines in the window, while Left on it sees only the start of the second
        ' line.
        Dim LineOne As String = ""
        Dim LineTwo As String = ""
        Dim sString As String = ""
        ' True when the buffer holds at least one LF. It decides whether the buffer is split into
        ' LineOne and LineTwo below.
        Dim lLinebreakPosition As Boolean
        ' The Scripting runtime's FileSystemObject opens the file as text. An error from
        ' OpenTextFile, such as a missing file, goes straight to the caller, because this function
        ' has no error handling.
        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        oFile = oFs.OpenTextFile(sFilename, Scripting.IOMode.ForReading)
        If Not oFile.AtEndOfStream Then
            ' Read(2000) returns up to 2000 characters, or the whole file if it is shorter. Every
            ' test below works only on this window, so markers beyond it are never seen. An empty
            ' file leaves sString empty.
            sString = oFile.Read(2000)
            ' Find Linebreaktype
            If InStr(sString, vbLf) > 0 Then
                lLinebreakPosition = True
            Else
                lLinebreakPosition = False
            End If
        End If

        If lLinebreakPosition Then
            ' Only the first LF splits the buffer. CR is removed from LineOne so CRLF and LF files
            ' give the same first line, while LineTwo keeps its CRs. Example: a buffer of AB, CR,
            ' LF, CD, CR, LF, EF gives LineOne AB and LineTwo CD, CR, LF, EF.
            LineOne = Replace(Replace(Left(sString, InStr(sString, vbLf) - 1), vbCr, ""), vbLf, "")
            LineTwo = Mid(sString, InStr(sString, vbLf) + 1)
        Else
            ' With no LF the whole buffer is one line and LineTwo stays empty, so every test that
            ' needs text in LineTwo fails.
            LineOne = sString
            LineTwo = ""
        End If

        If RunTime() = False Then
            If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = "20220518" Then
                FileFormat = BabelFiles.FileType.Telepay_TBIO_Pain001
                Return FileFormat
            End If
        End If

        ' This branch and the ones down to the MH prefix close the file themselves and end at the
        ' final Return. The XML declaration may appear anywhere in LineOne, and the element
        ' anywhere after the first LF within the window.
        If LineOne.IndexOf("<?xml version=") > -1 And LineTwo.IndexOf("<settlement>") > -1 Then
            FileFormat = BabelFiles.FileType.Vipps
            oFile.Close()
            oFile = Nothing

        ElseIf LineOne.IndexOf("ApplicationResponse") > -1 And LineOne.IndexOf("NDCAPXMLD54O") > -1 Then
            ' XML ZENMETRO
            FileFormat = BabelFiles.FileType.ZENMETRO_XML_D54
            ' The four ApplicationResponse branches differ only by the service code that must also
            ' appear somewhere in LineOne. Each closes the file before leaving the chain.
            oFile.Close()
            oFile = Nothing

        ElseIf LineOne.IndexOf("ApplicationResponse") > -1 And LineOne.IndexOf("NDARCRAXMLO") > -1 Then
            ' XML ZENMETRO
            FileFormat = BabelFiles.FileType.ZENMETRO_CASH_REGISTER
            oFile.Close()
            oFile = Nothing

        ElseIf LineOne.IndexOf("ApplicationResponse") > -1 And LineOne.IndexOf("NDARSTXMLO") > -1 Then
            ' XML ZENMETRO
            FileFormat = BabelFiles.FileType.Camt053
            oFile.Close()
            oFile = Nothing

        ElseIf LineOne.IndexOf("ApplicationResponse") > -1 And LineOne.IndexOf("NDCAPXMLO") > -1 Then
            ' XML ZENMETRO
            FileFormat = BabelFiles.FileType.Pain002
            oFile.Close()
            oFile = Nothing

        ElseIf LineOne.IndexOf("UploadFile") > -1 And LineOne.IndexOf("NDCAPXMLI") > -1 Then
            ' Xml-filformat ZENMETRO innbetaling
            FileFormat = BabelFiles.FileType.ISO20022_Pain
            ' An UploadFile element with its service code in LineOne is classed as the ISO 20022
            ' payment type.
            oFile.Close()
            oFile = Nothing

        ElseIf Left(LineOne, 4) = "MH00" Or Left(LineOne, 4) = "MH01" Then
            ' A first line starting MH00 or MH01 is classed by these four characters alone.
            FileFormat = BabelFiles.FileType.Swift_MT101_No
            oFile.Close()
            oFile = Nothing

        Else
            ' Two XML prefixes are accepted: the plain declaration, and the same text preceded by
            ' the UTF-8 byte-order mark as it appears when the file is read as single-byte text.
            ' The namespace must appear in LineTwo after its first character, since IndexOf > 0
            ' does not count position 0.
            If Left(LineOne, 14) = "<?xml version=" Or Left(LineOne, 17) = "ï»¿<?xml version=" Then
                If LineTwo.IndexOf("http://app.teller.no") > 0 Then
                    ' Added 08.02.2018
                    FileFormat = BabelFiles.FileType.XMLTeller_Norway
                    oFile.Close()
                    oFile = Nothing
                    Return FileFormat
                End If
            End If
            ' A LineTwo longer than 50 characters that holds the report element after its first
            ' character returns here. Shorter or non-matching XML continues to the tests below.
            If Left(LineOne, 14) = "<?xml version=" Or Left(LineOne, 17) = "ï»¿<?xml version=" Then
                If LineTwo.Length > 50 Then
                    If LineTwo.IndexOf("EurolineReport") > 0 Then
                        FileFormat = BabelFiles.FileType.Euroline
                        oFile.Close()
                        oFile = Nothing
                        Return FileFormat
                    End If
                End If

            End If

            ' A header line starting FMS01 with a specific eight-character code at characters 18
            ' to 25 is skipped. The second line becomes LineOne and the rest becomes LineTwo, so
            ' the later tests classify the file by its second record.
            If Left(LineOne, 5) = "FMS01" Then
                If Mid(sString, 18, 8) = "NOKRE101" Then
                    ' 19.02.2020
                    ' Move content in LineTwo to LineOne
                    LineOne = Left(LineTwo, InStr(LineTwo & vbLf, vbLf) - 1)
                    ' Appending vbLf on the line above keeps Left from getting a negative length.
                    ' If LineTwo has no LF, InStr here returns 0 and Mid from position 1 leaves
                    ' LineTwo unchanged, so LineOne and LineTwo then hold the same text.
                    LineTwo = Mid(LineTwo, InStr(LineTwo, vbLf) + 1)
                End If
            End If

            ' Everything below works only on the strings already read, so the file is closed here
            ' once for all remaining tests. The Return statements further down need no other
            ' cleanup.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If


            ' Mid positions are 1-based, so this checks characters 41 to 51 of LineOne. Mid
            ' returns an empty string for positions past the end, so short lines simply fail this
            ' test.
            If Mid(LineOne, 41, 11) = "FIRST UNION" Then
                FileFormat = BabelFiles.FileType.First_Union_ACH
            Else

                ' The declaration with version 1.0 in double or single quotes is searched
                ' case-insensitively anywhere in LineOne. Only then are the ISO 20022 namespaces
                ' tested, each first within the first 200 characters of LineOne and then anywhere
                ' in LineTwo. The order is camt.054, camt.053, pain.002, pain.001, and the first
                ' namespace found decides.
                If InStr(1, LineOne, "<?xml version=" & Chr(34) & "1.0" & Chr(34), CompareMethod.Text) > 0 Or InStr(1, LineOne, "<?xml version=" & Chr(39) & "1.0" & Chr(39), CompareMethod.Text) > 0 Then
                    ' Can now test further
                    If InStr(Left(LineOne, 200), "20022:tech:xsd:camt.054.", CompareMethod.Text) > 0 Then
                        FileFormat = BabelFiles.FileType.Camt054
                        Return FileFormat
                    ElseIf InStr(LineTwo, "20022:tech:xsd:camt.054.", CompareMethod.Text) > 0 Then
                        FileFormat = BabelFiles.FileType.Camt054
                        Return FileFormat
                    ElseIf InStr(Left(LineOne, 200), "20022:tech:xsd:camt.053.", CompareMethod.Text) > 0 Then
                        FileFormat = BabelFiles.FileType.Camt053
                        Return FileFormat
                    ElseIf InStr(LineTwo, "20022:tech:xsd:camt.053.", CompareMethod.Text) > 0 Then
                        FileFormat = BabelFiles.FileType.Camt053
                        Return FileFormat
                    ElseIf InStr(Left(LineOne, 200), "20022:tech:xsd:pain.002.", CompareMethod.Text) > 0 Then
                        FileFormat = BabelFiles.FileType.Pain002  ' 31.01.2012 - lagt på denne
                        Return FileFormat
                    ElseIf InStr(LineTwo, "20022:tech:xsd:pain.002.", CompareMethod.Text) > 0 Then
                        FileFormat = BabelFiles.FileType.Pain002
                        Return FileFormat
                    ElseIf InStr(Left(LineOne, 200), "20022:tech:xsd:pain.001.", CompareMethod.Text) > 0 Then
                        FileFormat = BabelFiles.FileType.ISO20022_Pain
                        Return FileFormat
                    ElseIf InStr(Left(LineOne, 200), "pain.001.001.03", CompareMethod.Text) > 0 Then
                        ' A bare pain.001.001.03 version string within the first 200 characters
                        ' also counts when the 20022:tech:xsd namespace test has failed. LineTwo
                        ' is not searched for this string.
                        FileFormat = BabelFiles.FileType.ISO20022_Pain
                        Return FileFormat
                    ElseIf InStr(LineTwo, "20022:tech:xsd:pain.001.", CompareMethod.Text) > 0 Then
                        FileFormat = BabelFiles.FileType.ISO20022_Pain
                        Return FileFormat
                    End If
                End If

                ' Left(LineOne, 43) is exactly the length of the declaration with ISO-8859-1
                ' encoding: 5 for <?xml, 14 up to version=, 19 after the quoted 1.0, 29 after
                ' encoding=, 41 after the quoted encoding, plus 2 for ?>. The match is
                ' case-sensitive, unlike the UTF-8 test below.
                If Left(LineOne, 43) = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "iso-8859-1" & Chr(34) & "?>" Then
                    If Left(LineTwo, 14) = "<e_settlement>" Then
                        FileFormat = BabelFiles.FileType.XMLTeller_Norway
                        Return FileFormat
                    End If
                End If
                ' Here the root element itself is on the first line. LTrim lets the second line be
                ' indented before the Merchants element.
                If Left(LineOne, 12) = "<SchemaRoot>" Then
                    If Left(LTrim(LineTwo), 22) = "<Merchants MerchantNo=" Then
                        ' Added 08.12.2016  - New file from Teller
                        FileFormat = BabelFiles.FileType.XMLTeller_Norway
                        Return FileFormat
                    End If
                End If
                ' UCase on LineOne together with the upper-case pattern makes this declaration
                ' test case-insensitive, while the namespace in LineTwo must match exactly.
                If InStr(1, UCase(LineOne), "<?XML VERSION=" & Chr(34) & "1.0" & Chr(34) & " ENCODING=" & Chr(34) & "UTF-8" & Chr(34) & "?>") <> 0 Then
                    If InStr(1, LineTwo, "http://teller.no/XMLSchema") <> 0 Then
                        ' Added 20.12.2018  - New file from Teller
                        FileFormat = BabelFiles.FileType.XMLTeller_Norway
                        Return FileFormat
                    End If
                End If

                ' From here, many branches assign a format and fall through to the final Return
                ' instead of returning at once. Only one branch of each If/ElseIf chain runs.
                If Left(LineOne, 9) = "FILHEADER" Then
                    FileFormat = BabelFiles.FileType.Pronto
                ElseIf Left(LineOne, 16) = "Posenr;Dato;Idnr" Then
                    ' Added 11.11.2013
                    FileFormat = BabelFiles.FileType.Hiacc_Posten
                Else
                    ' A SWIFT statement without a header block: field tag :20: on the first line
                    ' and :25: at the start of the second.
                    If Left(LineOne, 4) = ":20:" Then
                        If Left(LineTwo, 4) = ":25:" Then
                            FileFormat = BabelFiles.FileType.BAHAMAS
                            Return FileFormat
                        End If
                    End If

                    ' The two nine-character AH100 prefixes are tested before the shorter 101 and
                    ' AH1 prefixes, because an AH1 test would also match them.
                    If Left(LineOne, 9) = "AH100TBUK" Then
                        FileFormat = BabelFiles.FileType.AvtaleGiroTelepay
                    ElseIf Left(LineOne, 9) = "AH100TBWK" Then
                        FileFormat = BabelFiles.FileType.MiderelStorebrand
                    ElseIf Left(LineOne, 3) = "101" And (Len(LineOne) = 95 Or Len(LineOne) = 94) Then
                        ' 20.05.2022
                        ' Fixed length records, with or without CR
                        FileFormat = BabelFiles.FileType.SpecialCodata
                    ElseIf Left(LineOne, 3) = "AH1" Then
                        ' Any other AH1 first line reaches this branch only after both
                        ' nine-character AH100 prefixes and the fixed-length 101 test have failed.
                        FileFormat = BabelFiles.FileType.AvtaleGiroTelepayECG
                    ElseIf Left(LineOne, 3) = "AH2" Then       '09.03.2019 intoduced this line
                        ' sString and LineOne share the same start, so these Mid$ positions index
                        ' the first line: characters 6 and 7, then 39 and 40, then 6 to 9. The
                        ' tests run in that order and the first match wins. An AH2 line that
                        ' matches none of them gets the final Else value.
                        If Mid$(sString, 6, 2) = "TK" Then
                            FileFormat = BabelFiles.FileType.AvtaleGiroTelepayTK
                            ' 13.07.2020
                        ElseIf Mid$(sString, 39, 2) = "10" Then
                            FileFormat = BabelFiles.FileType.AvtaleGiroTelepayTK
                            ' 12.01.2021
                        ElseIf Mid$(sString, 6, 4) = "TBIO" Then
                            FileFormat = BabelFiles.FileType.AvtaleGiroTelepayECG
                        Else
                            FileFormat = BabelFiles.FileType.Nets_AvtaleGiro
                        End If
                    Else
                        ' For an NY00 first line, the record type at the start of the second line
                        ' chooses among four formats, each returning at once. Any other second
                        ' line falls through the PX and EDIFACT tests, which an NY00 line cannot
                        ' match, and goes on to the deeper tests.
                        If Left(LineOne, 4) = "NY00" Then
                            If Left(LineTwo, 4) = "NY09" Or Left(LineTwo, 4) = "NY21" Then
                                FileFormat = BabelFiles.FileType.OCR
                                Return FileFormat
                            ElseIf Left(LineTwo, 4) = "NY04" Then
                                FileFormat = BabelFiles.FileType.Telepay_OLD
                                Return FileFormat
                            ElseIf Left(LineTwo, 4) = "NY01" Then
                                ' Old style Avtalegiro
                                FileFormat = BabelFiles.FileType.Telepay2_AvtaleGiro
                                Return FileFormat
                            ElseIf Left(LineTwo, 4) = "NY02" Then
                                FileFormat = BabelFiles.FileType.Pronto_OLD_BS50
                                Return FileFormat
                            End If
                        End If

                        If Left(LineOne, 2) = "PX" Then
                            ' PS 02.10.2009
                            FileFormat = BabelFiles.FileType.Norwegian

                        ElseIf Left(LineOne, 3) = "UNA" Or Left(LineOne, 4) = "UNB+" Then
                            ' For an EDIFACT interchange starting with a UNA service string or a
                            ' UNB segment, the message type is searched across LineOne joined to
                            ' LineTwo, which is the whole window apart from the first line break.
                            ' CONTRL is tested first, and a window with no known type defaults to
                            ' the credit transfer format.
                            If InStr(LineOne & LineTwo, "CONTRL") > 0 Then
                                FileFormat = BabelFiles.FileType.Telepay_EDI_Contrl
                            ElseIf InStr(LineOne & LineTwo, "CREMUL") > 0 Then
                                FileFormat = BabelFiles.FileType.Telepay_EDI_CreditTransfer
                            ElseIf InStr(LineOne & LineTwo, "PAYMUL") > 0 Then
                                FileFormat = BabelFiles.FileType.Telepay_EDI_IncomingPayment
                            ElseIf InStr(LineOne & LineTwo, "BANSTA") > 0 Then
                                FileFormat = BabelFiles.FileType.Telepay_EDI_BankStatement
                            ElseIf InStr(LineOne & LineTwo, "DEBMUL") > 0 Then
                                FileFormat = BabelFiles.FileType.Telepay_EDI_DirectDebit
                            ElseIf InStr(LineOne & LineTwo, "COACSU") > 0 Then
                                FileFormat = BabelFiles.FileType.Telepay_EDI_Informasjon
                            Else
                                FileFormat = BabelFiles.FileType.Telepay_EDI_CreditTransfer
                            End If

                        Else
                            ' Characters 37 to 39 must read TL1 and the text from character 40
                            ' must begin with TOTALIN. Otherwise the line continues to the tests
                            ' below.
                            If Left(LineOne, 2) = "00" And Mid(LineOne, 37, 3) = "TL1" Then
                                If Mid(LineOne, 40, 9) = "TOTALIN-T" Or Mid(LineOne, 40, 7) = "TOTALIN" Then
                                    FileFormat = BabelFiles.FileType.AdeccoNorsk
                                    Return FileFormat
                                End If
                            End If

                            If Left(LineOne, 5) = "0128A" Then
                                FileFormat = BabelFiles.FileType.WhinnyThePooh

                            Else
                                ' XML that reaches this point has matched none of the declaration
                                ' tests above. It returns here only if LineTwo holds both the
                                ' report element and the namespace.
                                If Left(LineOne, 5) = "<?xml" Then
                                    If LineTwo.Contains("SettlementReport") Then
                                        If LineTwo.Contains("http://vipps.no/xmlschema") Then
                                            FileFormat = BabelFiles.FileType.VippsReport
                                            Return FileFormat
                                        End If
                                    End If
                                End If

                                ' A UBL Invoice-2 namespace and an InvoiceTypeCode listID
                                ' attribute, both searched anywhere in LineTwo, together mark an
                                ' outgoing invoice.
                                If LineOne.IndexOf("<?xml version=") > -1 And LineTwo.IndexOf("urn:oasis:names:specification:ubl:schema:xsd:Invoice-2") > -1 And LineTwo.IndexOf("InvoiceTypeCode listID") > -1 Then
                                    'Peppol Eformidling
                                    FileFormat = BabelFiles.FileType.Peppol_Eformidling_Outgoing

                                ElseIf Left(LineOne, 4) = "#US#" Then
                                    FileFormat = BabelFiles.FileType.Bankdata
                                ElseIf Left(LineOne, 5) = Chr(34) & "CMM" & Chr(34) Then
                                    ' Quoted and unquoted forms of the same CMM prefix map to one
                                    ' format: five characters with quotes, or CMM followed by two
                                    ' spaces.
                                    FileFormat = BabelFiles.FileType.OCR_CMM

                                ElseIf Left(LineOne, 5) = "CMM  " Then
                                    FileFormat = BabelFiles.FileType.OCR_CMM

                                ElseIf Left(LineOne, 6) = Chr(34) & "CMBO" & Chr(34) Or Left(LineOne, 6) = Chr(34) & "CMUO" & Chr(34) Then
                                    FileFormat = BabelFiles.FileType.Bankgirot_CMBO
                                ElseIf Left(LineOne, 3) = "{1:" Then
                                    ' A first line starting {1: is a SWIFT basic header block. A
                                    ' specific identifier in LineOne is tested first. Otherwise
                                    ' :25: or :28D: must appear past the fifth character of
                                    ' LineTwo, and any other {1: file still gets the statement
                                    ' format.
                                    If InStr(LineOne, "NDEAFIHH") > 0 Then
                                        FileFormat = BabelFiles.FileType.FinlandUS
                                    ElseIf InStr(LineTwo, ":25:") > 5 Then
                                        FileFormat = BabelFiles.FileType.BAHAMAS
                                    ElseIf InStr(LineTwo, ":28D:") > 5 Then
                                        ' MT942
                                        FileFormat = BabelFiles.FileType.MT942
                                    Else
                                        FileFormat = BabelFiles.FileType.BAHAMAS
                                    End If
                                Else
                                    If Left(LineOne, 3) = "ä4:" Then
                                        If Left(LineTwo, 4) = ":20:" Then
                                            FileFormat = BabelFiles.FileType.FinlandUS
                                            Return FileFormat
                                        End If
                                    End If

                                    If Left(LineOne, 9) = "AH100TBUK" Then
                                        FileFormat = BabelFiles.FileType.AvtaleGiroTelepay

                                    ElseIf Left(LineOne, 3) = "FI0" Then
                                        FileFormat = BabelFiles.FileType.Finland_OLD

                                    ElseIf Left(LineOne, 27) = ";;;;;;;;;;;;;;;;;;;Nattsafe" Then
                                        FileFormat = BabelFiles.FileType.Storebrand_csv

                                    Else
                                        ' Characters 72 to 80 of LineOne, upper-cased, must hold
                                        ' the given text, the line must start with 00 and the
                                        ' second line with 10. Only all three together return
                                        ' here.
                                        If UCase(Mid$(LineOne, 72, 9)) = "BANKGIROT" Then
                                            If Left(LineOne, 2) = "00" Then
                                                If Left(LineTwo, 2) = "10" Then
                                                    FileFormat = BabelFiles.FileType.RENLENEX
                                                    Return FileFormat
                                                End If
                                            End If
                                        End If
                                        ' NUL characters and the two-character UTF-16
                                        ' little-endian byte-order mark are removed before the
                                        ' prefix test. This lets a UTF-16 file read as single-byte
                                        ' text, where every other character is NUL, still show its
                                        ' seven-character prefix. LineTwo then starts with the NUL
                                        ' that follows the LF, which the Replace below also
                                        ' removes.
                                        If UCase(Left$(Replace(Replace(LineOne, vbNullChar, "", 1, -1, CompareMethod.Text), "ÿþ", "", 1, -1, CompareMethod.Text), 7)) = "01BGMAX" Then
                                            If Left(Replace(LineTwo, vbNullChar, "", 1, -1, CompareMethod.Text), 2) = "05" Then
                                                FileFormat = BabelFiles.FileType.BgMax
                                                Return FileFormat
                                            End If
                                        End If
                                        ' Either a marker at characters 11 to 22 or a prefix over
                                        ' the first ten characters is accepted, but only with the
                                        ' 01 record type at the start of the line.
                                        If UCase(Mid(LineOne, 11, 12)) = "AUTOGIRO9900" Or UCase(Mid(LineOne, 1, 10)) = "01AUTOGIRO" Then
                                            If Left(LineOne, 2) = "01" Then
                                                FileFormat = BabelFiles.FileType.GenericAutogiroHeader
                                                Return FileFormat
                                            End If
                                        End If

                                        ' Characters 25 to 30 hold the marker. This assignment
                                        ' ends the chain without a Return.
                                        If Mid(LineOne, 25, 6) = "SESISU" Then
                                            ' Added 05.02.2014
                                            FileFormat = BabelFiles.FileType.Finland_SE_Direct_Sisu
                                        Else
                                            Dim x As Short

                                            ' A first record starting with 0 is accepted as a
                                            ' payment header only if character 79 is 2, the second
                                            ' line starts with 2, and the two-digit year at
                                            ' characters 10 and 11 lies from two years before the
                                            ' current year up to it. Example: with x at 50, a
                                            ' field of 48 gives -2 and passes both bounds, while
                                            ' 47 gives -3 and fails the strict > -3.
                                            If Left(LineOne, 1) = "0" Then
                                                ' An 80-character first record followed by a line
                                                ' starting with 1 is assigned here without a Return,
                                                ' so the tests below can still replace it.
                                                If Len(Replace(LineOne, vbCr, "")) = 80 And Left(LineTwo, 1) = "1" Then
                                                    FileFormat = BabelFiles.FileType.PaymentSolution
                                                ElseIf Len(Replace(Replace(LineOne, vbLf, Nothing), vbCr, Nothing)) >= 80 Then
                                                    If Mid$(LineOne, 79, 1) = "2" Then
                                                        ' Format(Now, "yy") gives the current year as two
                                                        ' digits, Val turns it into a number and CShort
                                                        ' stores it in x.
                                                        x = CShort(Val(Format(Now, "yy")))
                                                        If Val(Mid$(LineOne, 10, 2)) - x > -3 And Val(Mid$(LineOne, 10, 2)) - x < 1 Then
                                                            ' OK, a Norwegian zeroitem
                                                            If Left(LineTwo, 1) = "2" Then
                                                                FileFormat = BabelFiles.FileType.Leverantorsbetalningar
                                                                Return FileFormat
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            If Left(LineOne, 1) = "0" Then
                                                If Len(Replace(Replace(LineOne, vbLf, ""), vbCr, "")) = 80 Then
                                                    If Mid$(LineOne, 79, 1) = "2" Then
                                                        ' Same year window as above, with the two-digit year
                                                        ' taken from the VB6 compatibility Format and an
                                                        ' upper-case YY pattern.
                                                        x = CShort(VB6.Format(Now, "YY"))
                                                        If Val(Mid$(LineOne, 10, 2)) - x > -3 And Val(Mid$(LineOne, 10, 2)) - x < 1 Then
                                                            ' OK, a Norwegian zeroitem
                                                            If Left(LineTwo, 1) = "2" Then
                                                                FileFormat = BabelFiles.FileType.Leverantorsbetalningar
                                                                Return FileFormat
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If


                                            ' Record type 11 with a text at characters 19 to 26.
                                            ' For the first text, character 47 being 4 selects the
                                            ' other of the two formats.
                                            If Left(LineOne, 2) = "11" And Mid$(LineOne, 19, 8) = "LEVERANT" Then
                                                If Mid$(LineOne, 47, 1) = "4" Then
                                                    FileFormat = BabelFiles.FileType.Complete_Basware
                                                Else
                                                    FileFormat = BabelFiles.FileType.Leverantorsbetalningar
                                                End If

                                            ElseIf Left(LineOne, 2) = "11" And Mid$(LineOne, 19, 8) = "BLANKETT" Then
                                                FileFormat = BabelFiles.FileType.Complete_Basware

                                            ElseIf Left(LineOne, 4) = Chr(34) & "ERH" Then
                                                FileFormat = BabelFiles.FileType.AvtalegiroWin
                                            ElseIf Left(LineOne, 9) = "000000010" Then
                                                FileFormat = BabelFiles.FileType.Telepay2_OCR

                                            ElseIf Left(LineOne, 3) = "LM0" Then
                                                FileFormat = BabelFiles.FileType.UTF8_SE
                                            ElseIf Left(LineOne, 4) = "LUM2" Then
                                                FileFormat = BabelFiles.FileType.ISO8859_1_SE

                                            Else
                                                ' Comma separated if we have more than 50 commas in the first line
                                                Dim sDelim As String
                                                Dim iQuote As Short
                                                Dim cQuoteChar As String
                                                Dim sTmpString As String
                                                Dim sReadDate As String
                                                Dim isitgood As String


                                                ' More than 50 commas in LineOne, counted as the
                                                ' length lost when commas are removed, marks a
                                                ' comma-separated file. The value xDelim returns for
                                                ' LineOne, with double quotes stripped, must then
                                                ' look like a year-month-day date: eight digits, a
                                                ' month below 13 and a day below 32. Only upper
                                                ' bounds are checked, so a month or day of 00 also
                                                ' passes.
                                                If Len(LineOne) - Len(Replace(LineOne, ",", "")) > 50 Then
                                                    sDelim = ","
                                                    iQuote = 34
                                                    cQuoteChar = Chr(34)
                                                    sTmpString = ""
                                                    isitgood = ""
                                                    sReadDate = Replace(xDelim(LineOne, sDelim, iQuote, cQuoteChar, sTmpString, isitgood), Chr(34), "")
                                                    If Len(sReadDate) = 8 Then
                                                        If IsNumeric(sReadDate) Then
                                                            ' Year(Now) minus the year must lie strictly between
                                                            ' -5 and 5. Example: a year four ahead gives -4 and
                                                            ' passes, while five ahead gives -5 and fails.
                                                            If Year(Now) - Val(Left(sReadDate, 4)) > -5 And Year(Now) - Val(Left(sReadDate, 4)) < 5 Then
                                                                If Val(Mid$(sReadDate, 5, 2)) < 13 Then
                                                                    If Val(Right$(sReadDate, 2)) < 32 Then
                                                                        FileFormat = BabelFiles.FileType.TKF_Pilot
                                                                        Return FileFormat
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                ' The quoted prefix with its comma is exactly 17
                                                ' characters: a quote, IB, twelve zeros, a quote and
                                                ' a comma. The length guard keeps the comparison
                                                ' meaningful.
                                                If Len(sString) > 17 Then
                                                    If Left(LineOne, 17) = Chr(34) & "IB000000000000" & Chr(34) & "," Then
                                                        FileFormat = BabelFiles.FileType.TemenosCSV
                                                        Return FileFormat
                                                    End If
                                                End If


                                                ' These three tests end the chain without a Return.
                                                ' The first is a fixed numeric prefix ending in a
                                                ' semicolon, the second the listing title, and the
                                                ' third pairs record 200 on the first line with 35
                                                ' on the second.
                                                If Left(LineOne, 12) = "51040516542;" Then
                                                    FileFormat = BabelFiles.FileType.TollcanCSV
                                                ElseIf Left(LineOne, 26) = "Home Allotment Listing For" Then
                                                    FileFormat = BabelFiles.FileType.HomeAllotment

                                                ElseIf Left(LineOne, 3) = "200" And Left(LineTwo, 2) = "35" Then
                                                    FileFormat = BabelFiles.FileType.Isabel_Outgoing
                                                Else
                                                    ' Record 21 followed by record 23 returns here only
                                                    ' when characters 3 and 4 of the second line are
                                                    ' digits forming a two-digit year less than four
                                                    ' below the current one. Example: with the current
                                                    ' value at 50, 47 gives 3 and passes, while 46 gives
                                                    ' 4 and fails. A value above the current year gives
                                                    ' a negative difference and also passes.
                                                    If Left(LineOne, 2) = "21" And Left(LineTwo, 2) = "23" Then
                                                        If vbIsNumeric(Mid$(LineTwo, 3, 2), "0123456789") Then
                                                            If CDbl(VB6.Format(Now, "YY")) - CDbl(Mid$(LineTwo, 3, 2)) < 4 Then
                                                                FileFormat = BabelFiles.FileType.IrisInvoice
                                                                Return FileFormat
                                                            End If
                                                        End If
                                                    End If

                                                    ' Len(sString) is the length of the whole window,
                                                    ' not of the first line, so this test matches only a
                                                    ' file whose entire content is 60 characters.
                                                    If Left(LineOne, 9) = "110000001" And Len(sString) = 60 Then
                                                        FileFormat = BabelFiles.FileType.Banqsoft_FileService
                                                        ' 21.06.2011
                                                    ElseIf Left(LineOne, 14) = "11000001FACTOR" Then
                                                        FileFormat = BabelFiles.FileType.Banqsoft_FileService

                                                    ElseIf InStr(1, sString, "#BBMANUELL#") > 0 Then
                                                        FileFormat = BabelFiles.FileType.SGFinans_INN
                                                    ElseIf Left(LineOne, 4) = "BOLS" And InStr(sString, ";") > 0 Then
                                                        FileFormat = BabelFiles.FileType.Sisu
                                                    ElseIf Left(LineOne, 5) = "K9409" Then
                                                        ' SGClick OCR fil
                                                        FileFormat = BabelFiles.FileType.SGClick
                                                    ElseIf Left(LineOne, 1) = "K" And Mid$(LineOne, 3, 4) = "9409" Then
                                                        ' SGClick, OCR fil
                                                        FileFormat = BabelFiles.FileType.SGClick

                                                    ElseIf Len(sString) - Len(Replace(sString, ";", "")) = 18 And Len(LineOne) = 147 Then
                                                        ' added 22.09.2008
                                                        FileFormat = BabelFiles.FileType.VIPS_granada

                                                    ElseIf InStr("1789", Left(LineOne, 1)) > 0 And Len(LineOne) = 129 Then
                                                        ' The semicolon test above counts across the whole
                                                        ' window and needs exactly 18, together with a first
                                                        ' line of exactly 147 characters. Here, a first
                                                        ' character of 1, 7, 8 or 9 with a first line of
                                                        ' exactly 129 characters selects this format.
                                                        FileFormat = BabelFiles.FileType.IrisGiro
                                                    ElseIf InStr("1789", Left(LineOne, 1)) > 0 And Len(sString) - Len(Replace(sString, ";", "")) > 10 Or Len(sString) - Len(Replace(sString, vbTab, "")) > 10 Then
                                                        ' And binds tighter than Or, so this reads as (first
                                                        ' character 1, 7, 8 or 9 and more than ten
                                                        ' semicolons in the window) or more than ten tabs in
                                                        ' the window. A tab count over ten matches whatever
                                                        ' the first character is. An empty LineOne gives an
                                                        ' empty search string, for which InStr returns 1, so
                                                        ' the first-character test passes.
                                                        FileFormat = BabelFiles.FileType.IrisGiro
                                                    ElseIf Left(sString, 5) = "OCR;0" Then
                                                        ' A window starting with this exact five-character
                                                        ' prefix ends the chain here.
                                                        FileFormat = BabelFiles.FileType.SDC
                                                    Else
                                                        If Left(LineOne, 2) = "H;" Then
                                                            If Left(LineTwo, 10) = "981161408;" Then
                                                                ' An H; header followed by a second line that starts
                                                                ' with a fixed nine-digit value and a semicolon
                                                                ' returns at once.
                                                                FileFormat = BabelFiles.FileType.BlackeRockHoldCoUK
                                                                Return FileFormat
                                                            End If
                                                        End If

                                                        ' This compares the whole window, not a prefix. Only
                                                        ' a file whose entire content is exactly this text,
                                                        ' with no line break, matches.
                                                        If sString = "00000008080 00088114 S2000" Then
                                                            FileFormat = BabelFiles.FileType.StorebrandG

                                                        ElseIf Left(sString, 7) = "AHDRACH" Or Left(sString, 7) = "AHDRLBX" Then
                                                            FileFormat = BabelFiles.FileType.NORWEGIAN_AG_UK
                                                        ElseIf Left(sString, 4) = ":20:" Then
                                                            ' Added 20.09.2019
                                                            FileFormat = BabelFiles.FileType.BAHAMAS
                                                        ElseIf Left(sString, 4) = ":20:" And Mid$(sString, 12, 5) = "MT940" Then
                                                            FileFormat = BabelFiles.FileType.NORWEGIAN_AG_UK
                                                        Else
                                                            ' A PAYMENT; first line with exactly 13 semicolons,
                                                            ' counted by the length lost when they are removed,
                                                            ' returns at once.
                                                            If Left(LineOne, 8) = "PAYMENT;" Then
                                                                If Len(LineOne) - Len(Replace(LineOne, ";", "")) = 13 Then
                                                                    FileFormat = BabelFiles.FileType.ABNAMRO
                                                                    Return FileFormat
                                                                End If
                                                            End If

                                                            If Left(LineOne, 10) = "MH00PAYEXT" Then
                                                                ' Added 30.05.2014
                                                                FileFormat = BabelFiles.FileType.SGFinans_Outgoing

                                                            ElseIf Left(LineOne, 9) = "11ABNAX01" Then
                                                                FileFormat = BabelFiles.FileType.ABNAMRO_GEAC

                                                            ElseIf Left(LineOne, 1) = "0" And Mid$(LineOne, 8, 12) = Space(12) And Mid$(LineOne, 23, 2) = "51" And Len(LineOne) = 129 Then
                                                                ' All four conditions must hold: first character 0,
                                                                ' characters 8 to 19 all spaces, 51 at characters 23
                                                                ' and 24, and a first line of exactly 129
                                                                ' characters.
                                                                FileFormat = BabelFiles.FileType.Fakturabanken_Outgoing

                                                                ' OnePay - added 11.10.2017
                                                            ElseIf Left(LineOne, 5) = ":32V:" Then
                                                                FileFormat = BabelFiles.FileType.OnePayCamt053

                                                            ElseIf InStr(1, Mid$(LineOne, 266, 22), "Givertelefonen") > 0 Then
                                                                ' Characters 266 to 287 are searched for the word.
                                                                ' Mid$ past the end of a shorter line returns an
                                                                ' empty string, so such lines fail without error.
                                                                FileFormat = BabelFiles.FileType.YouCom_Outgoing

                                                            ElseIf Mid$(LineOne, 1, 5) = "0256Q" Then
                                                                FileFormat = BabelFiles.FileType.FinnsvisCSV
                                                            ElseIf EmptyString(sString) Then
                                                                ' When EmptyString reports the window empty, as an
                                                                ' empty file leaves it, and no earlier test has
                                                                ' matched, the file is classified as empty here.
                                                                FileFormat = BabelFiles.FileType.EmptyFile
                                                            Else
                                                                ' A header with Account Number at characters 2 to 15
                                                                ' and Currency at 19 to 26 returns at once. From
                                                                ' here on, tests without a Return can each overwrite
                                                                ' FileFormat, so when several match, the last one in
                                                                ' this sequence stands.
                                                                If Mid$(LineOne, 2, 14) = "Account Number" Then
                                                                    If Mid$(LineOne, 19, 8) = "Currency" Then
                                                                        FileFormat = BabelFiles.FileType.Comfort
                                                                        Return FileFormat
                                                                    End If
                                                                End If

                                                                ' Added 25.03.2019
                                                                If Left(LineOne, 8) = "NETTING," Then
                                                                    ' A NETTING, first field with ,FINAL, anywhere in
                                                                    ' LineOne, compared case-insensitively, returns at
                                                                    ' once.
                                                                    If InStr(1, LineOne, ",FINAL,", CompareMethod.Text) > 0 Then
                                                                        FileFormat = BabelFiles.FileType.Easycash
                                                                        Return FileFormat
                                                                    End If
                                                                End If

                                                                ' Added 30.12.2020
                                                                If Left(LineOne, 5) = "OH;1;" Then
                                                                    ' An OH;1; header needs a second line starting with
                                                                    ' one of three record codes, each followed by ;2;.
                                                                    If Left(LineTwo, 5) = "SD;2;" Or Left(LineTwo, 5) = "BD;2;" Or Left(LineTwo, 5) = "TD;2;" Then
                                                                        FileFormat = BabelFiles.FileType.Strex
                                                                        Return FileFormat
                                                                    End If
                                                                End If

                                                                ' Added 06.01.2023
                                                                If Left(LineOne, 16) = "F000;00000000001" Then
                                                                    ' IndexOf with start index 1 searches from the
                                                                    ' second character. A match sets the format but the
                                                                    ' tests below still run.
                                                                    If LineOne.IndexOf("Scs transact", 1) > 0 Then
                                                                        FileFormat = BabelFiles.FileType.MedMera
                                                                    End If
                                                                End If
                                                                ' added 24.08.2023
                                                                If Left(LineOne, 2) = "T;" Then
                                                                    ' Exactly five semicolons in a first line starting
                                                                    ' with T; sets this format, again without returning.
                                                                    If LineOne.Length - LineOne.Replace(";", "").Length = 5 Then
                                                                        FileFormat = BabelFiles.FileType.BhgTicket
                                                                    End If
                                                                End If
                                                                If Left(LineOne, 5) = "" Then
                                                                    If sSpecial = "SGF_EQ" Then
                                                                        FileFormat = BabelFiles.FileType.SGFinans_equation
                                                                    End If
                                                                End If
                                                                ' Added 19.10.2023
                                                                If Left(LineOne, 1) = "0" And LineOne.Length = 90 Then
                                                                    ' A first line of exactly 90 characters starting
                                                                    ' with 0 sets this format. It can still be
                                                                    ' overwritten by the tests below.
                                                                    FileFormat = BabelFiles.FileType.No2DigitTBWKOutgoing
                                                                End If
                                                                ' Added 26.01.2024
                                                                If Left(LineOne, 3) = "T00" And LineOne.Length = 322 Then
                                                                    ' Requires the T00 prefix and a first line of
                                                                    ' exactly 322 characters.
                                                                    FileFormat = BabelFiles.FileType.SGFinans_equation_T00
                                                                End If
                                                                ' Added 10.03.2022
                                                                If LineOne.Length > 30 Then
                                                                    ' The length guard above keeps Substring from
                                                                    ' throwing on a line shorter than 23 characters. Any
                                                                    ' line over 30 characters is then compared on its
                                                                    ' first 23.
                                                                    If LineOne.Substring(0, 23) = "Sak_Nr;Sak_Ref2;Sak_ref" Then
                                                                        FileFormat = BabelFiles.FileType.CatoCSV
                                                                    End If
                                                                End If

                                                                If Not EmptyString(LineOne) Then
                                                                    ' New format Vipps per 11.06.2023
                                                                    If LineOne.Length > 600 Then
                                                                        ' The length over 600 guards Substring(0, 47), and
                                                                        ' the header text must start at the first character.
                                                                        If LineOne.Substring(0, 47) = "Report Creation Date;Settlement Date;To Account" Then
                                                                            FileFormat = BabelFiles.FileType.VippsBO
                                                                        End If
                                                                    End If
                                                                End If

                                                                If Not EmptyString(LineOne) Then
                                                                    ' This compares the whole first line, so any
                                                                    ' trailing text after the marker prevents the match.
                                                                    If LineOne = "FILFRAMODHINORGE" Then
                                                                        FileFormat = BabelFiles.FileType.ModulProfiler
                                                                    End If
                                                                End If

                                                                If Not EmptyString(LineOne) Then
                                                                    If LineOne.Length > 700 Then
                                                                        ' Substring(1, 20) starts at the second character,
                                                                        ' so this matches a header whose text is preceded by
                                                                        ' one extra character. The guard requires more than
                                                                        ' 700 characters.
                                                                        If LineOne.Substring(1, 20) = "Report Creation Date" Then
                                                                            FileFormat = BabelFiles.FileType.VippsBO
                                                                        End If
                                                                    End If
                                                                End If


                                                                If Not EmptyString(LineOne) Then
                                                                    ' An exact match of the whole first line against
                                                                    ' this semicolon header returns at once, before the
                                                                    ' catch-all below.
                                                                    If LineOne = "NavnKunde;Beløp;KidMN" Then
                                                                        ' Added 20.05.2024
                                                                        FileFormat = BabelFiles.FileType.SennComCSV
                                                                        Return FileFormat
                                                                    End If
                                                                End If

                                                                ' The TBIW and TBIR prefixes, and any XML first line
                                                                ' left unclassified by the tests above, all map to
                                                                ' one format. This replaces whatever an earlier test
                                                                ' in this sequence set.
                                                                If Left(LineOne, 4) = "TBIW" Or Left(LineOne, 5) = "<?xml" Or Left(LineOne, 4) = "TBIR" Then
                                                                    FileFormat = BabelFiles.FileType.Telepay_TBIO_26529868
                                                                Else

                                                                    ' Added 031124, not ready yet
                                                                    If RunTime() = False Then
                                                                        If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = "20250401" Then
                                                                            FileFormat = BabelFiles.FileType.FormatUnderDevelopment
                                                                            Return FileFormat
                                                                        End If
                                                                    End If

                                                                    ' The enum's zero value means no test assigned a
                                                                    ' format, since FileFormat starts unassigned. The
                                                                    ' message box appears only with bShowMessage, and
                                                                    ' the zero value is returned either way.
                                                                    If FileFormat = 0 Then
                                                                        If bShowMessage Then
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

        ' Branches that assigned without a Return arrive here. The file has already been closed on
        ' every path that reaches this line.
        Return FileFormat

    End Function


End Module
