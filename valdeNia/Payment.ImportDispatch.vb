Option Strict Off
Option Explicit On

Partial Public Class Payment

    ''' <summary>
    ''' A FileSetup_ID of -1 marks the payment as not using the profile; each import checks it first.
    ''' </summary>
    Private Sub CheckProfileInUse()
        ' Only -1 changes anything. Any other FileSetup_ID leaves bProfileInUse at the value it
        ' already had, so this routine can turn the flag off but never on. The readers test the
        ' flag before they call CheckAccountNo, as the ISABEL and SEB readers do after a
        ' debit-account record. With -1, no output file ID is looked up for this payment.
        If FileSetup_ID() = -1 Then
            bProfileInUse = False
        End If
    End Sub
    ''' <summary>
    ''' sData is the line already read by the caller; it becomes the first line the format reader
    ''' works on. Returns the next unread line.
    ''' </summary>
    Friend Function Import(ByRef sData As Object) As String
        ' The line is stored before the profile check and the dispatch because the text readers
        ' start from sImportLineBuffer rather than reading a line first.
        ' ReadISABEL_APS130_Foreign, for one, inspects Left(sImportLineBuffer, 1) on its first
        ' pass. With Option Strict Off, CStr converts whatever the Object holds. sData is taken
        ' ByRef but is not written back here.
        sImportLineBuffer = CStr(sData)
        ' Runs before ReadFile so the chosen reader sees the final bProfileInUse value for this
        ' payment.
        CheckProfileInUse()
        ' The result goes back unchanged. For the ISABEL and SEB readers, that is the line still
        ' in sImportLineBuffer when they stopped, such as the next 01 or :32V line that opens the
        ' following payment. The caller can therefore hand it to the next Import. Failures arrive
        ' as PaymentException.
        Return ReadFile()
    End Function
    ''' <summary>
    ''' The XML and EDI imports read from the nodes passed in and return the reader's Boolean.
    ''' </summary>
    Friend Function ImportEDI(ByRef oSEQ As MSXML2.IXMLDOMNode, ByRef oEDIMapping As MSXML2.IXMLDOMElement, ByRef bJustAddMoreInvoices As Boolean) As Boolean
        ' Unlike Import, the node-based entry points leave sImportLineBuffer as it is and call
        ' their reader directly, not through ReadFile. oInvoices.Cargo is therefore not assigned
        ' on this path, and errors from these readers are not wrapped in PaymentException here;
        ' they reach the caller as raised.
        CheckProfileInUse()
        Return ReadEDIFile(oSEQ, oEDIMapping, bJustAddMoreInvoices)
    End Function
    Friend Function ImportINS2000(ByRef nodPayment As System.Xml.XmlNode) As Boolean
        ' Same two steps as ImportEDI: the profile check, then one reader whose Boolean is
        ' returned as is. The System.Xml variants and the MSXML2 variants (ImportEDI,
        ' ImporteGlobal, ImportTellerXML and its New variants, and the Basware XML import) are not
        ' interchangeable. Each caller must pass the node type its signature names.
        CheckProfileInUse()
        Return ReadINS2000(nodPayment)
    End Function
    Friend Function ImportBambora_XML(ByRef nodePayment As System.Xml.XmlNode) As Boolean
        CheckProfileInUse()
        Return ReadBambora_XML(nodePayment)
    End Function
    Friend Function ImportKlarna_XML(ByRef nodePayment As System.Xml.XmlNode) As Boolean
        CheckProfileInUse()
        Return ReadKlarna_XML(nodePayment)
    End Function
    Friend Function ImportAdyen_XML(ByRef nodePayment As System.Xml.XmlNode) As Boolean
        CheckProfileInUse()
        Return ReadAdyen_XML(nodePayment)
    End Function
    ''' <summary>
    ''' Besides the node, Payex, e2b and SIXML forward an XmlNamespaceManager to their readers
    ''' untouched.
    ''' </summary>
    Friend Function ImportPayex_XML(ByRef nodePayment As System.Xml.XmlNode, ByVal nsMgr As System.Xml.XmlNamespaceManager) As Boolean
        CheckProfileInUse()
        Return ReadPayex_XML(nodePayment, nsMgr)
    End Function
    Friend Function ImporteFaktura_e2b(ByRef nodePayment As System.Xml.XmlNode, ByVal nsMgr As System.Xml.XmlNamespaceManager) As Boolean
        CheckProfileInUse()
        Return ReadeFaktura_e2b(nodePayment, nsMgr)
    End Function
    Friend Function ImporteGlobal(ByVal nodPayment As MSXML2.IXMLDOMNode) As Boolean
        CheckProfileInUse()
        Return ReadeGlobal(nodPayment)
    End Function
    ''' <summary>
    ''' Two nodes go to the reader, merchant first and POS detail second. Swapping the arguments
    ''' would compile, since both are IXMLDOMNode, but would hand the reader the wrong nodes.
    ''' </summary>
    Friend Function ImportTellerXML(ByRef nodMerchant As MSXML2.IXMLDOMNode, ByRef nodPos_Detail As MSXML2.IXMLDOMNode) As Boolean
        CheckProfileInUse()
        Return ReadTellerXML(nodMerchant, nodPos_Detail)
    End Function
    Friend Function ImportTellerXMLNew(ByRef nodBatch As MSXML2.IXMLDOMNode) As Boolean
        CheckProfileInUse()
        Return ReadTellerXMLNew(nodBatch)
    End Function
    Friend Function ImportTellerXMLNew_2015(ByVal nodBatch As MSXML2.IXMLDOMNode) As Boolean
        CheckProfileInUse()
        Return ReadTellerXMLNew_2015(nodBatch)
    End Function
    ''' <summary>
    ''' The detailed variant gets both the batch node and a single transaction node.
    ''' ImportTellerXMLNew_2015 above gets only the batch.
    ''' </summary>
    Friend Function ImportTellerXMLNew_2015_DetailedImport(ByVal nodBatch As MSXML2.IXMLDOMNode, ByVal nodTransaction As MSXML2.IXMLDOMNode) As Boolean
        CheckProfileInUse()
        Return ReadTellerXMLNew_2015_DetailedImport(nodBatch, nodTransaction)
    End Function
    Friend Function ImportTellerCardXML(ByVal nodBatch As System.Xml.XmlNode) As Boolean
        CheckProfileInUse()
        Return ReadTellerCardXML(nodBatch)
    End Function
    Friend Function ImportCyveNia_XML_Nets(ByVal nodBatch As System.Xml.XmlNode) As Boolean
        CheckProfileInUse()
        Return ReadCyveNia_XML_Nets(nodBatch)
    End Function
    ''' <summary>
    ''' When the caller omits the transaction node, Nothing is forwarded, so ReadVippsXML always
    ''' receives two arguments and must handle a Nothing second one.
    ''' </summary>
    Friend Function ImportVippsXML(ByVal nodBatch As System.Xml.XmlNode, Optional ByVal nodTransactionFromBatch As System.Xml.XmlNode = Nothing) As Boolean
        CheckProfileInUse()
        Return ReadVippsXML(nodBatch, nodTransactionFromBatch)
    End Function
    Friend Function ImportSIXML(ByVal nodPayment As System.Xml.XmlNode, ByVal nsMgr As System.Xml.XmlNamespaceManager) As Boolean
        CheckProfileInUse()
        Return ReadSIXML(nodPayment, nsMgr)
    End Function
    ''' <summary>
    ''' The Basware XML import takes MSXML2 nodes, while the GL02 variant on the next wrapper takes
    ''' System.Xml nodes, although both pass an invoice node and a row node.
    ''' </summary>
    Friend Function ImportValrobexJDE_Basware_XML(ByVal nodInvoice As MSXML2.IXMLDOMNode, ByVal nodRow As MSXML2.IXMLDOMNode) As Boolean
        CheckProfileInUse()
        Return ReadValrobexJDE_Basware_XML(nodInvoice, nodRow)
    End Function
    Friend Function ImportValrobexJDE_Basware_GL02_XML(ByVal nodInvoice As System.Xml.XmlNode, ByVal nodRow As System.Xml.XmlNode) As Boolean
        CheckProfileInUse()
        Return ReadValrobexJDE_Basware_GL02_XML(nodInvoice, nodRow)
    End Function
    ''' <summary>
    ''' The wrappers spell Xledger and the readers spell XLedger. VB identifiers are
    ''' case-insensitive, so the calls resolve either way. Each of the four Xledger wrappers passes
    ''' only the invoice node.
    ''' </summary>
    Friend Function ImportValrobexJDE_Xledger_Accounts_XML(ByVal nodInvoice As System.Xml.XmlNode) As Boolean
        CheckProfileInUse()
        Return ReadValrobexJDE_XLedger_Accounts_XML(nodInvoice)
    End Function
    Friend Function ImportValrobexJDE_Xledger_Costcenters_XML(ByVal nodInvoice As System.Xml.XmlNode) As Boolean
        CheckProfileInUse()
        Return ReadValrobexJDE_XLedger_Costcenters_XML(nodInvoice)
    End Function
    Friend Function ImportValrobexJDE_Xledger_Underregnskap_XML(ByVal nodInvoice As System.Xml.XmlNode) As Boolean
        CheckProfileInUse()
        Return ReadValrobexJDE_XLedger_Underregnskap_XML(nodInvoice)
    End Function
    Friend Function ImportValrobexJDE_Xledger_Suppliers_XML(ByVal nodInvoice As System.Xml.XmlNode) As Boolean
        CheckProfileInUse()
        Return ReadValrobexJDE_XLedger_Suppliers_XML(nodInvoice)
    End Function
    ''' <summary>
    ''' Picks the reader for iImportFormat, runs it and returns its string unchanged. The first Case
    ''' that matches wins, so if two FileType members share a value, only the earlier branch runs.
    ''' Any failure inside the Select, including an unknown code, reaches the caller as a
    ''' PaymentException.
    ''' </summary>
    Private Function ReadFile() As String
        Dim ErrorType As String = ""
        Dim sReturnString As String

        ' This runs before the Try, so an exception raised here is not wrapped in PaymentException
        ' and carries no import line. Move it inside the Try if it must be reported like a reader
        ' failure.
        oInvoices.Cargo = oCargo

        ' Every branch below either assigns the result or throws, so this empty string is only a
        ' starting value and is never returned as is.
        sReturnString = ""

        Try


            ' Several formats share one reader. Where the call passes no argument, the shared
            ' reader is not told which variant it is reading. Moving a code to another Case
            ' changes which reader parses that file.
            Select Case iImportFormat
                Case valdeNia.BabelFiles.FileType.TelepayTBIO
                    ' The same reader also handles NorwegianTelepay below.
                    sReturnString = ReadTelepayFile()
                ' Called with no argument, so ReadTelepay2File runs with its own default for the
                ' parameter. Only TelepayPlus, on the next Case, passes a value.
                Case valdeNia.BabelFiles.FileType.Telepay2
                    sReturnString = ReadTelepay2File()
                Case valdeNia.BabelFiles.FileType.TelepayPlus
                    ' Same reader as Telepay2Straksbetaling. The "+" argument is the only thing in
                    ' this call that sets the plus variant apart.
                    sReturnString = ReadTelepay2File("+")
                Case valdeNia.BabelFiles.FileType.AutoGiro
                    sReturnString = ReadAutogiroFile()
                Case valdeNia.BabelFiles.FileType.AutogiroEngangs
                    sReturnString = ReadAutogiroEngangs()
                Case valdeNia.BabelFiles.FileType.OCR
                    ' No parentheses. VB lets a parameterless function be called this way, so this
                    ' is the same call as ReadOCRFile(). The same form appears below for
                    ' ReadPelnoVikMappingOut, Read_Nacha_US, ReadKTL, ReadTITO and others.
                    sReturnString = ReadOCRFile
                Case valdeNia.BabelFiles.FileType.DirekteRemittering
                    sReturnString = ReadDirremFile()
                Case valdeNia.BabelFiles.FileType.Coda
                    sReturnString = ReadCodaFile()
                ' This is the second code that reaches ReadTelepayFile, after TelepayTBIO at the
                ' top of the Select. Neither call passes an argument, so the two codes produce
                ' identical calls.
                Case valdeNia.BabelFiles.FileType.Telepay
                    sReturnString = ReadTelepayFile()
                Case valdeNia.BabelFiles.FileType.BabelImportOut
                    sReturnString = Readleverantorsbetalningar()
                Case valdeNia.BabelFiles.FileType.OneTimeFormat
                    sReturnString = ReadOneTimeFormat()
                    ' 06.12.2016
                Case valdeNia.BabelFiles.FileType.Zenmetro_Globale_Payments_Format_German_and_International
                    sReturnString = ReadZenmeTro_TBIW_Standard()
                Case valdeNia.BabelFiles.FileType.DTAUS
                    sReturnString = ReadDTAUS()
                Case valdeNia.BabelFiles.FileType.MiderelUnitel
                    sReturnString = ReadMiderelUnitel()
                Case valdeNia.BabelFiles.FileType.ShipNet
                    sReturnString = ReadShipNet()
                    'Or NDC Text Format
                Case valdeNia.BabelFiles.FileType.CitiDirect_US_Flat_File
                    sReturnString = ReadCitiDirectUSFlatFile()
                Case valdeNia.BabelFiles.FileType.DanskeBankTeleService
                    sReturnString = ReadDanskeBankTeleService()
                Case valdeNia.BabelFiles.FileType.BACS_For_TBI
                    sReturnString = ReadBACSforLANDANIX()
                Case valdeNia.BabelFiles.FileType.First_Union_ACH
                    sReturnString = ReadFirst_Union_ACH()
                ' ZenmeTroNattsafe and SecuritasNattsafe, on the next Case, go to two different
                ' readers. A change to one Nattsafe reader leaves the other code's parsing as it
                ' was.
                Case valdeNia.BabelFiles.FileType.ZenmeTroNattsafe
                    sReturnString = ReadZenmeTroNattsafe()
                Case valdeNia.BabelFiles.FileType.SecuritasNattsafe
                    sReturnString = ReadZentalorNattsafe()
                ' Both MT940 codes are parsed by the same reader with no variant argument.
                Case valdeNia.BabelFiles.FileType.MT940, valdeNia.BabelFiles.FileType.MT940_DnBNOR_International
                    sReturnString = ReadMT940()
                ' Kredittkort and Norway_MT940E share ReadMT940E_Valvoro. False here and True on
                ' the next Case is the only thing in these calls that separates the two codes.
                Case valdeNia.BabelFiles.FileType.MT940_Valvoro_Kredittkort
                    ' 20.09.2011
                    ' New Valvoro format
                    sReturnString = ReadMT940E_Valvoro(False)
                Case valdeNia.BabelFiles.FileType.MT940_Valvoro_Norway_MT940E
                    sReturnString = ReadMT940E_Valvoro(True)
                Case valdeNia.BabelFiles.FileType.Corporate_Banking_Interbancario
                    ' 17.01.2019
                    sReturnString = ReadCorporate_Banking_Interbancario()

                ' Both Danske codes use the same reader.
                Case valdeNia.BabelFiles.FileType.TBIO_Danske, valdeNia.BabelFiles.FileType.DanskeBankLokaleDanske ' Uten KID
                    sReturnString = ReadDanskeBankLokaleDanske()
                Case valdeNia.BabelFiles.FileType.ZenmeTro_TBU_KID_Multicredit
                    sReturnString = ReadDnBTBUKIncoming()
                Case valdeNia.BabelFiles.FileType.Miderel_Innbet_Ktoinf_utl
                    sReturnString = ReadMiderel_Innbet_Ktoinf_utl()
                Case valdeNia.BabelFiles.FileType.Valvoro_DK_Domestic
                    sReturnString = ReadValvoro_DK_Domestic()
                Case valdeNia.BabelFiles.FileType.LM_Domestic_Finland
                    sReturnString = ReadLM_Domestic_Finland()
                Case valdeNia.BabelFiles.FileType.LUM_International_Finland
                    sReturnString = ReadLUM_International_Finland()
                Case valdeNia.BabelFiles.FileType.BEC
                    ' 01.04.2019
                    sReturnString = ReadBEC()
                ' ReadExcelFile, at the end of this file, raises error 35026 and never returns a
                ' value. Excel2015, Excel_PMJ and Excel_EvriLia call it too. A file of any of
                ' these four types ends in a PaymentException carrying the 35026 message for its
                ' own type name.
                Case valdeNia.BabelFiles.FileType.Excel
                    ' 17.08.2009 ( In the future This will be the only Excel-format ! )
                    sReturnString = ReadExcelFile()
                Case valdeNia.BabelFiles.FileType.Excel2015
                    'Added 12.12.2018
                    sReturnString = ReadExcelFile()
                ' Four codes share ReadExcelInnbetalingFile with no argument: this one,
                ' Excel_Innbetalingsliste, Excel_Innbetalingsliste_Exact and, near the end of the
                ' Select, Excel_Innbetalingsliste_Eika_Skogsbruk. Nothing in the call tells them
                ' apart.
                Case valdeNia.BabelFiles.FileType.Excel_Innbetalingsliste_Guatemala
                    'Added 29.11.2018
                    sReturnString = ReadExcelInnbetalingFile()
                Case valdeNia.BabelFiles.FileType.Excel_Innbetalingsliste
                    'Added 22.05.2019
                    sReturnString = ReadExcelInnbetalingFile()
                Case valdeNia.BabelFiles.FileType.Excel_Innbetalingsliste_Exact
                    'Added 22.05.2019
                    sReturnString = ReadExcelInnbetalingFile()
                ' Sydbank and Sydbank_SWIFT, further down, both call ReadSydbank with no argument.
                ' Nothing in the call distinguishes the SWIFT code.
                Case valdeNia.BabelFiles.FileType.Sydbank
                    ' 26.02.2014
                    sReturnString = ReadSydbank()
                Case valdeNia.BabelFiles.FileType.SEK2
                    ' 02.03.2014
                    sReturnString = ReadSEK2File()
                Case valdeNia.BabelFiles.FileType.ErhvervsGiro_Udbetaling
                    sReturnString = ReadErhvervsGiro()
                Case valdeNia.BabelFiles.FileType.ZenmeTro_TBW
                    ' 06.06.2014
                    sReturnString = ReadDnBTBWK()
                Case valdeNia.BabelFiles.FileType.MiderelDK_EDI
                    ' 10.10.2014
                    sReturnString = ReadMiderelDK_EDI()
                ' ReadExcelXLS raises 35026 unconditionally. ISO20022_Camt54 and Excel_XLSX are
                ' sent to the same function, so all three codes fail alike.
                Case valdeNia.BabelFiles.FileType.Excel_XLS
                    ' 06.10.2014
                    sReturnString = ReadExcelXLS()
                Case valdeNia.BabelFiles.FileType.Sydbank_SWIFT ' 11.03.2015
                    sReturnString = ReadSydbank()
                Case valdeNia.BabelFiles.FileType.Avprickning ' 02.06.2015
                    sReturnString = ReadAvprickning()
                Case valdeNia.BabelFiles.FileType.BgMax ' 05.06.2015
                    sReturnString = ReadBgMax()
                Case valdeNia.BabelFiles.FileType.OCR_Bankgirot  ' Added 03.01.2018
                    ' The testing code is read exactly like the production code on the next Case.
                    sReturnString = ReadOCR_Bankgirot()
                Case valdeNia.BabelFiles.FileType.OCR_Bankgirot_Testing
                    sReturnString = ReadOCR_Bankgirot()
                Case valdeNia.BabelFiles.FileType.Autogiro_Bankgirot
                    ' 03.05.2021
                    sReturnString = ReadAutogiro_Bankgirot()
                Case valdeNia.BabelFiles.FileType.BOLS_med_avstemningscode ' 26.06.2015
                    sReturnString = ReadBOLSFile()
                Case valdeNia.BabelFiles.FileType.Bankgirosystemet_bet_utfall ' Fremdeles prototype
                    ' Bankgirosystemet_bet_utfall shares the ErhvervsGiro reader above.
                    sReturnString = ReadErhvervsGiro()
                Case valdeNia.BabelFiles.FileType.Periodiska_Betalningar ' Added 23.10.2015
                    sReturnString = ReadPeriodiskaBetalningarFinland()
                Case valdeNia.BabelFiles.FileType.BankOfAmerica_UK   ' Added 04.04.2016
                    sReturnString = ReadBankOfAmerica_UK()
                Case valdeNia.BabelFiles.FileType.PelnoVik_Mapped_Out
                    ' 19.09.2019
                    sReturnString = ReadPelnoVikMappingOut
                ' The bare 907 is matched as a number against iImportFormat, next to the named
                ' value. It is not tied to the enum, so renumbering FileType does not move it.
                Case valdeNia.BabelFiles.FileType.OBSADEX_ExcelUtbetaling, 907
                    ' 30.08.2016
                    ' 01.04.2019 Now merged into one: ObsadexExcelutbetaling
                    sReturnString = ReadOBSADEX_ExcelUtbetaling()
                Case valdeNia.BabelFiles.FileType.DnBNOR_UK_Standard
                    sReturnString = ReadDnBNOR_UK_TBI_Standard()
                Case valdeNia.BabelFiles.FileType.Valvoro_DK_Domestic_MergeBatches ' 08.02.2017
                    ' MergeBatches uses the same reader as Valvoro_DK_Domestic and passes no
                    ' flag, so this call does not distinguish the two codes.
                    sReturnString = ReadValvoro_DK_Domestic()
                    'XNET 07.06.2013
                Case valdeNia.BabelFiles.FileType.MT101
                    sReturnString = ReadMT101()
                Case valdeNia.BabelFiles.FileType.ABNAmro_BTL91
                    ' 18.03.2013
                    sReturnString = ReadABNAmroBTL91()
                Case valdeNia.BabelFiles.FileType.Valvoro_Bankavstemming
                    ' 04.04.2013
                    sReturnString = ReadValvoro_Bankavstemming()
                Case valdeNia.BabelFiles.FileType.ABA_Australia
                    ' 04.08.2014
                    sReturnString = ReadABA_Australia()
                ' Camt54 reaches ReadExcelXLS, which raises 35026. Because the message is built
                ' from GetEnumFileType(iImportFormat), it names the Camt54 type, not an Excel
                ' type.
                Case valdeNia.BabelFiles.FileType.ISO20022_Camt54
                    'Added 19.12.2018
                    sReturnString = ReadExcelXLS()
                Case valdeNia.BabelFiles.FileType.Girodirekt_Plusgiro
                    ' 18.02.2013
                    sReturnString = ReadGirodirekt_Plusgiro()
                ' The reader returns with either the next payment's 01 record or the 9 record
                ' still in sImportLineBuffer, or with the last line read if the stream ended. That
                ' string is what Import hands back.
                Case valdeNia.BabelFiles.FileType.ISABEL_APS130_Foreign
                    ' 01.02.2014
                    sReturnString = ReadISABEL_APS130_Foreign()
                ' ReadSEBScreen_Finland returns with a second :32V or the :Z1: line still
                ' buffered, or with the last line read at end of stream. It also sets sFormatType
                ' to "SEBScreen" on the way.
                Case valdeNia.BabelFiles.FileType.SEBScreen_Finland
                    sReturnString = ReadSEBScreen_Finland()
                Case valdeNia.BabelFiles.FileType.Bacstel
                    'Added 14.05.2015
                    sReturnString = ReadBACSTel()
                Case valdeNia.BabelFiles.FileType.MT100
                    ' XokNET 05.11.2013 - New filetypo / prformat
                    sReturnString = ReadMT100()
                Case valdeNia.BabelFiles.FileType.Nacha ' US Payments before ACH was
                    ' 03.10.2017
                    sReturnString = Read_Nacha_US
                Case valdeNia.BabelFiles.FileType.Swedbank_CardReconciliation
                    ' 11.01.2019
                    sReturnString = ReadSwedbank_CardReconciliation()
                Case valdeNia.BabelFiles.FileType.Commerzbank_CSV_Incoming
                    sReturnString = ReadCommerzbank_CSV_Incoming()
                    ' 07.05.2021
                Case 125
                    sReturnString = ReadSG_CSV_Incoming()
                Case valdeNia.BabelFiles.FileType.RENLENEX_SG_Giro_Return
                    sReturnString = ReadRENLENEX_SG_Giro_Return
                Case valdeNia.BabelFiles.FileType.KTL
                    sReturnString = ReadKTL
                Case valdeNia.BabelFiles.FileType.TITO
                    sReturnString = ReadTITO
                Case valdeNia.BabelFiles.FileType.Bambora_Online_Klarna
                    ' 06.05.2021
                    sReturnString = ReadBambora_CSV()
                Case valdeNia.BabelFiles.FileType.MitavioMediaExcel
                    'Added 03.07.2014
                    sReturnString = ReadMitavioMediaExcel()
                Case valdeNia.BabelFiles.FileType.NortalixExcel
                    'Added 26.04.2017
                    sReturnString = ReadNortalixExcelFile()
                ' ReadISS_SDVFile raises 35026, so an ISS_SDV file ends in a PaymentException and
                ' yields no payments.
                Case valdeNia.BabelFiles.FileType.ISS_SDV
                    'Added 13.05.2016
                    sReturnString = ReadISS_SDVFile()

                Case valdeNia.BabelFiles.FileType.ISS_LonnsTrekk
                    'Added 19.05.2016
                    sReturnString = ReadISS_LonnsTrekk()

                Case valdeNia.BabelFiles.FileType.SRI_Access
                    'Added 25.05.2016
                    sReturnString = ReadSRI_Access()

                Case valdeNia.BabelFiles.FileType.Caltetia
                    'Added 10.11.2016
                    sReturnString = ReadCaltetia()

                Case valdeNia.BabelFiles.FileType.WelteRix
                    'Added 10.11.2016
                    sReturnString = ReadWelteRix()

                Case valdeNia.BabelFiles.FileType.eCommerce_Logistics
                    'Added 13.01.2017
                    sReturnString = ReadeCommerce_Logistics()

                Case valdeNia.BabelFiles.FileType.VB_Internal
                    'Added 24.01.2017
                    sReturnString = ReadVB_InternalFile()

                Case valdeNia.BabelFiles.FileType.Velvera
                    'Added 09.03.2017
                    sReturnString = ReadVelveraFile

                Case valdeNia.BabelFiles.FileType.GarrofenAutogiro
                    'Added 01.05.2017
                    sReturnString = ReadGarrofenAutogiro

                ' ISS_Paleggstrekk reads with ReadMELREMEX_Paleggstrekk, a reader whose name
                ' differs from the code. Search by the Case, not by the reader name, when tracing
                ' this format.
                Case valdeNia.BabelFiles.FileType.ISS_Paleggstrekk
                    'Added 15.05.2017
                    sReturnString = ReadMELREMEX_Paleggstrekk
                Case valdeNia.BabelFiles.FileType.MMM_Reiseregning
                    'Added 15.12.2017
                    sReturnString = Read3M_Reiseregning()

                Case valdeNia.BabelFiles.FileType.NavisionNorvoViaReskontro 'Added 20.03.2019
                    sReturnString = ReadNavision_SIData_Reskontro()

                Case valdeNia.BabelFiles.FileType.BACS_for_Agresso      ' 20.06.2019
                    sReturnString = ReadBACS_for_Agresso()

                Case valdeNia.BabelFiles.FileType.CyraTorExcel ' Added 07.04.2020
                    sReturnString = ReadCyraTorExcelFile

                Case valdeNia.BabelFiles.FileType.SAP_DnBNOR_Stockholm 'Added 16.06.2020
                    sReturnString = ReadZenmeTroStockholmExcelFile()
                Case valdeNia.BabelFiles.FileType.Zenmetro_SG_Finance        ' New 15.05.2020
                    sReturnString = ReadIxvaLio()
                Case valdeNia.BabelFiles.FileType.Tormefen_Singapore_Salary_Belgium_Denmark_NorgeSkan_Hong_Kong
                    sReturnString = ReadTormefenSingaporeSalary()
                Case valdeNia.BabelFiles.FileType.VALMELOR ' Added 101.11.2020
                    ' VALMELOR_Quabeto further down calls this same reader.
                    sReturnString = ReadVALMELOR()
                ' Shares ReadExcelFile with the Excel codes above, so it ends in the same 35026
                ' error.
                Case valdeNia.BabelFiles.FileType.Excel_PMJ
                    sReturnString = ReadExcelFile()
                Case valdeNia.BabelFiles.FileType.NCL
                    sReturnString = ReadNCLFile()
                ' The three RKBF codes take three separate readers: ReadRTVFile here, ReadRTVFile2
                ' for Slovenia and ReadRTVFileAltInn for Altinn. A change to one reader does not
                ' reach the other two codes.
                Case valdeNia.BabelFiles.FileType.RKBF
                    sReturnString = ReadRTVFile()
                Case valdeNia.BabelFiles.FileType.RKBF_Slovenia  ' 23.11.2020
                    sReturnString = ReadRTVFile2()
                Case valdeNia.BabelFiles.FileType.Altinn_RKBF
                    'Added 19.01.2021
                    sReturnString = ReadRTVFileAltInn()
                Case valdeNia.BabelFiles.FileType.Elravia_Scotland
                    sReturnString = ReadElravia_Scotland()
                Case valdeNia.BabelFiles.FileType.Sage_UK_Bacs
                    sReturnString = ReadSage_UK_Bacs()
                Case valdeNia.BabelFiles.FileType.Quatetro_Norge
                    sReturnString = ReadQuatetro_Norge() '16.10.2020
                Case valdeNia.BabelFiles.FileType.LansaliaSingapore
                    sReturnString = ReadLansaliaSingapore()
                Case valdeNia.BabelFiles.FileType.LansaliaSingaporeG3
                    sReturnString = ReadLansaliaSingapore_G3()
                Case valdeNia.BabelFiles.FileType.DorrorelSingapore
                    sReturnString = ReadDorrorelSingapore()
                Case valdeNia.BabelFiles.FileType.Hexagon  ' Added 07.09.2020
                    sReturnString = ReadHexagon()
                Case valdeNia.BabelFiles.FileType.CydazoSG_Salary  ' Added 25.02.2020
                    sReturnString = ReadCydazoSG_Salary()
                Case valdeNia.BabelFiles.FileType.Velsavo ' 21.03.2021
                    sReturnString = ReadVelsavo()
                Case valdeNia.BabelFiles.FileType.Excel_EvriLia
                    sReturnString = ReadExcelFile()
                Case valdeNia.BabelFiles.FileType.FentaNor ' 22.11.2021
                    sReturnString = ReadFentaNor()
                ' MineRen goes to ReadNSA, which raises 35026. The message names MineRen because
                ' GetEnumFileType is given iImportFormat, not a fixed type.
                Case valdeNia.BabelFiles.FileType.MineRen ' 09.06.2021
                    sReturnString = ReadNSA()
                Case valdeNia.BabelFiles.FileType.VelrizaOutgoing ' 08.12.2021
                    sReturnString = ReadVelrizaOutgoing()
                Case valdeNia.BabelFiles.FileType.QUANERIABOLS ' 27.01.2022
                    sReturnString = ReadQuaneRia_BOLSFile()
                Case valdeNia.BabelFiles.FileType.SG_ClientReporting ' 11.04.2022
                    sReturnString = ReadSGClientReportingFile()
                    ' 09.05.2022
                Case valdeNia.BabelFiles.FileType.Zalnenia_Factoring_CustomerFile
                    sReturnString = ReadZalneniaFactoringCustomerFile
                Case valdeNia.BabelFiles.FileType.Omustad_Singapore_Salary
                    ' 13.05.2022
                    sReturnString = ReadOPrivolorSingaporeSalary()
                Case valdeNia.BabelFiles.FileType.QuaneRia_Factoring
                    ' 07.06.2022
                    sReturnString = ReadQuaneRiaFactoring()
                Case valdeNia.BabelFiles.FileType.QuaneRia_Kunde
                    ' 05.07.2022
                    sReturnString = ReadQuaneRiaCustomerFile()
                ' One reader serves two customer-file codes. The string argument, "0000778" here
                ' and "0000032" on the next Case, is the only thing in the call that tells them
                ' apart.
                Case valdeNia.BabelFiles.FileType.SG_0000778_TalviRa_CustomerFile
                    ' 23.01.2023
                    sReturnString = ReadSG_0000778_TalviRaFactoringCustomerFile("0000778")
                Case valdeNia.BabelFiles.FileType.SG_0000032_CustomerFile
                    ' 07.08.2023
                    sReturnString = ReadSG_0000778_TalviRaFactoringCustomerFile("0000032")
                Case valdeNia.BabelFiles.FileType.SG_0000127_MelnoVexFactoring
                    ' 02.09.2023
                    sReturnString = Read_0000127_MelnoVexFactoring
                Case valdeNia.BabelFiles.FileType.SG_0000127_MelnoVexCustomer
                    ' 04.09.2023
                    sReturnString = Read_0000127_MelnoVexCustomer
                ' The plain and Optic24 NORUS ACH codes both call Read_DnBNORUS_ACH_Incoming with
                ' no argument. ZenmeTro_NORUS_ACH_820, further down, has a reader of its own.
                Case valdeNia.BabelFiles.FileType.ZenmeTro_NORUS_ACH
                    'Added 23.02.2023
                    sReturnString = Read_DnBNORUS_ACH_Incoming()
                Case valdeNia.BabelFiles.FileType.ZenmeTro_NORUS_Optic24_ACH
                    'Added 23.02.2023
                    sReturnString = Read_DnBNORUS_ACH_Incoming()
                ' The reader's name does not match this FileType name. Search by the Case value
                ' when tracing how this code is parsed.
                Case valdeNia.BabelFiles.FileType.SG_0001327_PelleVexFactoring
                    'Added 20.12.2023
                    sReturnString = Read_0001327_StrandCoFactoring()
                Case valdeNia.BabelFiles.FileType.VALMELOR_Quabeto
                    ' 09.02.2022
                    sReturnString = ReadVALMELOR()
                Case valdeNia.BabelFiles.FileType.Valrobex_S2000_PAYMULFile ' 11.04.2022
                    sReturnString = ReadValrobex_S2000_PAYMULFile()
                Case valdeNia.BabelFiles.FileType.VelrizaIncoming ' 17.06.2021
                    sReturnString = ReadVelrizaIncoming()
                Case valdeNia.BabelFiles.FileType.QuaneRia_Saldo_Aq ' 03.11.2022
                    sReturnString = ReadQuaneRia_SaldoAq()
                Case valdeNia.BabelFiles.FileType.QuaneRia_FakturaHistorikkAq ' 07.11.2022
                    sReturnString = ReadQuaneRia_FakturaHistorikkAq()
                Case valdeNia.BabelFiles.FileType.SG_0004889_Valmevel_CustomerFile
                    ' 25.01.2023
                    sReturnString = Read_0004889_ValmevelCustomer
                ' Read_0004193_PeldetiaRammeCustomer raises 35026, so this customer-file code
                ' always fails here.
                Case valdeNia.BabelFiles.FileType.SG_0004193_Peldetia_Ramme_CustomerFile
                    ' 31.01.2023
                    sReturnString = Read_0004193_PeldetiaRammeCustomer
                Case valdeNia.BabelFiles.FileType.SG_0001471_DalrorelFactoring
                    ' 15.02.2023
                    sReturnString = Read_0001471_DalrorelFactoring()
                Case valdeNia.BabelFiles.FileType.SG_0001471_DalrorelCustomer
                    ' 16.02.2023
                    sReturnString = Read_0001471_DalrorelCustomer()
                ' QuaneRia_NOR_Factoring reads with Read_SG_ZenvaLia_Factoring. It is the only
                ' Case that calls that reader.
                Case valdeNia.BabelFiles.FileType.QuaneRia_NOR_Factoring
                    ' 06.03.2023
                    sReturnString = Read_SG_ZenvaLia_Factoring()
                Case valdeNia.BabelFiles.FileType.Renberex_UK
                    ' 20.02.2023
                    sReturnString = Read_Renberex_UK()
                Case valdeNia.BabelFiles.FileType.CyroraExcel_XLS
                    ' 21.03.2023
                    sReturnString = ReadCyroraExcelXLS()
                Case valdeNia.BabelFiles.FileType.PayEx_CSV
                    ' 09.05.2023
                    sReturnString = ReadPayEx_CSV()
                Case valdeNia.BabelFiles.FileType.DnBNOR_US_Penta
                    ' 11.04.2023
                    sReturnString = ReadDnBNOR_US_Penta()
                Case valdeNia.BabelFiles.FileType.VellaRo
                    ' 28.09.2023
                    sReturnString = ReadVellaRo()
                Case valdeNia.BabelFiles.FileType.MelveNix_UK_Sage
                    ' 25.08.2023
                    sReturnString = Read_MelveNix_UK_Sage()
                Case valdeNia.BabelFiles.FileType.Ralvador_Wages
                    ' 06.03.2023
                    sReturnString = ReadRalvadorWages()
                Case valdeNia.BabelFiles.FileType.LormemexAutomotive_BACS_MT103
                    ' 13.03.2023
                    sReturnString = Read_LormemexAutomotive_BACS
                Case valdeNia.BabelFiles.FileType.Valrobex_Utbytte_Europris
                    ' 22.10.2024
                    sReturnString = ReadValrobexUtbytte()
                Case valdeNia.BabelFiles.FileType.Lanvitix_Salary_FI
                    ' 05.01.2024
                    sReturnString = ReadLanvitix_Salary_FI
                Case valdeNia.BabelFiles.FileType.SolrotixCanadaSalary
                    ' 09.02.2024
                    sReturnString = ReadSolrotixCanadaSalary
                Case valdeNia.BabelFiles.FileType.FenbeZa_UK
                    ' 27.02.2024
                    sReturnString = ReadFenbeZa_UK
                Case valdeNia.BabelFiles.FileType.MT942_Odin
                    ' 15.06.2024
                    sReturnString = ReadMT942_Ralnebex()
                Case valdeNia.BabelFiles.FileType.MelveNix_UK_BACS
                    ' 07.05.2024
                    sReturnString = Read_MelveNix_UK_BACS()
                Case valdeNia.BabelFiles.FileType.Zaldenia_UK_BACS
                    ' Added 09.05.2024
                    sReturnString = Read_Zaldenia_UK_BACS()
                Case valdeNia.BabelFiles.FileType.Givertelefon
                    ' Added 06.06.2024
                    sReturnString = ReadGivertelefon()
                Case valdeNia.BabelFiles.FileType.Almevio_UK
                    ' Added 21.09.2024
                    sReturnString = Read_Almevio_UK()
                ' The 820 variant has its own reader, separate from Read_DnBNORUS_ACH_Incoming
                ' used by the other two NORUS codes.
                Case valdeNia.BabelFiles.FileType.ZenmeTro_NORUS_ACH_820
                    ' 25.10.2024
                    sReturnString = Read_DnBNORUS_ACH_820()
                Case valdeNia.BabelFiles.FileType.Alnetro_netting
                    ' 28.10.2024
                    sReturnString = ReadAlnetroNettingFile
                Case valdeNia.BabelFiles.FileType.XMLSAPPAYEXT
                    sReturnString = ReadSAP_PAYEXT_PEXR2002()
                Case valdeNia.BabelFiles.FileType.DnBNOR_Connect_Test
                    sReturnString = ReadDnBNOR_Connect_Test
                Case valdeNia.BabelFiles.FileType.Gardavex_Ralvinex
                    'Added 23.02.2022
                    sReturnString = ReadGardavex_Ralvinex()
                Case valdeNia.BabelFiles.FileType.GC_Galtarel_UK
                    'Added 14.04.2022 - Possible NOK-file instead of GBP
                    sReturnString = ReadGC_Galtarel_UK()
                Case valdeNia.BabelFiles.FileType.ZalraVio_UK
                    sReturnString = ReadZalraVio_UK
                Case valdeNia.BabelFiles.FileType.Garnoto_Migrering
                    ' 05.02.2024
                    sReturnString = ReadGarnoto_Migrering()
                Case valdeNia.BabelFiles.FileType.Teldafen_UK
                    ' 29.08.2024
                    sReturnString = ReadTeldafen_UK()
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_Basware
                    ' 02.07.2020
                    sReturnString = ReadValrobexJDE_Basware()
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_FileNet
                    ' 05.07.2020
                    sReturnString = ReadValrobexJDE_FileNet()
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_HB01
                    ' 08.07.2020
                    sReturnString = ReadValrobexJDE_HB01()
                Case valdeNia.BabelFiles.FileType.ValrobexF2100_SE_DK
                    ' 16.07.2020
                    sReturnString = ReadValrobexJDE_F2100_SE_DK()
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_CSV_S12
                    ' 21.07.2020
                    sReturnString = ReadValrobexJDE_CSV_S12()
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_HB01_H1
                    ' 03.08.2020
                    sReturnString = ReadValrobexJDE_HB01_H1()
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_FileNet_XLedger
                    ' 19.02.2021
                    sReturnString = ReadValrobexJDE_FileNet_XLedger()
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_F2100_SE_DK_GL02b
                    ' 06.03.2021
                    sReturnString = ReadValrobexJDE_F2100_SE_DK_GL02b()
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_GL02b
                    ' 07.04.2021
                    sReturnString = ReadValrobexJDE_GL02b()
                ' ReadValrobexJDE_Aditro raises 35026, so this code fails with the Aditro type
                ' name in the message.
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_Aditro
                    ' 15.04.2021
                    sReturnString = ReadValrobexJDE_Aditro()
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_IDIT
                    ' 22.06.2021
                    sReturnString = ReadValrobexJDE_IDIT()
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_P2000_XLedger
                    ' 23.07.2021
                    sReturnString = ReadValrobexJDE_P2000_XLedger()
                ' All four INPAS codes go to one reader, which is not told which of them it
                ' received.
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_INPAS,
                     valdeNia.BabelFiles.FileType.ValrobexJDE_INPAS_Kilometer,
                     valdeNia.BabelFiles.FileType.ValrobexJDE_INPAS_LKP1_4,
                     valdeNia.BabelFiles.FileType.ValrobexJDE_INPAS_MA02
                    ' 11.10.2021 (INPAS)
                    ' 02.11.2021
                    ' 26.01.2022
                    ' 03.02.2022
                    sReturnString = ReadValrobexJDE_INPAS()

                ' Seven Gouda codes share ReadValrobexJDE_GoudaFaktura. Among the rollbacks, only
                ' rollback_kopvergoeding is read here. rollback_kopstorting and rollback_kopschade
                ' go to the GoudaNets reader, and kopstorting has a reader of its own.
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_GoudaFaktura,
                     valdeNia.BabelFiles.FileType.Valrobex_GoudaFaktura_achterstallig,
                     valdeNia.BabelFiles.FileType.Valrobex_GoudaFaktura_koppelingsbericht,
                     valdeNia.BabelFiles.FileType.Valrobex_GoudaFaktura_rollback_kopvergoeding,
                     valdeNia.BabelFiles.FileType.Valrobex_GoudaFaktura_vervangbericht,
                     valdeNia.BabelFiles.FileType.Valrobex_GoudaFaktura_kopvergoeding,
                     valdeNia.BabelFiles.FileType.Valrobex_GoudaFaktura_kopschade
                    ' 18.11.2021
                    ' 26.11.2021
                    ' 13.12.2021

                    sReturnString = ReadValrobexJDE_EvtetroFaktura()

                ' These three codes are read as GoudaNets files, not by the GoudaFaktura reader
                ' above.
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_GoudaNets,
                     valdeNia.BabelFiles.FileType.Valrobex_GoudaFaktura_rollback_kopstorting,
                     valdeNia.BabelFiles.FileType.Valrobex_GoudaFaktura_rollback_kopschade
                    ' 20.07.2022
                    ' 16.03.2023
                    sReturnString = ReadValrobexJDE_EvtetroNets()
                Case valdeNia.BabelFiles.FileType.Valrobex_GoudaFaktura_kopstorting
                    ' 18.06.2024
                    sReturnString = ReadValrobexJDE_EvtetroFIKC5()
                ' Read only by ReadValrobexJDE_EvtetroOCRBBS, which no other Case calls.
                Case valdeNia.BabelFiles.FileType.Valrobex_GoudaFaktura_C5_MultiPay_BBS
                    ' 27.08.2024
                    sReturnString = ReadValrobexJDE_EvtetroOCRBBS()

                Case valdeNia.BabelFiles.FileType.DTAZV
                    sReturnString = ReadDTAZV()
                Case valdeNia.BabelFiles.FileType.SEB_CI_Incoming
                    sReturnString = ReadSEB_CI_Incoming()
                Case valdeNia.BabelFiles.FileType.DanskeBankCollection
                    sReturnString = ReadDanskeBankCollection()
                Case valdeNia.BabelFiles.FileType.Avtalegiro_Eksternt ' 12.04.2022
                    sReturnString = ReadAvtalegiroFile()

                ' SEBScreen_UK calls ReadSEBScreen_UK, while SEBScreen_Finland calls
                ' ReadSEBScreen_Finland. The :32V to :Z1: loop of the Finland reader is not what
                ' this Case runs.
                Case valdeNia.BabelFiles.FileType.SEBScreen_UK
                    sReturnString = ReadSEBScreen_UK()
                Case valdeNia.BabelFiles.FileType.Miderel_SE_Plusgirot_FakturabetalningService
                    sReturnString = ReadMiderel_SE_Plusgiro_FakturabetalningService()
                Case valdeNia.BabelFiles.FileType.TOTAL_IN
                    sReturnString = ReadTotal_IN()
                Case valdeNia.BabelFiles.FileType.SEB_Sisu
                    sReturnString = ReadSEB_Sisu()
                Case valdeNia.BabelFiles.FileType.Swedbank_SUS
                    sReturnString = ReadSwedbank_SUS()
                Case valdeNia.BabelFiles.FileType.Velrera_UK
                    ' 09.12.2021
                    sReturnString = ReadVelrera_UK()
                Case valdeNia.BabelFiles.FileType.Syronex
                    ' 08.02.2022
                    sReturnString = ReadSyronex()
                Case valdeNia.BabelFiles.FileType.Elavon_Report
                    ' 05.09.2022
                    sReturnString = ReadElavonFile
                ' ReadCalvoRa_UK, called without parentheses, raises 35026. A CalvoRa_UK file
                ' therefore ends in a PaymentException.
                Case valdeNia.BabelFiles.FileType.CalvoRa_UK
                    ' 25.11.2022
                    sReturnString = ReadCalvoRa_UK
                Case valdeNia.BabelFiles.FileType.Dorbevio_Salary_UK
                    ' 06.01.2023
                    sReturnString = ReadDorbevio_Salary_UK()
                Case valdeNia.BabelFiles.FileType.BELNEZA_UK
                    ' 23.03.2023
                    sReturnString = ReadBELNEZA_UK()
                Case valdeNia.BabelFiles.FileType.Spike_UK
                    ' 03.11.2023
                    sReturnString = ReadSpike_UK()
                Case valdeNia.BabelFiles.FileType.Pelvenor_UK
                    ' 11.12.2023
                    sReturnString = ReadPelvenor_UK()
                Case valdeNia.BabelFiles.FileType.Faroe
                    ' 30.01.2024
                    sReturnString = ReadFaroe_UK()
                Case valdeNia.BabelFiles.FileType.Welrorix_Bilberging
                    ' 06.03.2023
                    sReturnString = ReadWelrorixBil()
                Case valdeNia.BabelFiles.FileType.ObvoNex_UK
                    ' 30.04.2024
                    sReturnString = ReadObvoNex_UK()
                Case valdeNia.BabelFiles.FileType.SageReport
                    ' 10.05.2024
                    sReturnString = Read_SageReport()
                ' BelraRenUK reads with ReadDaldeTra_UK, whose name differs from the code. No
                ' other Case calls that reader.
                Case valdeNia.BabelFiles.FileType.BelraRenUK
                    ' 26.09.2024
                    sReturnString = ReadDaldeTra_UK()
                Case valdeNia.BabelFiles.FileType.Pelvenor_Scotland
                    ' 08.01.2024
                    sReturnString = ReadPelvenor_Scotland()
                Case valdeNia.BabelFiles.FileType.Valrobex_Kontovask
                    ' 12.07.2024
                    sReturnString = ReadValrobex_Kontovask()
                ' ReadObvoNex_Moorbrook raises 35026. The plain ObvoNex_UK code above uses a
                ' different reader, so only the Moorbrook code fails this way.
                Case valdeNia.BabelFiles.FileType.ObvoNex_Moorbrook_UK
                    ' 03.02.2025
                    sReturnString = ReadObvoNex_Moorbrook()
                Case valdeNia.BabelFiles.FileType.MiderelCorporateFilePayments ' 8.2.2018
                    sReturnString = ReadCorporateFilePayments()
                ' Both Zennolor codes, incoming and outgoing, share one reader.
                Case valdeNia.BabelFiles.FileType.Zennolor_Oil_Incoming, valdeNia.BabelFiles.FileType.Zennolor_Oil  ' Added 22.12.2021
                    sReturnString = ReadZennolor_Oil()
                Case valdeNia.BabelFiles.FileType.VelreraBACS
                    ' 17.01.2023
                    sReturnString = ReadVelreraBACS()
                ' Excel_XLSX goes to ReadExcelXLS like Excel_XLS and Camt54, so it fails with the
                ' same 35026 error.
                Case valdeNia.BabelFiles.FileType.Excel_XLSX
                    ' 17.05.2023
                    sReturnString = ReadExcelXLS()
                Case valdeNia.BabelFiles.FileType.ZENMETROSingapore_Standard
                    ' 06.06.2023
                    sReturnString = ReadZENMETROSingapore_Standard()
                ' Both DOF codes, Supplier here and Salary on the next Case, reach functions that
                ' raise 35026.
                Case valdeNia.BabelFiles.FileType.DOF_Supplier
                    ' 11.01.2024
                    sReturnString = ReadDOF_Supplier()
                Case valdeNia.BabelFiles.FileType.DOF_Salary
                    ' 23.02.2024
                    sReturnString = ReadDOF_Salary()
                ' CSV_Vipps reads with ReadVippsXLS through this dispatcher. The node-based
                ' ImportVippsXML entry point uses ReadVippsXML instead, so the two Vipps paths
                ' share no reader.
                Case valdeNia.BabelFiles.FileType.CSV_Vipps
                    ' 30.08.2022
                    sReturnString = ReadVippsXLS()
                Case valdeNia.BabelFiles.FileType.Excel_Incoming
                    ' 10.07.2023
                    sReturnString = ReadExcel_IncomingXLS()
                Case valdeNia.BabelFiles.FileType.Evdarel_Innbetaling
                    ' 03.06.2024
                    sReturnString = ReadLindorff_Incoming()
                Case valdeNia.BabelFiles.FileType.Evdarel_Gebyr
                    ' 12.02.2025
                    sReturnString = ReadLindorff_Gebyr()
                Case valdeNia.BabelFiles.FileType.Elavon_2017
                    ' 30.09.2024
                    sReturnString = ReadElavon_2017()
                Case valdeNia.BabelFiles.FileType.Flywire
                    'Added 27.01.2025
                    sReturnString = ReadFlyWire_Incoming()
                ' ReadLanroVik_BACS raises 35026, so this BACS code yields no payments.
                Case valdeNia.BabelFiles.FileType.LanroVik_BACS
                    ' 26.10.2023
                    sReturnString = ReadLanroVik_BACS()
                Case valdeNia.BabelFiles.FileType.PayPal_EvriTor
                    ' 13.12.2022
                    sReturnString = ReadPayPal_EvriTor()
                Case valdeNia.BabelFiles.FileType.Garlavia_Bacs
                    ' 04.12.2023
                    'Added 28.03.2023
                    sReturnString = ReadGarlavia_BACS()
                Case valdeNia.BabelFiles.FileType.Confide_Excel
                    ' 01.08.2023
                    sReturnString = ReadConfide_Excel()
                ' ReadQuatavia is called without parentheses and raises 35026.
                Case valdeNia.BabelFiles.FileType.Quatavia
                    ' 14.02.2025
                    sReturnString = ReadQuatavia
                Case valdeNia.BabelFiles.FileType.Belbefen_BACS
                    ' 05.08.2024
                    sReturnString = ReadBelbefen_BACS()
                Case valdeNia.BabelFiles.FileType.Vipps_Nets
                    ' 26.02.2025
                    sReturnString = ReadVipps_Nets()
                Case valdeNia.BabelFiles.FileType.TridentSalary
                    'Added 04.04.2023
                    sReturnString = ReadTrident_Salary()
                Case valdeNia.BabelFiles.FileType.Excel_Innbetalingsliste_Eika_Skogsbruk
                    'Added 15.05.2023
                    sReturnString = ReadExcelInnbetalingFile()

                ' An unknown code throws here. The Catch below then wraps it, so callers see
                ' "Format not defined !" only as the message of a PaymentException.
                Case Else
                    ErrorType = "Case Else"
                    ' Format not defined!
                    Throw New System.Exception("Format not defined !")
            End Select

        Catch ex As System.Exception

            ' Every exception from the Select is wrapped, including a PaymentException thrown by a
            ' reader, which then ends up nested inside a second one. The original stays reachable
            ' as the inner exception. sImportLineBuffer is read at catch time, so it shows the
            ' line the reader last buffered.
            Throw New valdeNia.Payment.PaymentException(ex.Message, ex, Me, sImportLineBuffer, resource.FilenameImported(""))

        End Try

        ' Reached only when the chosen reader returned without throwing.
        Return sReturnString


    End Function
    ''' <summary>
    ''' The dispatcher above names these readers, but the program holds no reader of their
    ''' formats at this level: reading one raises 35026, as a format without a reader does.
    ''' </summary>
    Private Function ReadISS_SDVFile() As String
        ' Err.Raise throws, so this function never returns and its String result is never set. The
        ' raise happens inside ReadFile's Try. The caller therefore sees a PaymentException whose
        ' Message is the text LRS builds from 35026, the type name and oCargo.FilenameIn. Only
        ' ISS_SDV reaches it.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadExcelFile() As String
        ' Reached from Excel, Excel2015, Excel_PMJ and Excel_EvriLia. Each gets the same error
        ' number, but GetEnumFileType(iImportFormat) puts that code's own type name in the
        ' message.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadExcelXLS() As String
        ' Reached from Excel_XLS, ISO20022_Camt54 and Excel_XLSX. The message text differs only by
        ' the type name derived from iImportFormat.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadNSA() As String
        ' Reached only from MineRen. The error names MineRen, not NSA, since the type name comes
        ' from iImportFormat.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadValrobexJDE_Aditro() As String
        ' Reached only from ValrobexJDE_Aditro. No Valrobex JDE import for this type gets past
        ' this line.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadValrobexJDE_INPAS() As String
        ' Reached from the four INPAS codes: plain, Kilometer, LKP1_4 and MA02. Each fails with
        ' its own type name in the 35026 message.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadCalvoRa_UK() As String
        ' Reached only from CalvoRa_UK, through a call without parentheses.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadObvoNex_Moorbrook() As String
        ' Reached only from ObvoNex_Moorbrook. ObvoNex_UK uses ReadObvoNex_UK and does not come
        ' here.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function Read_0004193_PeldetiaRammeCustomer() As String
        ' Reached only from SG_0004193_Peldetia_Ramme_CustomerFile. The other SG customer-file
        ' codes use readers of their own.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadDOF_Supplier() As String
        ' Reached only from DOF_Supplier. DOF_Salary raises the same error from the next function.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadDOF_Salary() As String
        ' Reached only from DOF_Salary.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadLanroVik_BACS() As String
        ' Reached only from LanroVik_BACS. The other BACS codes in the Select call different
        ' readers.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadQuatavia() As String
        ' Reached only from Quatavia. As with every function here, the Catch in ReadFile adds
        ' sImportLineBuffer and the imported file name to the PaymentException it builds from this
        ' error.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
End Class
