' Runs the reader that matches the import format in iImportFormat and returns that reader's string
' result to the caller. Before any reader runs, a fresh batch collection is created and linked to
' the shared cargo object, and the input file name and upper-cased special code are copied into
' the cargo. Several formats then drop batches that have no payments and return "NORECORDS" when
' none are left. A format with no reader either throws with message 10009 or raises error 35026
' naming the format and file. Option Compare Text makes the string = tests here ignore case, and
' Option Strict Off lets reader results be used as Boolean or String without explicit conversion.
Option Compare Text
Option Strict Off
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Scripting
Imports vbLog
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class BabelFile

#Region "PART 24 - Reading of files"
#Region "If/Then/ReadFile"
    ''' <summary>
    ''' The function name is the return variable, so the value returned is whatever was last
    ''' assigned to ReadFile. A case that never assigns it returns Nothing rather than an empty
    ''' string. Callers must have set iImportFormat, sFilenameIn, sSpecial and oCargo first; oCargo
    ''' is used before any check, so a missing cargo fails at once.
    ''' </summary>
    Private Function ReadFile() As String
        ' Each call starts with an empty Batches collection, so batches from an earlier read of
        ' this object are dropped before the reader fills the new one.
        oBatches = New Batches
        oCargo.FilenameIn = sFilenameIn 'Added 7.10.2015 - needed for reading factoring files
        ' Linking the cargo to the new batch collection before the reader runs lets code working
        ' on the batches reach the same file name and special code that were set on the cargo.
        oBatches.Cargo = oCargo
        ' The special code is upper-cased before being copied, so later checks such as the
        ' "EVDAREL" test match whatever case the caller used. Option Compare Text would also make
        ' those tests ignore case.
        oCargo.Special = UCase(sSpecial) 'Added 16.01.2018 to be able to test the special property in the reading-routines

        'Error 35026 is raised if no reading routine is available

        Dim i As Integer
        ' Shared by the OCR, Excel and other cases that count payments after reading. It starts at
        ' 0 on every call, and only one Case runs per call, so counts never carry over between
        ' formats.
        Dim iCount As Integer

        ' Only the first Case whose value equals iImportFormat runs. Values not listed here fall
        ' through to Case Else and raise error 35026.
        Select Case iImportFormat
            Case valdeNia.BabelFiles.FileType.Telepay
                ' The reader's result is kept as the return value unless the check below finds no
                ' payments at all.
                ReadFile = ReadTelepayFile()

                'Added 06.02.2017
                'Check number of payments'
                Dim iTotalCount As Integer = 0
                ' Walks the batches from last to first so that removing entry i leaves the lower
                ' entries still to be visited where they were. Example: batches with 3, 0 and 2
                ' payments. Batch 3 adds 2, batch 2 is removed, batch 1 adds 3, so the total is 5
                ' and two batches remain.
                For i = oBatches.Count To 1 Step -1
                    If oBatches(i).Payments.Count = 0 Then
                        iTotalCount = iTotalCount + 0
                        oBatches.Remove(i)
                    Else
                        iTotalCount = iTotalCount + oBatches(i).Payments.Count
                    End If
                Next i
                ' The reader's own result is replaced only when every batch was empty. Example: a
                ' file producing a single batch with 0 payments leaves no batches and a total of
                ' 0, so the function returns "NORECORDS" whatever the reader returned.
                If iTotalCount = 0 Then ReadFile = "NORECORDS"
                'END Checking number of payments

            Case valdeNia.BabelFiles.FileType.Telepay2

                ' Each Case block is its own scope, so sText and iTotalCount can be declared again
                ' in the next case without a name clash.
                Dim sText As String = ""
                ReadFile = ReadTelepay2File(sText)

                'Added 06.02.2017
                'Check number of payments'
                Dim iTotalCount As Integer = 0
                ' Same pruning as for Telepay. Example: two empty batches and one batch with 4
                ' payments end as a single batch and a total of 4, so the reader's result is kept.
                For i = oBatches.Count To 1 Step -1
                    If oBatches(i).Payments.Count = 0 Then
                        iTotalCount = iTotalCount + 0
                        oBatches.Remove(i)
                    Else
                        iTotalCount = iTotalCount + oBatches(i).Payments.Count
                    End If
                Next i
                ' A total of 0 can only happen here when every batch was removed by the loop
                ' above.
                If iTotalCount = 0 Then ReadFile = "NORECORDS"
                'END Checking number of payments

            Case valdeNia.BabelFiles.FileType.Telepay2_With_Plus
                ' Differs from the case above only in the string passed to the shared reader: "+"
                ' here, an empty string there.
                Dim sText As String = "+"
                ReadFile = ReadTelepay2File(sText)

                'Added 06.02.2017
                'Check number of payments'
                Dim iTotalCount As Integer = 0
                ' After reading, batches that have no payments are removed. Example: batches
                ' holding 0 and 0 payments are both removed, the total stays 0, and the result
                ' becomes "NORECORDS".
                For i = oBatches.Count To 1 Step -1
                    If oBatches(i).Payments.Count = 0 Then
                        iTotalCount = iTotalCount + 0
                        oBatches.Remove(i)
                    Else
                        iTotalCount = iTotalCount + oBatches(i).Payments.Count
                    End If
                Next i
                If iTotalCount = 0 Then ReadFile = "NORECORDS"
                'END Checking number of payments

            Case valdeNia.BabelFiles.FileType.AutogiroTelepay
                ' Reads Bankgirotjanster and ZenmeTroNor Autogiroo TelePay - fileformat
                ' 04.11.2010 -- Added MasterCode 02 - Clear a mandate
                ReadFile = ReadAutogiroFile()
            ' This reader takes no arguments and its result is returned without any payment count.
            Case valdeNia.BabelFiles.FileType.AutogiroTelepay2
                ' Reads both Bankgiro and ZenmeTroNor Autogiro TelePay2/Secupay file
                ReadFile = ReadAutogiroEngangs()
            Case valdeNia.BabelFiles.FileType.OCR_Telepay
                ' Counts into the shared iCount instead of a local total. This is the same value
                ' the other counting cases use, and it is still 0 at this point.
                ReadFile = ReadOCRFile()
                'Added 06.02.2017
                'Check number of payments'
                For i = oBatches.Count To 1 Step -1
                    If oBatches(i).Payments.Count = 0 Then
                        iCount = iCount + 0
                        oBatches.Remove(i)
                    Else
                        iCount = iCount + oBatches(i).Payments.Count
                    End If
                Next i
                ' Example: an OCR file whose only batch has 7 payments keeps that batch, iCount
                ' becomes 7, and the reader's result is returned unchanged.
                If iCount = 0 Then ReadFile = "NORECORDS"
                'END Checking number of payments
            Case valdeNia.BabelFiles.FileType.DirremTelepay
                ReadFile = ReadDirremFile()
            Case valdeNia.BabelFiles.FileType.Coda
                ReadFile = ReadCodaFile()
            ' All five of these message types are read by one routine. Any differences between
            ' them must be handled inside that reader, because nothing is passed here to tell them
            ' apart.
            Case valdeNia.BabelFiles.FileType.PAYMUL, valdeNia.BabelFiles.FileType.DEBMUL, valdeNia.BabelFiles.FileType.CREMUL, valdeNia.BabelFiles.FileType.BANSTA, valdeNia.BabelFiles.FileType.CONTRL
                ReadFile = ReadCREMULFile()
            Case valdeNia.BabelFiles.FileType.COACSU
                ' Throws a .NET exception with message 10009 and the format name, rather than
                ' raising error 35026. Because this leaves the function, bRejectsExists is not
                ' updated for this format.
                Throw New Exception(LRS(10009) & " Format: COACSU")
            Case valdeNia.BabelFiles.FileType.TelepayTBIO
                ' Uses the same reader as Telepay but skips the pruning step. Empty batches are
                ' kept, and "NORECORDS" is never substituted for this format.
                ReadFile = ReadTelepayFile()
            Case valdeNia.BabelFiles.FileType.Leverantorsbetalningar_TelepayPlus
                ReadFile = Readleverantorsbetalningar()
            Case valdeNia.BabelFiles.FileType.ISO20022_pain_001_001_02
                ReadFile = ReadPain001()
            Case valdeNia.BabelFiles.FileType.ISO20022_pain_002_001_03
                ReadFile = ReadPain002()
            ' Both camt.054 versions listed on this Case go through the same reader with both
            ' flags True.
            Case valdeNia.BabelFiles.FileType.ISO20022_camt_054_001_02, valdeNia.BabelFiles.FileType.ISO20022_camt_054_001_08
                ReadFile = ReadCAMT054(True, True)
            Case valdeNia.BabelFiles.FileType.ISO20022_camt_054_001_02_NoKID
                ' Differs from the plain camt.054 case only in that the first argument is False.
                ReadFile = ReadCAMT054(False, True)
            Case valdeNia.BabelFiles.FileType.ISO20022_camt_054_001_02_ISOStrict
                ' Differs from the plain camt.054 case only in that the second argument is False.
                ReadFile = ReadCAMT054(True, False)
            Case valdeNia.BabelFiles.FileType.ISO20022_camt_053_001_02
                ' The plain camt.053 format passes True for both flags. The two variants below
                ' each set one flag to False.
                ReadFile = ReadCAMT053(True, True)
            Case valdeNia.BabelFiles.FileType.ISO20022_camt_053_001_02_NoKID
                ReadFile = ReadCAMT053(True, False)
            Case valdeNia.BabelFiles.FileType.ISO20022_camt_053_001_02_ISOStrict
                ReadFile = ReadCAMT053(False, True)
            Case valdeNia.BabelFiles.FileType.KontovaskNets
                ReadFile = ReadKAR_kontovask_Nets()
            Case valdeNia.BabelFiles.FileType.KontovaskNets_ISOLatin
                ' The ISO Latin variant calls the same reader with no argument, so both formats
                ' take the same path from here on.
                ReadFile = ReadKAR_kontovask_Nets()
            Case valdeNia.BabelFiles.FileType.Avprickning
                ReadFile = ReadAvprickning()
            Case valdeNia.BabelFiles.FileType.BgMax
                ReadFile = ReadBgMax()
            Case valdeNia.BabelFiles.FileType.OCR_Bankgirot
                ' This format and the "as message" case below use one reader. Only the Boolean
                ' argument differs: True here, False there.
                ReadFile = ReadOCR_Bankgirot(True)
            Case valdeNia.BabelFiles.FileType.Autogiro_Bankgirot
                ReadFile = ReadAutogiro_Bankgirot(True)
            Case valdeNia.BabelFiles.FileType.OCR_Bankgirot_As_Message
                ReadFile = ReadOCR_Bankgirot(False)
            Case valdeNia.BabelFiles.FileType.ZenmeTro_TBIW_Standard
                ReadFile = ReadZenmeTro_TBIW_Standard()
            Case valdeNia.BabelFiles.FileType.DTAUS
                ReadFile = ReadDTAUS()
            Case valdeNia.BabelFiles.FileType.MiderelUnitel
                ReadFile = ReadMiderelUnitel()
            Case valdeNia.BabelFiles.FileType.ShipNet
                ReadFile = ReadShipNet()
            Case valdeNia.BabelFiles.FileType.CitiDirect_US_Flat_File
                ReadFile = ReadCitiDirectUSFlatFile()
            Case valdeNia.BabelFiles.FileType.Danske_Bank_Telecash
                ReadFile = ReadDanskeBankTeleService()
            Case valdeNia.BabelFiles.FileType.BACS_For_TBI
                ReadFile = ReadBACSforLANDANIX()
            Case valdeNia.BabelFiles.FileType.First_Union_ACH
                ReadFile = ReadFirst_Union_ACH()
            Case valdeNia.BabelFiles.FileType.ZenmeTroNattsafe
                ReadFile = ReadZenmeTroNattsafe()
            Case valdeNia.BabelFiles.FileType.SecuritasNattsafe
                ReadFile = ReadSecuritasNattsafe()
            Case valdeNia.BabelFiles.FileType.MT940_Miderel
                ' The two MT940 cases pass opposite values in both arguments: (True, False) here
                ' and (False, True) for the NoKID variant.
                ReadFile = ReadMT940(True, False)
            Case valdeNia.BabelFiles.FileType.MT940_Miderel_NoKID
                ReadFile = ReadMT940(False, True)
            Case valdeNia.BabelFiles.FileType.MT940_E_Valvoro
                ReadFile = ReadMT940E_Valvoro(False)
            Case valdeNia.BabelFiles.FileType.MT940_E_Valvoro_NorskAvstemming
                ' Differs from the plain variant above only in passing True instead of False.
                ReadFile = ReadMT940E_Valvoro(True)
            ' Two format values are read by the same routine with no argument to tell them apart.
            Case valdeNia.BabelFiles.FileType.DanskeBankLokaleDanske, valdeNia.BabelFiles.FileType.LocalDanskeBank_Incoming
                ReadFile = ReadDanskeBankLokaleDanske()
            Case valdeNia.BabelFiles.FileType.DnBNOR_TBU_Sweden
                ReadFile = ReadDnBTBUKIncoming()
            Case valdeNia.BabelFiles.FileType.Miderel_Innbet_Ktoinf_utl
                ReadFile = ReadMiderel_Innbet_Ktoinf_utl()
            Case valdeNia.BabelFiles.FileType.Valvoro_DK_Domestic
                ReadFile = ReadValvoro_DK_Domestic()
            Case valdeNia.BabelFiles.FileType.LM_Domestic_Finland
                ReadFile = ReadLM_Domestic_Finland()
            Case valdeNia.BabelFiles.FileType.LUM_Domestic_Finland
                ReadFile = ReadLUM_International_Finland()
            Case valdeNia.BabelFiles.FileType.BEC
                ReadFile = ReadBEC()
                'Added 25.08.2014
                For i = oBatches.Count To 1 Step -1
                    If oBatches(i).Payments.Count = 0 Then
                        iCount = iCount + 0
                        oBatches.Remove(i)
                    Else
                        iCount = iCount + oBatches(i).Payments.Count
                    End If
                Next i
                ' Only a file whose batches are all empty turns into "NORECORDS" here.
                If iCount = 0 Then ReadFile = "NORECORDS"
                'END Checking number of payments
            Case valdeNia.BabelFiles.FileType.Sydbank
                ReadFile = ReadSydbank()
            Case valdeNia.BabelFiles.FileType.SEK2
                ReadFile = ReadSEK2File()
            Case valdeNia.BabelFiles.FileType.ErhvervsGiro_Udbetaling
                ReadFile = ReadErhvervsGiro()
            Case valdeNia.BabelFiles.FileType.DnBNORTWBK_Sweden
                ReadFile = ReadDnBTBWK()
            Case valdeNia.BabelFiles.FileType.MiderelDK_EDI
                ReadFile = ReadMiderelDK_EDI()
            Case valdeNia.BabelFiles.FileType.SydbankLB
                ReadFile = ReadSydbank()
            Case valdeNia.BabelFiles.FileType.TellerXML
                ' A True result gives an empty string. A False result sets "ERROR" only when the
                ' special is EVDAREL. For any other special, ReadFile is left unassigned, so the
                ' function returns Nothing.
                If ReadTellerXML() Then
                    ReadFile = ""
                Else
                    ' The special code was upper-cased when it was copied into the cargo, and the
                    ' comparison ignores case anyway. So any spelling of EVDAREL from the caller
                    ' takes this branch.
                    If oCargo.Special = "EVDAREL" Then
                        ' Skip error
                        ReadFile = "ERROR"
                    End If
                End If
            Case valdeNia.BabelFiles.FileType.TellerCardXML
                'Added 14.02.2018:Teller card
                ReadTellerCardXML()
            Case valdeNia.BabelFiles.FileType.Bambora_XML
                ReadFile = ReadBambora_XML()
            Case valdeNia.BabelFiles.FileType.BOLS
                ReadFile = ReadBOLSFile()
            Case valdeNia.BabelFiles.FileType.InfoServiceGiro
                ReadFile = ReadErhvervsGiro()
            Case valdeNia.BabelFiles.FileType.Periodiska_Betalningar
                ReadFile = ReadPeriodiskaBetalningarFinland()
            Case valdeNia.BabelFiles.FileType.BankOfAmerica_UK
                ReadFile = ReadBankOfAmerica_UK()
            Case valdeNia.BabelFiles.FileType.PelnoVik_Mapped_Out
                ReadFile = ReadPelnoVikMappingOut()
            Case valdeNia.BabelFiles.FileType.OBSADEX_Excel
                ReadFile = ReadOBSADEX_ExcelUtbetaling()
            Case valdeNia.BabelFiles.FileType.DnBNOR_UK_Standard
                ReadFile = ReadDnBNOR_UK_TBI_Standard()
            Case valdeNia.BabelFiles.FileType.Valvoro_DK_Nets
                ' Shares the domestic reader used for ValvoroDKDomestic.
                ReadFile = ReadValvoro_DK_Domestic()
            Case valdeNia.BabelFiles.FileType.MT101
                ReadFile = ReadMT101()
            Case valdeNia.BabelFiles.FileType.ABNAmro_BTL91
                ReadFile = ReadABNAmroBTL91()
            Case valdeNia.BabelFiles.FileType.Valvoro_Bankavstemming
                ReadFile = ReadValvoro_Bankavstemming()
            Case valdeNia.BabelFiles.FileType.ABA_AUSTRALIA
                ReadFile = ReadABA_Australia()
            Case valdeNia.BabelFiles.FileType.AUSTRALIA_EXCEL_XLS
                'Added 29.10.2018
                sSpecial = "AUSTRALIA_EXCEL_XLS"
                ReadFile = ReadExcelXLS()
                ' After the Excel read, empty batches are removed as in the other counting cases.
                For i = oBatches.Count To 1 Step -1
                    If oBatches(i).Payments.Count = 0 Then
                        iCount = iCount + 0
                        oBatches.Remove(i)
                    Else
                        iCount = iCount + oBatches(i).Payments.Count
                    End If
                Next i
                ' Example: an Excel file yielding batches of 2 and 0 payments keeps one batch with
                ' iCount at 2 and returns the reader's result.
                If iCount = 0 Then ReadFile = "NORECORDS"

            Case valdeNia.BabelFiles.FileType.GiroDirekt_Plusgiro
                ReadFile = ReadGirodirekt_Plusgiro()
            Case valdeNia.BabelFiles.FileType.ISABEL_APS130_Foreign
                'Added 31.05.2017
                ReadFile = ReadISABEL_APS130_Foreign()
            Case valdeNia.BabelFiles.FileType.SEBSCreen_Finland
                ReadFile = ReadSEBScreen_Finland()
            Case valdeNia.BabelFiles.FileType.Bacstel
                ReadFile = ReadBACSTel()
            Case valdeNia.BabelFiles.FileType.MT100
                ReadFile = ReadMT100()
            Case valdeNia.BabelFiles.FileType.Nacha
                ReadFile = Read_Nacha_US()
            Case valdeNia.BabelFiles.FileType.GenericXML
                ReadFile = ReadGenericXML()
            Case valdeNia.BabelFiles.FileType.GenericText
                ReadFile = ReadGenericText()
            Case valdeNia.BabelFiles.FileType.DTAZV
                ReadFile = ReadDTAZV()
            Case valdeNia.BabelFiles.FileType.SEB_CI_Incoming
                ReadFile = ReadSEB_CI_Incoming()
            Case valdeNia.BabelFiles.FileType.DanskeBankCollection
                ReadFile = ReadDanskeBankCollection()
            Case valdeNia.BabelFiles.FileType.Avtalegiro
                ReadFile = ReadAvtalegiroFile()
            Case valdeNia.BabelFiles.FileType.SEBScreen_UK
                'Added 14.02.2019
                ReadFile = ReadSEBScreen_UK()
            Case valdeNia.BabelFiles.FileType.Miderel_Plusgiro_FakturabetalningServiceRedovisning
                'Added 02.05.2019
                ReadFile = ReadMiderel_SE_Plusgiro_FakturabetalningServiceRedovisning()
            Case valdeNia.BabelFiles.FileType.Total_IN
                ReadFile = ReadTotal_IN()
            Case valdeNia.BabelFiles.FileType.SEB_SISU, valdeNia.BabelFiles.FileType.Teltara_UK_Sisu
                ReadFile = ReadSEB_Sisu()
            Case valdeNia.BabelFiles.FileType.Swedbank_SUS
                'Added 20.08.2019 Incoming payments
                ReadFile = ReadSwedbank_SUS()
            Case valdeNia.BabelFiles.FileType.Swedbank_CardReconciliation
                'Added 20.08.2019 Card reconciliation
                ReadFile = ReadSwedbank_CardReconciliation()
            Case valdeNia.BabelFiles.FileType.Commerzbank_CSV_Incoming
                'Added 03.12.2019 Incoming payments
                ReadFile = ReadCommerzbank_CSV_Incoming()
            Case valdeNia.BabelFiles.FileType.SG_CSV_Incoming
                'Added 24.01.2020 Incoming payments
                ReadFile = ReadSG_CSV_Incoming()
            Case valdeNia.BabelFiles.FileType.Klarna_XML
                ReadFile = ReadKlarna_XML()
            Case valdeNia.BabelFiles.FileType.Bambora_CSV
                ReadFile = ReadBambora_CSV()
            Case valdeNia.BabelFiles.FileType.Payex_XML
                'Added 15.10.2020
                ReadFile = ReadPayex_XML()
            Case valdeNia.BabelFiles.FileType.eFaktura_e2b
                'Added 12.01.2020
                ReadFile = ReadeFaktura_e2b
            Case valdeNia.BabelFiles.FileType.Adyen_XML
                'Added 22.02.2021
                ReadFile = ReadAdyen_XML()
            Case valdeNia.BabelFiles.FileType.OCBCSGStraightDebit
                ReadFile = ReadRENLENEX_SG_Giro_Return()
            Case valdeNia.BabelFiles.FileType.ITConnectionKTL1005
                'Added 01.02.2021
                ReadFile = ReadKTL()
            Case valdeNia.BabelFiles.FileType.CSV_ITConnection
                'Added 02.02.2021
                ReadFile = ReadTITO()
            Case valdeNia.BabelFiles.FileType.ISO20022_camt_054_001_02_Sisu
                ' This camt.054 variant passes the same flags as the plain camt.054 case.
                ReadFile = ReadCAMT054(True, True)
            Case valdeNia.BabelFiles.FileType.AUTHnative
                'Added 14.08.2021
                ReadFile = ReadAuth001()
            Case valdeNia.BabelFiles.FileType.TBIXML
                ' Like COACSU, this format throws with message 10009 rather than raising 35026.
                Throw New Exception(LRS(10009) & " Format: TBIXML")

            'Excel acknowledge files
            Case valdeNia.BabelFiles.FileType.ABNAMROACKXLS
                ReadFile = ReadExcelFile()
            Case valdeNia.BabelFiles.FileType.AUSTRALIA_EXCEL_XLSX
                ' The XLSX variant calls the same reader as the XLS variant but does not set
                ' sSpecial first. sSpecial keeps whatever value it already held.
                ReadFile = ReadExcelXLS()
                ' Counts payments and removes empty batches, as in the XLS case above.
                For i = oBatches.Count To 1 Step -1
                    If oBatches(i).Payments.Count = 0 Then
                        iCount = iCount + 0
                        oBatches.Remove(i)
                    Else
                        iCount = iCount + oBatches(i).Payments.Count
                    End If
                Next i
                If iCount = 0 Then ReadFile = "NORECORDS"
            Case valdeNia.BabelFiles.FileType.PayEx_CSV
                'Added 13.04.2017
                ReadFile = ReadPayEx_CSV()

            Case valdeNia.BabelFiles.FileType.SAP_Payext_PEXR2002_Factoring
                'Added 21.07.2017
                ReadFile = ReadSAP_PAYEXT_PEXR2002(True)

            Case valdeNia.BabelFiles.FileType.ValrobexJDE_Basware
                'Added 12.09.2017
                ReadFile = ReadValrobexJDE_Basware

            Case valdeNia.BabelFiles.FileType.ValrobexJDE_FileNet
                'Added 26.01.2018
                ReadFile = ReadValrobexJDE_FileNet()

            Case valdeNia.BabelFiles.FileType.ValrobexJDE_HB01
                'Added 26.01.2018
                ReadFile = ReadValrobexJDE_HB01()

            Case valdeNia.BabelFiles.FileType.ValrobexF2100_SE_DK
                'Added 26.02.2018
                ReadFile = ReadValrobexJDE_F2100_SE_DK()


            Case valdeNia.BabelFiles.FileType.ValrobexJDE_P2000
                'Added 12.11.2018
                ReadFile = ReadValrobexJDE_P2000()

            Case valdeNia.BabelFiles.FileType.ValrobexJDE_P2000_NY
                'Added 16.01.2019
                ReadFile = ReadValrobexJDE_P2000_NY()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_CSV_S12
                'Added 16.01.2019
                ReadFile = ReadValrobexJDE_CSV_S12()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_HB01_H1
                'Added 17.06.2019
                ReadFile = ReadValrobexJDE_HB01_H1()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_FileNet_XLedger
                'Added 17.06.2019
                ReadFile = ReadValrobexJDE_FileNet_XLedger()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_F2100_SE_DK_GL02b
                'Added 20.02.2020 - Sisu implemenations
                'Added 06.06.2019
                ReadFile = ReadValrobexJDE_F2100_SE_DK_GL02b()

            Case valdeNia.BabelFiles.FileType.ValrobexJDE_GL02b
                'Added 26.02.2020 - Sisu
                ReadFile = ReadValrobexJDE_GL02b()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_Aditro
                'Added 27.02.2020 - Sisu
                ReadFile = ReadValrobexJDE_Aditro()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_IDIT
                'Added 06.06.2019
                ReadFile = ReadValrobexJDE_IDIT()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_P2000_XLedger
                'Added 03.07.2020
                ReadFile = ReadValrobexJDE_P2000_XLedger()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_INPAS_Invoice
                'Added 15.10.2020
                ReadFile = ReadValrobexJDE_INPAS()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_INPAS_CreditNote
                'Added 15.10.2020
                ReadFile = ReadValrobexJDE_INPAS()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_INPAS_Transactions
                'Added 15.10.2020
                ReadFile = ReadValrobexJDE_INPAS()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_INPAS_Storeclick
                'Added 15.10.2020
                ReadFile = ReadValrobexJDE_INPAS()

            ' Seven invoice formats share one reader with no argument to tell them apart.
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_EvtetroFaktura, valdeNia.BabelFiles.FileType.ValrobexJDE_GoudaFaktura_SE, valdeNia.BabelFiles.FileType.ValrobexJDE_GoudaFaktura_DK, valdeNia.BabelFiles.FileType.ValrobexJDE_GoudaFaktura_FI, valdeNia.BabelFiles.FileType.ValrobexJDE_EvtetroFaktura_NO_Kredit, valdeNia.BabelFiles.FileType.ValrobexJDE_EvtetroFaktura_SE_Kredit, valdeNia.BabelFiles.FileType.ValrobexJDE_EvtetroFaktura_DK_Kredit
                'Added 28.10.2021
                ReadFile = ReadValrobexJDE_GoudaFaktura()
            ' Three Nets formats share one reader with no argument to tell them apart.
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_EvtetroNets, valdeNia.BabelFiles.FileType.ValrobexJDE_GoudaNets_SE, valdeNia.BabelFiles.FileType.ValrobexJDE_GoudaNets_DK
                'Added 28.10.2021
                ReadFile = ReadValrobexJDE_GoudaNets()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_GoudaFIKC5
                'Added 28.10.2021
                ReadFile = ReadValrobexJDE_GoudaFIKC5()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_GoudaOCRBBS
                'Added 28.10.2021
                ReadFile = ReadValrobexJDE_GoudaOCRBBS()

            Case valdeNia.BabelFiles.FileType.MiderelCorporateFilePayments
                'Added 26.04.2017
                ReadFile = ReadCorporateFilePayments()
            Case valdeNia.BabelFiles.FileType.Zennolor_Oil_Singapore, valdeNia.BabelFiles.FileType.Zennolor_Oil
                'Added 16.05.2018
                ReadFile = ReadZennolor_Oil()
            Case valdeNia.BabelFiles.FileType.BankAxessEforsikringDebitCardXLS
                'Added 26.03.2020
                Special = "BankAxess_DebitCard_XLS"
                ReadFile = ReadExcelXLS()
            Case valdeNia.BabelFiles.FileType.Vipps_XML
                'Added 20.08.2020
                ReadFile = ReadVippsXML()

            Case valdeNia.BabelFiles.FileType.SI_XML
                ReadFile = ReadSIXML()
            Case valdeNia.BabelFiles.FileType.ZENMETROSingapore_Standard
                'Added 03.11.2020
                ReadFile = ReadZENMETROSingapore_Standard()

            Case valdeNia.BabelFiles.FileType.Corporate_Banking_Interbancario
                'Added 29.01.2016
                ReadFile = ReadCorporate_Banking_Interbancario(True, True)

            Case valdeNia.BabelFiles.FileType.Vipps_Excel
                'Added 09.02.2016
                ReadFile = ReadVippsXLS()
                ' After the Excel read, empty batches are removed. Example: batches with 1, 0 and
                ' 3 payments become two batches and iCount ends at 4.
                For i = oBatches.Count To 1 Step -1
                    If oBatches(i).Payments.Count = 0 Then
                        iCount = iCount + 0
                        oBatches.Remove(i)
                    Else
                        iCount = iCount + oBatches(i).Payments.Count
                    End If
                Next i
                If iCount = 0 Then ReadFile = "NORECORDS"

            Case valdeNia.BabelFiles.FileType.ExcelIncoming_XLS
                'Added 11.03.2021
                ReadFile = ReadExcel_IncomingXLS()

            Case valdeNia.BabelFiles.FileType.Evdarel_Innbetaling
                'Added 18.12.2019
                ReadFile = ReadLindorff_Incoming()
            Case valdeNia.BabelFiles.FileType.Evdarel_Gebyr
                'Added 06.04.2021
                ReadFile = ReadLindorff_Gebyr()

            Case valdeNia.BabelFiles.FileType.ValrobexJDE_Basware_XML
                'Added 12.09.2017
                ReadFile = ReadValrobexJDE_Basware_XML()
            Case valdeNia.BabelFiles.FileType.ValrobexJDE_Basware_GL02_XML
                'Added 20.02.2020
                ReadFile = ReadValrobexJDE_Basware_GL02_XML()

            Case valdeNia.BabelFiles.FileType.XLedger_Accounts_XML
                'Added 18.01.2019
                ReadValrobexJDE_Xledger_Accounts_XML()

            Case valdeNia.BabelFiles.FileType.XLedger_Costcenters_XML
                'Added 18.01.2019
                ReadValrobexJDE_Xledger_Costcenters_XML()

            Case valdeNia.BabelFiles.FileType.XLedger_Underregnskap_Cashh_XML
                'Added 18.01.2019
                ReadValrobexJDE_Xledger_Underregnskap_XML()

            Case valdeNia.BabelFiles.FileType.XLedger_Suppliers_XML
                'Added 18.01.2019
                ReadValrobexJDE_Xledger_Suppliers_XML()

            ' Special formats
            Case valdeNia.BabelFiles.FileType.Visma_Database
                ReadFile = ReadVisma_Database()
            Case valdeNia.BabelFiles.FileType.NoRecords
                ' Returns the "NORECORDS" sentinel without reading anything, which leaves the new
                ' Batches collection empty.
                ReadFile = "NORECORDS"
            Case valdeNia.BabelFiles.FileType.OneTimeFormat
                ReadFile = ReadOneTimeFormat()
            Case valdeNia.BabelFiles.FileType.Database
                ReadFile = ReadDatabase()
            Case valdeNia.BabelFiles.FileType.MitavioMediaExcel
                ReadFile = ReadMitavioMediaExcelFile()
            Case valdeNia.BabelFiles.FileType.NortalixExcel
                ReadFile = ReadNortalixExcelFile()
            Case valdeNia.BabelFiles.FileType.MELREMEX_SDV
                ReadFile = ReadMELREMEX_SDVFile()
            Case valdeNia.BabelFiles.FileType.MELREMEX_LonnsTrekk
                ReadFile = ReadISS_LonnsTrekk()
            Case valdeNia.BabelFiles.FileType.LanreNo
                ReadFile = ReadLanreNo()
            Case valdeNia.BabelFiles.FileType.eCommerce_Logistics
                ReadFile = ReadeCommerce_Logistics()
            Case valdeNia.BabelFiles.FileType.Caltetia
                ReadFile = ReadCaltetia()
            Case valdeNia.BabelFiles.FileType.WelteRix
                ReadFile = ReadWelteRix()
            Case valdeNia.BabelFiles.FileType.VB_Internal
                ReadFile = ReadVB_InternalFile()
            Case valdeNia.BabelFiles.FileType.Velvera
                ReadFile = ReadVelveraFile()
            Case valdeNia.BabelFiles.FileType.GarrofenAutogiro
                ReadFile = ReadGarrofenAutogiro()
            Case valdeNia.BabelFiles.FileType.MELREMEX_Paleggstrekk
                ReadFile = ReadMELREMEX_Paleggstrekk()
            Case valdeNia.BabelFiles.FileType.MMM_Reiseregning
                ReadFile = Read3M_Reiseregning()
            Case valdeNia.BabelFiles.FileType.Navision_NorvoVia_Reskontro
                ReadFile = ReadNavision_SIData_Reskontro()
            Case valdeNia.BabelFiles.FileType.BACS_For_Agresso
                ReadFile = ReadBACS_for_Agresso()
            Case valdeNia.BabelFiles.FileType.CyraTorExcel
                ReadFile = ReadCyraTorExcelFile()
            Case valdeNia.BabelFiles.FileType.ZenmeTroStockholmExcel
                ReadFile = ReadZenmeTroStockholmExcelFile()
            Case valdeNia.BabelFiles.FileType.IxvaLio
                ReadFile = ReadIxvaLio()
            Case valdeNia.BabelFiles.FileType.Tormefen_Singapore_Salary
                ReadFile = ReadTormefenSingaporeSalary()
            Case valdeNia.BabelFiles.FileType.VALMELOR
                ReadFile = ReadVALMELOR()
            Case valdeNia.BabelFiles.FileType.EldatixZaldavo
                ' Sets sSpecial before the shared Excel reader runs. The cargo still holds the
                ' special code copied at the top, and the new value persists on the object for
                ' later calls.
                sSpecial = "ELDATIX ZALDAVO"
                ReadFile = ReadExcelFile()
            Case valdeNia.BabelFiles.FileType.CalnoTix
                ReadFile = ReadNCLFile()
            Case valdeNia.BabelFiles.FileType.ElraLor
                ReadFile = ReadRTVFile()
            Case valdeNia.BabelFiles.FileType.Elravia_Scotland
                ReadFile = ReadElravia_Scotland()
            Case valdeNia.BabelFiles.FileType.Quatetro_Norge
                ReadFile = ReadQuatetro_Norge()
            Case valdeNia.BabelFiles.FileType.LansaliaSingapore
                ReadFile = ReadLansaliaSingapore()
            Case valdeNia.BabelFiles.FileType.Hexagon
                ReadFile = ReadHexagon()
            Case valdeNia.BabelFiles.FileType.CydazoSG_Salary
                ReadFile = ReadCydazoSG_Salary()
            Case valdeNia.BabelFiles.FileType.Velsavo
                ReadFile = ReadVelsavo()
            Case valdeNia.BabelFiles.FileType.Jalvemex_ACH
                ' As in the case above, the routing value is written to sSpecial only and is not
                ' copied into the cargo.
                sSpecial = "JALVEMEX_ACH"
                ReadFile = ReadExcelFile()
            Case valdeNia.BabelFiles.FileType.Sage_UK_Bacs
                ReadFile = ReadSage_UK_Bacs()
            Case valdeNia.BabelFiles.FileType.MELVENIX_Germany
                Throw New Exception(LRS(10009) & " Format: MELVENIX_Germany")
            Case valdeNia.BabelFiles.FileType.FentaNor
                ReadFile = ReadFentaNor()
            Case valdeNia.BabelFiles.FileType.NSA
                ReadFile = ReadNSA()
            Case valdeNia.BabelFiles.FileType.VelrizaOutgoing
                ReadFile = ReadVelrizaOutgoing()
            Case valdeNia.BabelFiles.FileType.QUANERIABOLS
                ReadFile = ReadSGFINANS_BOLSFile()
            Case valdeNia.BabelFiles.FileType.VelrizaIncoming
                ReadFile = ReadVelrizaIncoming()
            Case valdeNia.BabelFiles.FileType.SG_ClientReporting
                ReadFile = ReadSGClientReportingFile()
            Case valdeNia.BabelFiles.FileType.QuaneRiaFactoring
                ReadFile = ReadQuaneRiaFactoring()
            Case valdeNia.BabelFiles.FileType.ZalneniaFactoringCustomer
                ReadFile = ReadZalneniaFactoringCustomerFile()
            Case valdeNia.BabelFiles.FileType.ZalroMexSingaporeSalary
                ReadFile = ReadOPrivolorSingaporeSalary()
            Case valdeNia.BabelFiles.FileType.QuaneRia_Kunde
                ReadFile = ReadQuaneRiaCustomerFile()
            ' An empty case: nothing is read, the batch collection stays empty, and the function
            ' returns Nothing. bRejectsExists is still copied from the cargo below.
            Case valdeNia.BabelFiles.FileType.NoImport
            Case valdeNia.BabelFiles.FileType.EXCEL_Innbetaling
                ReadFile = ReadExcelInnbetalingFile()
            Case valdeNia.BabelFiles.FileType.SG_0000778_TalviRaFactoring
                ReadFile = ReadSG_0000778_TalviRaFactoringCustomerFile()
            Case valdeNia.BabelFiles.FileType.SG_0000127_MelnoVexFactoring
                ' The results of this and the three readers that follow are discarded, so these
                ' formats return Nothing.
                Read_0000127_MelnoVexFactoring()
            Case valdeNia.BabelFiles.FileType.SG_0000127_MelnoVexCustomer
                Read_0000127_MelnoVexCustomer()
            Case valdeNia.BabelFiles.FileType.DnBNORUS_ACH_Incoming
                Read_DnBNORUS_ACH_Incoming()
            Case valdeNia.BabelFiles.FileType.SG_0001327_PelleVexFactoring
                Read_0001327_PelleVexFactoring()
            Case valdeNia.BabelFiles.FileType.VALMELOR_Sweden
                ' The Swedish variant is read by the same routine as VALMELOR.
                ReadFile = ReadVALMELOR()
            Case valdeNia.BabelFiles.FileType.Valrobex_S2000_PAYMUL
                ReadFile = ReadValrobex_S2000_PAYMULFile()
            Case valdeNia.BabelFiles.FileType.QuaneRia_SaldoAq
                ReadFile = ReadQuaneRia_SaldoAq()
            Case valdeNia.BabelFiles.FileType.QuaneRia_FakturaHistorikkAq
                ReadFile = ReadSGFinans_FakturaHistorikkAq()
            Case valdeNia.BabelFiles.FileType.DorrorelSingapore
                ReadFile = ReadDorrorelSingapore()
            Case valdeNia.BabelFiles.FileType.SG_0004889_ValmevelCustomer
                Read_0004889_ValmevelCustomer()
            Case valdeNia.BabelFiles.FileType.SG_0004193_PeldeRoCustomer
                Read_0004193_PeldeRoCustomer()
            Case valdeNia.BabelFiles.FileType.SG_0001471_DalrorelFactoring
                Read_0001471_DalrorelFactoring()
            Case valdeNia.BabelFiles.FileType.SG_0001471_DalrorelCustomer
                Read_0001471_DalrorelCustomer()
            Case valdeNia.BabelFiles.FileType.SG_ZenvaLia_Factoring
                Read_SG_ZenvaLia_Factoring()
            Case valdeNia.BabelFiles.FileType.SG_0000778_TalviRaCustomer
                ' The customer format uses the same reader as the factoring format listed earlier.
                ReadFile = ReadSG_0000778_TalviRaFactoringCustomerFile()
            Case valdeNia.BabelFiles.FileType.Renberex_UK
                Read_Renberex_UK()
            Case valdeNia.BabelFiles.FileType.CyroraExcel_XLS
                ReadFile = ReadCyroraExcelXLS()
            Case valdeNia.BabelFiles.FileType.DnBNOR_US_Penta
                ReadFile = ReadDnBNOR_US_Cynerio()
            Case valdeNia.BabelFiles.FileType.VellaRo
                ReadFile = ReadRECSingapore()
            Case valdeNia.BabelFiles.FileType.MelveNix_UK_Sage
                ReadFile = Read_MelveNix_UK_Sage()
            Case valdeNia.BabelFiles.FileType.Ralvador_Wages
                ReadFile = ReadRalvadorWages()
            Case valdeNia.BabelFiles.FileType.VelreTec_BACS
                ReadFile = Read_VelreTec_BACS()
            Case valdeNia.BabelFiles.FileType.Valrobex_Utbytte
                ReadFile = ReadValrobexUtbytte()
            Case valdeNia.BabelFiles.FileType.DnBNORUS_ACH_Return
                ' The return format calls the incoming reader and discards its result, so it
                ' returns Nothing as the incoming case does.
                Read_DnBNORUS_ACH_Incoming()
            Case valdeNia.BabelFiles.FileType.Lanvitix_Salary_FI
                ReadFile = ReadLanvitix_Salary_FI()
            Case valdeNia.BabelFiles.FileType.INS2000
                ReadFile = ReadINS2000()
            Case valdeNia.BabelFiles.FileType.SolrotixCanadaSalary
                ReadFile = ReadSolrotixCanadaSalary()
            Case valdeNia.BabelFiles.FileType.DnBNOR_Connect_Test
                ReadFile = ReadDnBNOR_Connect_Test()
            Case valdeNia.BabelFiles.FileType.Gardavex_Ralvinex
                ReadFile = ReadGardavex_Ralvinex()
            Case valdeNia.BabelFiles.FileType.GC_Galtarel_UK
                ReadFile = ReadGC_Galtarel_UK()
            Case valdeNia.BabelFiles.FileType.FenbeZa_UK
                ReadFile = ReadFenbeZa_UK()
            Case valdeNia.BabelFiles.FileType.DrataLio
                ReadFile = ReadMT942_Ralnebex()
            Case valdeNia.BabelFiles.FileType.MelveNix_UK_BACS
                ReadFile = Read_MelveNix_UK_BACS()
            Case valdeNia.BabelFiles.FileType.Zaldenia_UK_BACS
                ReadFile = Read_Zaldenia_UK_BACS()
            Case valdeNia.BabelFiles.FileType.Pridelix
                ReadFile = ReadGivertelefon()
            Case valdeNia.BabelFiles.FileType.ZalraVio_UK
                ReadFile = ReadZalraVio_UK()
            Case valdeNia.BabelFiles.FileType.Almevio_UK
                ReadFile = Read_Almevio_UK()
            Case valdeNia.BabelFiles.FileType.Teldafen_UK
                ReadFile = ReadTeldafen_UK()
            Case valdeNia.BabelFiles.FileType.eGlobal
                ReadFile = ReadeGlobal()
            Case valdeNia.BabelFiles.FileType.DnBNOR_US_ACH_820
                ReadFile = Read_DnBNORUS_ACH_820()
            Case valdeNia.BabelFiles.FileType.Velrera_UK
                ReadFile = ReadVelrera_UK()
            Case valdeNia.BabelFiles.FileType.Syronex
                ReadFile = ReadSyronex()
            Case valdeNia.BabelFiles.FileType.Energikonto_Utbetaling
                ' Sets sSpecial to a fixed code before the general Excel reader runs.
                sSpecial = "ENERGIKONTO_UTBET"
                ReadFile = ReadExcelFile()
            Case valdeNia.BabelFiles.FileType.Alnetro_netting
                ReadFile = ReadAlnetroNettingFile()
            Case valdeNia.BabelFiles.FileType.Connect_WCF_Remit
                ReadFile = ReadConnect_WCFRemit()
            Case valdeNia.BabelFiles.FileType.Dorbevio_Salary_UK
                ReadFile = ReadDorbevio_Salary_UK()
            Case valdeNia.BabelFiles.FileType.BELNEZA_UK
                ReadFile = ReadBELNEZA_UK()
            Case valdeNia.BabelFiles.FileType.Spike_UK
                ReadFile = ReadSpike_UK()
            Case valdeNia.BabelFiles.FileType.Pelvenor_UK
                ReadFile = ReadPelvenor_UK()
            Case valdeNia.BabelFiles.FileType.Beldevel_UK
                ReadFile = ReadBeldevel_UK()
            Case valdeNia.BabelFiles.FileType.ZenvaDex
                ReadFile = ReadZenvaDex()
            Case valdeNia.BabelFiles.FileType.ObvoNex_UK
                ReadFile = ReadObvoNex_UK()
            Case valdeNia.BabelFiles.FileType.SageReport
                ReadFile = ReadSageReport()
            Case valdeNia.BabelFiles.FileType.Elavon
                ReadFile = ReadElavonFile()
            Case valdeNia.BabelFiles.FileType.CalvoRa_UK
                ReadFile = ReadCalvoRa_UK()
            Case valdeNia.BabelFiles.FileType.DaldeTra_UK
                ReadFile = ReadDaldeTra_UK()
            Case valdeNia.BabelFiles.FileType.Pelvenor_Scotland
                ReadFile = ReadPelvenor_Scotland()
            Case valdeNia.BabelFiles.FileType.LansaliaSingapore_Salary
                ' The salary variant shares its reader with LansaliaSingapore.
                ReadFile = ReadLansaliaSingapore()
            Case valdeNia.BabelFiles.FileType.ObvoNex_Evriren
                ReadFile = ReadObvoNex_Evriren()
            Case valdeNia.BabelFiles.FileType.Valrobex_Kontovask
                ReadFile = ReadValrobex_Kontovask()
            Case valdeNia.BabelFiles.FileType.VelreraBACS
                ReadFile = ReadVelreraBACS()
            Case valdeNia.BabelFiles.FileType.GARVETRA_Philippines
                Throw New Exception(LRS(10009) & " Format: GARVETRA_Philippines")
            Case valdeNia.BabelFiles.FileType.JALMETRO_Supplier
                ReadFile = ReadJALMETRO_Supplier()
            Case valdeNia.BabelFiles.FileType.JALMETRO_Salary
                ReadFile = ReadJALMETRO_Salary()
            Case valdeNia.BabelFiles.FileType.Elavon_2017
                ReadFile = ReadElavon_2017()
            Case valdeNia.BabelFiles.FileType.FlyWire
                ReadFile = ReadFlyWire_Incoming()
            Case valdeNia.BabelFiles.FileType.LanroVik_BACS
                ReadFile = ReadLanroVik_BACS()
            Case valdeNia.BabelFiles.FileType.PayPal_EvriTor
                ReadFile = ReadPayPal_EvriTor()
            Case valdeNia.BabelFiles.FileType.Garlavia_BACS
                ReadFile = ReadGarlavia_BACS()
            Case valdeNia.BabelFiles.FileType.Confide_Excel
                ReadFile = ReadConfide_Excel()
            Case valdeNia.BabelFiles.FileType.Quatavia
                ReadFile = ReadQuatavia()
            Case valdeNia.BabelFiles.FileType.CyveNia_XML_Nets
                ' The reader's result is discarded, so this format returns Nothing.
                ReadCyveNia_XML_Nets()
            Case valdeNia.BabelFiles.FileType.Belbefen_BACS
                ReadFile = ReadBelbefen_BACS()
            Case valdeNia.BabelFiles.FileType.Vipps_Nets
                ReadFile = ReadVipps_Nets()
            Case valdeNia.BabelFiles.FileType.TridentSalary
                ReadFile = ReadTrident_Salary()
            Case valdeNia.BabelFiles.FileType.ExcelInnbetaling_XLSX
                ' This case, the Nets case and the Vipps case below use the same reader as the
                ' EXCEL_Innbetaling case.
                ReadFile = ReadExcelInnbetalingFile()
            Case valdeNia.BabelFiles.FileType.ExcelUtbetaling
                ReadFile = ReadExcelFile()
            Case valdeNia.BabelFiles.FileType.Garnoto_Migrering
                ReadFile = ReadGarnoto_Migrering()
            Case valdeNia.BabelFiles.FileType.ExcelInnbetaling_Nets
                ReadFile = ReadExcelInnbetalingFile()
            Case valdeNia.BabelFiles.FileType.ExcelInnbetaling_Vipps
                ReadFile = ReadExcelInnbetalingFile()
            Case Else
                ' Raises error 35026 with a message built from the format's name and the input
                ' file name. The statement after End Select is skipped, so bRejectsExists keeps
                ' its earlier value.
                Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), sFilenameIn))
        End Select
        ' Reached only when the chosen case returned normally. The reject flag is copied from the
        ' cargo, where the reader may have set it while reading.
        bRejectsExists = oCargo.RejectsExists

    End Function

#End Region

#End Region

    ''' <summary>
    ''' The dispatcher above names these readers, but the program holds no reader of their
    ''' formats at this level: reading one raises 35026, as a format without a reader does.
    ''' </summary>
    Private Function ReadExcelXLS() As String
        ' Err.Raise does not return, so ReadFile is never assigned. A caller sees the same error
        ' number, 35026, as for a format that is not listed in the dispatcher at all.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), sFilenameIn))
    End Function
    Private Function ReadVelsavo() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), sFilenameIn))
    End Function
    Private Function ReadZenvaDex() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), sFilenameIn))
    End Function
    Private Function ReadQuatavia() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), sFilenameIn))
    End Function
    Private Function ReadBelbefen_BACS() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), sFilenameIn))
    End Function
    Private Function ReadLanroVik_BACS() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), sFilenameIn))
    End Function
    Private Function ReadLanreNo() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), sFilenameIn))
    End Function
    Private Function ReadMELREMEX_SDVFile() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), sFilenameIn))
    End Function
End Class
