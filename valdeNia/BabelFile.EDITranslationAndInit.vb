' Translates an EDI import file into XML and holds default state for a BabelFile. TranslateEDIFile
' hands the file's settings (input filename, import format, bank, CONTRL message options, special
' code and index) to a CEdi2Xml converter. It initialises and runs the converter, then keeps the
' resulting XML document and the PROPERTIES node of the converter's mapping file for later XPath
' lookups. The constructor calls Class_Initialize_Renamed, which resets the fields to empty, zero
' or "unknown" defaults, including the default CONTRL file path. Class_Terminate_Renamed releases
' the profile and batch references.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text

Partial Public Class BabelFile
    Private bRejected As Boolean = False
    Private bVisma_BatchBooking As Boolean = False


    ''' <summary>
    ''' Returns True only when both InitImport and Convert succeed; on success eBank, oXMLDoc,
    ''' oEDIMapping and oAppAdmImport are left set for the caller.
    ''' </summary>
    Private Function TranslateEDIFile() As Boolean

        oEDI2XML = New CEdi2Xml

        Dim bOK As Boolean                'New 09.10.2017 - V3.1.0.3
        Dim bPreviousTranslation As Boolean
        bPreviousTranslation = False

        oEDI2XML.ImportFilename = sFilenameIn
        oEDI2XML.Country = "NO"
        oEDI2XML.Format_Renamed = GetEnumFileType(iImportFormat)
        oEDI2XML.CreateCONTRLMessage = bEDI_CreateCONTRLMessage
        ' A "#" in the CONTRL filename is replaced by this file's index, so each BabelFile gets
        ' its own file, e.g. "CONTRL#.DAT" with nIndex 3 becomes "CONTRL3.DAT"; Trim removes the
        ' leading space Str adds to positive numbers.
        If InStr(1, sEDI_FilenameCONTRLMessage, "#") > 0 Then
            oEDI2XML.FilenameCONTRL = Replace(sEDI_FilenameCONTRLMessage, "#", Trim(Str(nIndex)))
        Else
            oEDI2XML.FilenameCONTRL = sEDI_FilenameCONTRLMessage
        End If
        oEDI2XML.Special = sSpecial
        oEDI2XML.BankByCode = eBank
        oEDI2XML.BabelFile_ID = CInt(nIndex)

        If Not oEDI2XML.InitImport Then
            TranslateEDIFile = False
        Else

            oAppAdmImport = New CAppAdmImport
            oAppAdmImport = oEDI2XML.AppAdmImport

            bOK = oEDI2XML.Convert
            If bOK Then
                bPreviousTranslation = True
                ' The bank is read back from the converter after Convert, replacing the value
                ' passed in before the conversion.
                eBank = oEDI2XML.BankByCode
                oXMLDoc = oEDI2XML.XMLDoc
                oEDIMappingDocument = New MSXML2.DOMDocument40Class
                ' Both documents use XPath as their selection language so queries such as
                ' "//PROPERTIES" are evaluated as XPath.
                oEDIMappingDocument.setProperty("SelectionLanguage", "XPath")
                oXMLDoc.setProperty("SelectionLanguage", "XPath")
            Else
                bPreviousTranslation = False
            End If
            If bPreviousTranslation Then
                oEDIMappingDocument.load(oEDI2XML.MappingFilevbBabel)

                ' Only the first PROPERTIES element found anywhere in the mapping document is
                ' kept.
                oEDIMapping = oEDIMappingDocument.selectSingleNode("//PROPERTIES")

                oEDI2XML = Nothing
            End If
            TranslateEDIFile = bPreviousTranslation

        End If

    End Function
    Private Sub Class_Initialize_Renamed()
        oProfile = Nothing
        oFile = Nothing
        oBatches = Nothing
        oCargo = New Cargo
        sFile_ID = ""
        sIDENT_Sender = ""
        sIDENT_Receiver = ""
        nMON_TransferredAmount = 0
        bAmountSetTransferred = False
        nMON_InvoiceAmount = 0
        bAmountSetInvoice = False
        nNo_Of_Transactions = 0
        nNo_Of_Records = 0
        dDATE_Production = DateSerial("1990", "01", "01")
        bProfileInUse = True
        iImportFormat = BabelFiles.FileType.Unknown
        iFileSetup_ID = -1
        eREPORT_Print = BabelFiles.PrintType.NoPrint
        eREPORT_Screen = BabelFiles.PrintType.NoPrint
        bFileFromBank = False
        sERPSystem = ""
        eBank = BabelFiles.Bank.No_Bank_Specified
        bEDI_Format = False
        bEDI_CreateCONTRLMessage = False
        ' This default path contains no "#", so TranslateEDIFile uses it unchanged unless another
        ' name is set.
        sEDI_FilenameCONTRLMessage = My.Application.Info.DirectoryPath & "\CONTRL.DAT"
        bERR_UseErrorObject = True
        lERR_Number = 0
        sERR_Message = ""
        sEDI_MessageNo = ""
        sStatusCode = ""
        lDBBabelFileIndex = 0
        sClientNo = ""
        sSpecial = ""
        bSortDescending1 = False
        bSortDescending2 = False
        bSortDescending3 = False
        bSortDescending4 = False
        bSortDescending5 = False
        bSortDescending6 = False
        sSortCriteria1 = ""
        sSortCriteria2 = ""
        sSortCriteria3 = ""
        sSortCriteria4 = ""
        sSortCriteria5 = ""
        sSortCriteria6 = ""
        sUNBSegmentet = ""
        sUNHSegmentet = ""
        sVisma_FrmNo = Nothing
        sVisma_DatabaseName = Nothing
        sVisma_BPartNo = Nothing
        sVisma_OurPmtAcc = Nothing
        sVisma_ActivePayment = Nothing
        sVisma_TypeOfPayment = Nothing
        sVisma_FrmName = Nothing
        sVisma_ProfileGroupName = Nothing
        sVisma_SystemDatabase = Nothing
        sVisma_User = Nothing
        sVisma_ISO20022InitgNm = Nothing
        bVisma_BatchBooking = False
        iExportFormat = BabelFiles.FileType.Unknown
        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Unknown
        bUseReturnFiles = True
    End Sub
    Public Sub New()
        MyBase.New()

        Class_Initialize_Renamed()

    End Sub
    ''' <summary>
    ''' Only the profile and batch references are cleared; all other fields keep their values.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        oProfile = Nothing
        oBatches = Nothing

    End Sub

End Class
