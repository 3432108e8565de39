' Produces posting output for an ERP import: a quoted, separator-joined general-ledger line, and
' an ABWTransaction XML document built piece by piece through a shared XmlWriter. It also holds
' two drivers that each run a whole-file export. The XML writers take the namespace strings that
' Evdemex_SetNamespaces fills in, and they must be called in document order. The start routine
' leaves the ABWTransaction root open, the voucher routine leaves Voucher open, and the
' transaction routine closes GLAnalysis but leaves Transaction open, so an ApArInfo written next
' lands inside Transaction and the caller has to close the open elements itself. Payment dates are
' read as eight-character YYYYMMDD strings by fixed character positions, and Option Compare Text
' makes string = and <> comparisons here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml
Imports valdeNia.Payment
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Partial Module WriteSpecificERP

    ''' <summary>
    ''' Builds one record in which fields 4 to 14 are each wrapped in double quotes and ended with a
    ''' literal semicolon, except field 14. The sign of nAmount only decides which column receives
    ''' sAccount, and the amount itself is always written unsigned.
    ''' </summary>
    Private Function WriteVisma_Business_SOLVETROAsia_GLRecord(ByRef oPayment As Payment, ByRef nAmount As Double, ByRef sAccount As String, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByRef sValuta As String) As String

        Dim sLine As String

        sLine = ""
        ' Str puts a leading space before a non-negative number, so Trim is needed; a voucher
        ' number of 1234 becomes "1234" inside the quotes.
        sLine = sLine & """" & Trim(Str(nVoucherNo)) & """;" '4 Voucherno, løpenummer


        ' Both date columns carry the same payment date, parsed by StringToDate and formatted as
        ' eight digits YYYYMMDD.
        sLine = sLine & """" & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """;" '5 Dato
        sLine = sLine & """" & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """;" '6 Dato
        sLine = sLine & """" & sVoucherType & """;" '7 Voucher type i ERP

        sLine = sLine & """SOLVETRO Asia"";" '8 Tekst
        ' Negative amounts put sAccount in the Konto column and leave Motkonto empty, while zero
        ' and positive amounts do the reverse. For -125.456 the account goes to column 9 and field
        ' 11 gets 125.456 after Abs, rounded to 125.46, passed with "." as the separator argument.
        If nAmount < 0 Then
            sLine = sLine & """" & sAccount & """;" '9 Konto
            sLine = sLine & """"";" '10 Motkonto
        Else
            sLine = sLine & """"";" '9 Konto
            sLine = sLine & """" & sAccount & """;" '10 Motkonto
        End If
        sLine = sLine & """" & ConvertFromAmountToString(Math.Round(System.Math.Abs(nAmount), 2), "", ".") & """;" '11
        sLine = sLine & """"";" '12
        sLine = sLine & """"";" '13
        sLine = sLine & """" & sValuta & """" '14 Valuta

        ' The trailing fields are joined with the module-level sSeparator rather than the literal
        ' semicolons used above: two empty quoted fields, then a quoted 47.
        sLine = sLine & sSeparator & """""" & sSeparator & """"""
        sLine = sLine & sSeparator & """47"""
        WriteVisma_Business_SOLVETROAsia_GLRecord = sLine

    End Function

    ''' <summary>
    ''' Fills the five ByRef strings with fixed namespace URIs for the caller to pass to the writers
    ''' below. apiNS and defaultNS get the same transaction-schema URI, xsiNS and xsi both get the
    ''' XML Schema instance URI, and the result is always True.
    ''' </summary>
    Public Function Evdemex_SetNamespaces(ByRef apiNS As String, ByRef agrlibNS As String, ByRef xsiNS As String, ByRef xsi As String, ByRef defaultNS As String) As Boolean
        apiNS = "http://services.agresso.com/schema/ABWTransaction/2005/05/13"
        agrlibNS = "http://services.agresso.com/schema/ABWSchemaLib/2005/05/13"
        xsiNS = "http://www.w3.org/2001/XMLSchema-instance"
        xsi = "http://www.w3.org/2001/XMLSchema-instance"
        defaultNS = "http://services.agresso.com/schema/ABWTransaction/2005/05/13"

        Return True
    End Function
    ''' <summary>
    ''' Writes the XML declaration and opens the ABWTransaction root in defaultNS, declaring the
    ''' agrlib and xsi prefixes as xmlns attributes and adding xsi:schemaLocation. It then writes a
    ''' closed Interface element with the text BB, and leaves the root open for later writers to
    ''' nest inside.
    ''' </summary>
    Public Function WriteAgresso_Evdemex_StartDocument(ByRef writer As System.Xml.XmlWriter, ByRef defaultNS As String, ByRef agrlibNS As String, ByRef xsiNS As String, ByRef xsi As String) As Boolean

        writer.WriteStartDocument()

        writer.WriteStartElement("ABWTransaction", defaultNS)
        writer.WriteAttributeString("xmlns", "agrlib", Nothing, agrlibNS)
        writer.WriteAttributeString("xmlns", "xsi", Nothing, xsiNS)
        writer.WriteAttributeString("xsi", "schemaLocation", xsi, "http://services.agresso.com/schema/ABWTransaction/2005/05/13 http://services.agresso.com/schema/ABWTransaction/2005/05/13/ABWTransaction.xsd")

        writer.WriteStartElement("Interface", defaultNS)
        writer.WriteString("BB")
        writer.WriteEndElement()

        Return True

    End Function
    Public Function WriteAgresso_Evdemex_BatchID(ByRef writer As System.Xml.XmlWriter, ByRef agrlibNS As String, ByRef prefix As String, ByRef oBabel As BabelFile) As Boolean

        ' BatchId goes in the library namespace under the caller's prefix, and its text is
        ' whatever CreateMessageReference returns for this BabelFile with 0 as the second
        ' argument.
        writer.WriteStartElement(prefix, "BatchId", agrlibNS)
        writer.WriteString(bb_utils.CreateMessageReference(oBabel, 0))
        writer.WriteEndElement()

        Return True

    End Function
    ''' <summary>
    ''' Writes VoucherNo, VoucherType, CompanyCode, Period and VoucherDate inside a Voucher element,
    ''' and leaves Voucher open for the transactions that follow.
    ''' </summary>
    Public Function WriteAgresso_Evdemex_Voucher(ByRef writer As System.Xml.XmlWriter, ByRef defaultNS As String, ByRef agrlibNS As String, ByRef prefix As String, ByRef oPayment As Payment, ByRef sVoucherType As String, ByRef sCompanyCode As String) As Boolean

        writer.WriteStartElement("Voucher", defaultNS)
        writer.WriteStartElement("VoucherNo", defaultNS)
        writer.WriteString(oPayment.VoucherNo)
        writer.WriteEndElement()

        writer.WriteStartElement(prefix, "VoucherType", agrlibNS)
        writer.WriteString(sVoucherType)
        writer.WriteEndElement()

        writer.WriteStartElement(prefix, "CompanyCode", agrlibNS)
        writer.WriteString(sCompanyCode)
        writer.WriteEndElement()

        writer.WriteStartElement(prefix, "Period", agrlibNS)
        ' Period is the first six characters of DATE_Payment, and VoucherDate inserts dashes, so
        ' YYYYMMDD becomes YYYYMM and YYYY-MM-DD. A DATE_Payment shorter than eight characters
        ' makes Substring throw ArgumentOutOfRangeException.
        writer.WriteString(oPayment.DATE_Payment.Substring(0, 6))
        writer.WriteEndElement()

        writer.WriteStartElement("VoucherDate", defaultNS)
        writer.WriteString(oPayment.DATE_Payment.Substring(0, 4) & "-" & oPayment.DATE_Payment.Substring(4, 2) & "-" & oPayment.DATE_Payment.Substring(6, 2))
        writer.WriteEndElement()

        Return True
    End Function
    ''' <summary>
    ''' Writes one posting line with children in a fixed order: TransType, Description, ExternalRef,
    ''' Amounts, then GLAnalysis. Transaction itself stays open, so an ApArInfo written next becomes
    ''' its child.
    ''' </summary>
    Public Function WriteAgresso_Evdemex_Transaction(ByRef writer As System.Xml.XmlWriter, ByRef defaultNS As String, ByRef agrlibNS As String, ByRef prefix As String, ByRef sCurrency As String, ByVal sAccount As String, ByVal sDim1 As String, ByVal sDim2 As String, ByVal sDim3 As String, ByVal sDim4 As String, ByVal sDim7 As String, ByVal bARPosting As Boolean, ByVal sDescription As String, ByVal sExternalRef As String, ByVal sAmount As String) As Boolean
        writer.WriteStartElement("Transaction", defaultNS)

        writer.WriteStartElement(prefix, "TransType", agrlibNS)
        If bARPosting Then
            writer.WriteString("AR")
        Else
            writer.WriteString("GL")
        End If
        writer.WriteEndElement()

        writer.WriteStartElement(prefix, "Description", agrlibNS)
        writer.WriteString(sDescription)
        writer.WriteEndElement()

        writer.WriteStartElement("ExternalRef", defaultNS)
        ' An empty external reference is replaced by the literal NOREF, so ExternalRef always has
        ' text.
        If EmptyString(sExternalRef) Then
            writer.WriteString("NOREF")
        Else
            writer.WriteString(sExternalRef)
        End If
        writer.WriteEndElement()

        writer.WriteStartElement("Amounts", defaultNS)
        ' The same amount string goes to both Amount and CurrAmount exactly as given, sign
        ' included, and no currency conversion is done here.
        writer.WriteStartElement(prefix, "Amount", agrlibNS)
        writer.WriteString(sAmount)
        writer.WriteEndElement()

        writer.WriteStartElement(prefix, "CurrAmount", agrlibNS)
        writer.WriteString(sAmount)
        writer.WriteEndElement()
        writer.WriteEndElement()

        writer.WriteStartElement("GLAnalysis", defaultNS)
        'Account
        If Not EmptyString(xDelim(sAccount, "-", 1, "", "", "")) Then
            writer.WriteStartElement(prefix, "Account", agrlibNS)
            writer.WriteString(xDelim(sAccount, "-", 1, "", "", ""))
            writer.WriteEndElement()
        End If
        ' Each dimension is optional and is written only when non-empty; there are no Dim5 or Dim6
        ' parameters, so those elements never appear.
        If Not EmptyString(sDim1) Then
            writer.WriteStartElement("Dim1", defaultNS)
            writer.WriteString(sDim1)
            writer.WriteEndElement()
        End If

        If Not EmptyString(sDim2) Then
            writer.WriteStartElement("Dim2", defaultNS)
            writer.WriteString(sDim2)
            writer.WriteEndElement()
        End If

        If Not EmptyString(sDim3) Then
            writer.WriteStartElement("Dim3", defaultNS)
            writer.WriteString(sDim3)
            writer.WriteEndElement()
        End If

        If Not EmptyString(sDim4) Then
            writer.WriteStartElement("Dim4", defaultNS)
            writer.WriteString(sDim4)
            writer.WriteEndElement()
        End If

        If Not EmptyString(sDim7) Then
            writer.WriteStartElement("Dim7", defaultNS)
            writer.WriteString(sDim7)
            writer.WriteEndElement()
        End If

        ' Currency is always written, even when empty, as the last child of GLAnalysis.
        writer.WriteStartElement(prefix, "Currency", agrlibNS)
        writer.WriteString(sCurrency)
        writer.WriteEndElement()


        ' This closes GLAnalysis, not Transaction.
        writer.WriteEndElement()

        Return True
    End Function
    ''' <summary>
    ''' Writes the receivable details for one invoice of a payment, with the content chosen by
    ''' MATCH_MatchType. Invoice matches get the trimmed customer number and InvoiceNo, plus
    ''' VoucherRef, SundryInfo and, subject to the day check, SequenceRef when MATCH_ID differs from
    ''' Dim7. Customer matches get only the customer number, and any other type gets sNoMatchAccount
    ''' as ApArNo.
    ''' </summary>
    Public Function WriteAgresso_Evdemex_ApArInfo(ByRef writer As System.Xml.XmlWriter, ByRef defaultNS As String, ByRef agrlibNS As String, ByRef prefix As String, ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByVal sNoMatchAccount As String) As Boolean

        writer.WriteStartElement("ApArInfo", defaultNS)

        writer.WriteStartElement(prefix, "ApArType", agrlibNS)
        writer.WriteString("R")
        writer.WriteEndElement()

        writer.WriteStartElement(prefix, "ApArNo", agrlibNS)
        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
            writer.WriteString(oInvoice.CustomerNo.Trim)
        Else
            writer.WriteString(sNoMatchAccount)
        End If
        writer.WriteEndElement()

        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
            writer.WriteStartElement(prefix, "InvoiceNo", agrlibNS)
            writer.WriteString(oInvoice.InvoiceNo.Trim)
            writer.WriteEndElement()
        End If

        writer.WriteStartElement(prefix, "DueDate", agrlibNS)
        ' DueDate is the payment date, not an invoice date, reformatted from YYYYMMDD to
        ' YYYY-MM-DD in the same way as VoucherDate.
        writer.WriteString(oPayment.DATE_Payment.Substring(0, 4) & "-" & oPayment.DATE_Payment.Substring(4, 2) & "-" & oPayment.DATE_Payment.Substring(6, 2))
        writer.WriteEndElement()


        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
            ' A MATCH_ID equal to Dim7 suppresses VoucherRef, SequenceRef and SundryInfo, and
            ' under Option Compare Text this equality ignores case.
            If oInvoice.MATCH_ID <> oInvoice.Dim7 Then
                writer.WriteStartElement(prefix, "VoucherRef", agrlibNS)
                ' VoucherRef comes from xDelim with "-" and index 1, and SequenceRef below uses
                ' index 2 of the same MATCH_ID.
                writer.WriteString(xDelim(oInvoice.MATCH_ID, "-", 1, "", "", ""))
                writer.WriteEndElement()
            End If
        End If

        ' SequenceRef is left out only when the run falls on the one calendar day given by the
        ' literal; on any other day the inner conditions alone decide.
        If Date.Today <> StringToDate("20170330") Then
            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                If oInvoice.MATCH_ID <> oInvoice.Dim7 Then
                    writer.WriteStartElement(prefix, "SequenceRef", agrlibNS)
                    writer.WriteString(xDelim(oInvoice.MATCH_ID, "-", 2, "", "", ""))
                    writer.WriteEndElement()
                End If
            End If
        End If


        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
            If oInvoice.MATCH_ID <> oInvoice.Dim7 Then
                writer.WriteStartElement("SundryInfo", defaultNS)

                If Not EmptyString(oPayment.E_Name) Then
                    writer.WriteStartElement("ApArName", defaultNS)
                    writer.WriteString(oPayment.E_Name)
                    writer.WriteEndElement()
                End If

                ' Testing the concatenation lets the block run when either address line has text.
                ' When both are present, each is trimmed and they are joined with " - "; when only
                ' one is present, it is written untrimmed.
                If Not EmptyString(oPayment.E_Adr1 & oPayment.E_Adr2) Then
                    Dim sAddress As String = String.Empty
                    If Not EmptyString(oPayment.E_Adr1) Then
                        If Not EmptyString(oPayment.E_Adr2) Then
                            sAddress = oPayment.E_Adr1.Trim & " - " & oPayment.E_Adr2.Trim
                        Else
                            sAddress = oPayment.E_Adr1
                        End If
                    Else
                        sAddress = oPayment.E_Adr2
                    End If

                    writer.WriteStartElement(prefix, "Address", agrlibNS)
                    writer.WriteString(sAddress)
                    writer.WriteEndElement()
                End If
                If Not EmptyString(oPayment.E_Zip) Then
                    writer.WriteStartElement(prefix, "ZipCode", agrlibNS)
                    writer.WriteString(oPayment.E_Zip.Trim)
                    writer.WriteEndElement()
                End If
                If Not EmptyString(oPayment.E_City) Then
                    writer.WriteStartElement(prefix, "Place", agrlibNS)
                    writer.WriteString(oPayment.E_City.Trim)
                    writer.WriteEndElement()
                End If
                If Not EmptyString(oPayment.E_Account) Then

                    If Not (oPayment.E_Account.Trim.Length = 11 AndAlso oPayment.E_Account.Trim.Substring(4, 1) = "9" AndAlso oPayment.PayType <> "I") Then
                        writer.WriteStartElement(prefix, "BankAccount", agrlibNS)
                        writer.WriteString(oPayment.E_Account.Trim)
                        writer.WriteEndElement()
                    End If
                End If
                writer.WriteEndElement() ' SundryInfo
            End If
        End If
        ' Only ApArInfo is closed here, and the enclosing Transaction is left for the caller.
        writer.WriteEndElement() ' ApArInfo

    End Function
    ''' <summary>
    ''' Runs a complete export of oBabelFiles to sFILE_Name through BabelExport with the format
    ''' fixed to Garnoto_migrering, overwriting any existing file without warning. On success, it
    ''' copies the written file to the profile's backup path.
    ''' </summary>
    Public Function WriteEvdemex_File_TO_Fase2(ByVal oBabelFiles As BabelFiles, ByVal iVB_Format_ID As Integer, ByVal iVB_FilenameInNo As Integer, ByVal sVB_CompanyNo As String, ByVal sFILE_Name As String, ByVal bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByVal bSilent As Boolean, Optional ByVal sSpecial As String = "") As Boolean
        Dim oBabelExport As BabelExport
        Dim bRetValue As Boolean = False
        Dim oBabelFileHandling As valdeNia.BabelFileHandling = New valdeNia.BabelFileHandling

        oBabelExport = New BabelExport
        oBabelExport.BabelFiles = oBabelFiles
        oBabelExport.VB_Format_ID = iVB_Format_ID
        oBabelExport.ExportFormat = valdeNia.BabelFiles.FileType.Garnoto_migrering
        oBabelExport.VB_MultiFiles = False

        ' ReplaceDateTimeStamp is applied once to the trimmed name, and its result is used for
        ' both the export and the backup, so they refer to the same file.
        sFILE_Name = ReplaceDateTimeStamp(sFILE_Name.Trim, False)

        oBabelExport.FILE_Name = sFILE_Name
        oBabelExport.VB_I_Account = ""
        oBabelExport.VB_REF_Own = ""
        oBabelExport.FILE_OverWrite = True
        oBabelExport.FILE_WarningIfExists = False
        oBabelExport.VB_FilenameInNo = iVB_Format_ID
        oBabelExport.VB_ClientNo = ""
        oBabelExport.VB_CompanyNo = ""
        oBabelExport.VB_AdditionalID = ""
        oBabelExport.VB_AccountIDAdd = ""
        oBabelExport.VB_Branch = ""
        oBabelExport.Version = ""
        oBabelExport.Special = sSpecial
        oBabelExport.VB_PostAgainstObservationAccount = True

        oBabelExport.LoggingActivated = bLog
        oBabelExport.BabelLog = oBabelLog
        oBabelExport.Silent = bSilent

        ' A failed export returns False and, when logging is on, records an information event
        ' built from an LRS message with the export format name, followed by the file name on a
        ' new indented line.
        If oBabelExport.Export = False Then
            If bLog Then
                oBabelLog.Heading = "PelnoVik info: "

                oBabelLog.AddLogEvent(LRS(60303, bb_utils.GetEnumFileType(oBabelExport.ExportFormat), Nothing, Nothing) & vbCrLf & "-" & Space(17) & sFILE_Name, TraceEventType.Information)

            End If
            bRetValue = False
        Else
            ' The backup leaves the exported file in place, since DeleteOriginalFile is False, and
            ' the handler is released after CreateBackup.
            oBabelFileHandling = New valdeNia.BabelFileHandling
            oBabelFileHandling.BackupPath = oBabelFiles.VB_Profile.BackupPath
            oBabelFileHandling.SourceFile = sFILE_Name
            oBabelFileHandling.DeleteOriginalFile = False
            oBabelFileHandling.FilesetupID = 1
            oBabelFileHandling.InOut = "O"
            oBabelFileHandling.Client = Nothing
            oBabelFileHandling.TheFilenameHasACounter = False
            oBabelFileHandling.CreateBackup()
            oBabelFileHandling = Nothing

            bRetValue = True

        End If

        Return bRetValue

    End Function
    ''' <summary>
    ''' Builds a CREMUL D96A export through CEdi2Xml with country NO, bank ZenmeTro and the
    ''' EVDEMEX_FEILINNBET special, and returns Export's result.
    ''' </summary>
    Public Function WriteEvdemex_CREMUL_TO_Fase2_Old(ByVal oBabelFiles As BabelFiles, ByVal iVB_Format_ID As Integer, ByVal iVB_FilenameInNo As Integer, ByVal sVB_CompanyNo As String, ByVal sFILE_Name As String) As Boolean

        Dim bReturnValue As Boolean = False
        Dim oEdi2Xml As valdeNia.CEdi2Xml

        oEdi2Xml = New valdeNia.CEdi2Xml
        oEdi2Xml.BabelFiles = oBabelFiles
        oEdi2Xml.FilesetupOut = iVB_Format_ID
        oEdi2Xml.FilenameInNo = iVB_FilenameInNo
        oEdi2Xml.CompanyNo = sVB_CompanyNo
        oEdi2Xml.Country = "NO"
        ' OutputPath takes the trimmed name as it is, and unlike WriteEvdemex_File_TO_Fase2, no
        ' ReplaceDateTimeStamp call is applied.
        oEdi2Xml.OutputPath = sFILE_Name.Trim

        oEdi2Xml.BankByCode = valdeNia.BabelFiles.Bank.ZenmeTro
        oEdi2Xml.Format_Renamed = "CREMUL"
        oEdi2Xml.EDIVersion = "D96A"
        oEdi2Xml.Special = "EVDEMEX_FEILINNBET"

        bReturnValue = oEdi2Xml.Export()

        Return bReturnValue

    End Function


End Module
