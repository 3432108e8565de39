' Builds the batch's payments from several import sources: JDE/Basware invoice XML, JDE/XLedger
' master-data XML lists, and a MitavioMedia Excel file read line by line. Each reader adds Payment
' objects to oPayments, gives them the batch's shared file, profile, cargo and import format, and
' lets each payment parse its own part of the input. Batch totals are summed only after every
' payment has been added. Errors caught inside the XML readers are raised again with the reader's
' name as their source.
Option Compare Text

Partial Public Class Batch


    ''' <summary>
    ''' Adds one header payment for the invoice node, then one payment for each ROW under its ROWS
    ''' child, using the MSXML2 COM DOM.
    ''' </summary>
    Private Function ReadValrobexJDE_Basware_XML(ByVal nodInvoice As MSXML2.IXMLDOMNode) As Boolean
        Dim objPayment As Payment
        Dim bReturnValue As Boolean
        Dim nodRow As MSXML2.IXMLDOMNode
        Dim nodList As MSXML2.IXMLDOMNodeList
        Dim nCount As Long = 0

        Try

            bReturnValue = False
            ' Lag en ny payment:
            oCargo.PayType = "SU"
            ' Every payment gets the same oCargo object, so PayType is changed on it right before
            ' each import: SU for the invoice header here and GL for each row below.
            objPayment = oPayments.Add()
            objPayment.objFile = oFile
            objPayment.VB_Profile = oProfile
            objPayment.Cargo = oCargo
            objPayment.ImportFormat = iImportFormat
            ' Passing Nothing as the row makes the payment import the invoice-level data; the rows
            ' are handled by the loop.
            bReturnValue = objPayment.ImportValrobexJDE_Basware_XML(nodInvoice, Nothing)

            ' The invoice must have a ROWS child. If it is missing, the chained call fails and the
            ' Catch raises the error again.
            nodList = nodInvoice.selectSingleNode("child::*[name()='ROWS']").selectNodes("child::*[name()='ROW']")
            For nCount = 0 To nodList.length - 1
                nodRow = nodList.Item(CInt(nCount))
                ' Lag en ny payment:
                oCargo.PayType = "GL"
                objPayment = oPayments.Add()
                objPayment.objFile = oFile
                objPayment.VB_Profile = oProfile
                objPayment.Cargo = oCargo
                objPayment.ImportFormat = iImportFormat

                ' Each call overwrites bReturnValue, so the function returns only the last
                ' import's result. For example, with three rows the header's result and the first
                ' two rows' results are lost; with zero rows the header's result is returned.
                bReturnValue = objPayment.ImportValrobexJDE_Basware_XML(nodInvoice, nodRow)

            Next nCount

            ' Totals are computed once, after the header and all row payments are in oPayments.
            AddInvoiceAmountOnBatch()
            AddTransferredAmountOnBatch()

            ReadValrobexJDE_Basware_XML = bReturnValue


        Catch ex As Exception

            objPayment = Nothing

            ' Raises the caught error again with its number and description kept, and this method
            ' named as the source.
            Err.Raise(Err.Number, "Batch.ReadValrobexJDE_Basware_XML", Err.Description)

        End Try

    End Function

    ''' <summary>
    ''' Same header-then-rows flow as the MSXML2 reader, but it uses System.Xml nodes and the GL02
    ''' import on the payment.
    ''' </summary>
    Private Function ReadValrobexJDE_Basware_GL02_XML(ByVal nodInvoice As System.Xml.XmlNode) As Boolean
        Dim objPayment As Payment
        Dim bReturnValue As Boolean
        Dim nodRow As System.Xml.XmlNode = Nothing
        Dim nodChild As System.Xml.XmlNode = Nothing
        Dim nodList As System.Xml.XmlNodeList = Nothing
        Dim nCount As Long = 0

        Try

            bReturnValue = False
            ' Lag en ny payment:
            oCargo.PayType = "SU"
            objPayment = oPayments.Add()
            objPayment.objFile = oFile
            objPayment.VB_Profile = oProfile
            objPayment.Cargo = oCargo
            objPayment.ImportFormat = iImportFormat
            bReturnValue = objPayment.ImportValrobexJDE_Basware_GL02_XML(nodInvoice, Nothing)

            nodChild = nodInvoice.SelectSingleNode("child::*[name()='ROWS']")
            nodList = nodChild.SelectNodes("child::*[name()='ROW']")
            For nCount = 0 To nodList.Count - 1
                nodRow = nodList(nCount)
                ' Lag en ny payment:
                oCargo.PayType = "GL"
                objPayment = oPayments.Add()
                objPayment.objFile = oFile
                objPayment.VB_Profile = oProfile
                objPayment.Cargo = oCargo
                objPayment.ImportFormat = iImportFormat

                bReturnValue = objPayment.ImportValrobexJDE_Basware_GL02_XML(nodInvoice, nodRow)
                ' E_Account is cleared on the shared cargo after each row, so the next row starts
                ' with it empty.
                oCargo.E_Account = ""

            Next nCount

            AddInvoiceAmountOnBatch()
            AddTransferredAmountOnBatch()

            ReadValrobexJDE_Basware_GL02_XML = bReturnValue


        Catch ex As Exception

            Err.Raise(Err.Number, "Batch.ReadValrobexJDE_Basware_GL02_XML", Err.Description)

        End Try

    End Function

    ''' <summary>
    ''' Adds one payment for each account node with no filtering. An empty list adds nothing and
    ''' returns False.
    ''' </summary>
    Private Function ReadValrobexJDE_XLedger_Accounts_XML(ByVal nodInvoices As System.Xml.XmlNodeList) As Boolean
        Dim objPayment As Payment
        Dim bReturnValue As Boolean
        Dim nodInvoice As System.Xml.XmlNode
        Dim nCount As Long = 0

        Try

            bReturnValue = False
            For nCount = 0 To nodInvoices.Count - 1
                nodInvoice = nodInvoices(nCount)
                objPayment = oPayments.Add()
                objPayment.objFile = oFile
                objPayment.VB_Profile = oProfile
                objPayment.Cargo = oCargo
                objPayment.ImportFormat = iImportFormat

                bReturnValue = objPayment.ImportValrobexJDE_Xledger_Accounts_XML(nodInvoice)

            Next nCount

            AddInvoiceAmountOnBatch()
            AddTransferredAmountOnBatch()

            ReadValrobexJDE_XLedger_Accounts_XML = bReturnValue

        Catch ex As Exception

            Err.Raise(Err.Number, "Batch.ReadValrobexJDE_Xledger_Accounts_XML", Err.Description)

        End Try

    End Function

    Private Function ReadValrobexJDE_XLedger_Costcenters_XML(ByVal nodInvoices As System.Xml.XmlNodeList) As Boolean
        Dim objPayment As Payment
        Dim bReturnValue As Boolean
        Dim nodInvoice As System.Xml.XmlNode
        Dim nodChild As System.Xml.XmlNode
        Dim nCount As Long = 0

        Try

            bReturnValue = False
            For nCount = 0 To nodInvoices.Count - 1
                nodInvoice = nodInvoices(nCount)
                ' Cost centres whose Code child is missing or has empty text are skipped. Skipped
                ' nodes leave bReturnValue unchanged, so if every node is skipped the function
                ' returns False.
                nodChild = nodInvoice.SelectSingleNode("child::*[name()='Code']")
                If Not nodChild Is Nothing Then
                    If nodInvoice.SelectSingleNode("child::*[name()='Code']").InnerText <> "" Then
                        objPayment = oPayments.Add()
                        objPayment.objFile = oFile
                        objPayment.VB_Profile = oProfile
                        objPayment.Cargo = oCargo
                        objPayment.ImportFormat = iImportFormat

                        bReturnValue = objPayment.ImportValrobexJDE_Xledger_Costcenters_XML(nodInvoice)
                    End If
                End If
            Next nCount

            AddInvoiceAmountOnBatch()
            AddTransferredAmountOnBatch()

            ReadValrobexJDE_XLedger_Costcenters_XML = bReturnValue
        Catch ex As Exception

            Err.Raise(Err.Number, "Batch.ReadValrobexJDE_Xledger_Costcenters_XML", Err.Description)

        End Try

    End Function

    ''' <summary>
    ''' Adds one payment for each node without filtering; only the last import's result is returned.
    ''' </summary>
    Private Function ReadValrobexJDE_XLedger_Underregnskap_XML(ByVal nodInvoices As System.Xml.XmlNodeList) As Boolean
        Dim objPayment As Payment
        Dim bReturnValue As Boolean
        Dim nodInvoice As System.Xml.XmlNode
        Dim nCount As Long = 0

        Try

            bReturnValue = False
            For nCount = 0 To nodInvoices.Count - 1
                nodInvoice = nodInvoices(nCount)
                objPayment = oPayments.Add()
                objPayment.objFile = oFile
                objPayment.VB_Profile = oProfile
                objPayment.Cargo = oCargo
                objPayment.ImportFormat = iImportFormat

                bReturnValue = objPayment.ImportValrobexJDE_Xledger_Underregnskap_XML(nodInvoice)

            Next nCount

            AddInvoiceAmountOnBatch()
            AddTransferredAmountOnBatch()

            ReadValrobexJDE_XLedger_Underregnskap_XML = bReturnValue

        Catch ex As Exception

            Err.Raise(Err.Number, "Batch.ReadValrobexJDE_Xledger_Underregnskap_XML", Err.Description)

        End Try

    End Function

    Private Function ReadValrobexJDE_XLedger_Suppliers_XML(ByVal nodInvoices As System.Xml.XmlNodeList) As Boolean
        Dim objPayment As Payment
        Dim bReturnValue As Boolean
        Dim nodInvoice As System.Xml.XmlNode
        Dim nCount As Long = 0

        Try

            bReturnValue = False
            For nCount = 0 To nodInvoices.Count - 1
                nodInvoice = nodInvoices(nCount)
                ' Suppliers are skipped when Code is missing or EmptyString reports its text as
                ' empty. Only the suppliers that are kept change the return value.
                If Not nodInvoice.SelectSingleNode("child::*[name()='Code']") Is Nothing Then
                    If Not EmptyString(nodInvoice.SelectSingleNode("child::*[name()='Code']").InnerText) Then
                        objPayment = oPayments.Add()
                        objPayment.objFile = oFile
                        objPayment.VB_Profile = oProfile
                        objPayment.Cargo = oCargo
                        objPayment.ImportFormat = iImportFormat

                        bReturnValue = objPayment.ImportValrobexJDE_Xledger_Suppliers_XML(nodInvoice)
                    End If
                End If
            Next nCount

            AddInvoiceAmountOnBatch()
            AddTransferredAmountOnBatch()

            ReadValrobexJDE_XLedger_Suppliers_XML = bReturnValue

        Catch ex As Exception

            Err.Raise(Err.Number, "Batch.ReadValrobexJDE_Xledger_Suppliers_XML", Err.Description)

        End Try

    End Function
    ''' <summary>
    ''' Reads the Excel-derived lines into payments, all charged to one account that the user types
    ''' in, and returns the last value of the line buffer.
    ''' </summary>
    Private Function ReadMitavioMediaExcelFile() As String
        Dim oPayment As valdeNia.Payment
        Dim bFirstTime As Boolean
        Dim bAmountFiels As Boolean
        Dim sOrderNo As String

        bFirstTime = False
        sFormatType = "MitavioMediaExcel"

        Do
            ' bFirstTime is False only on the first pass, so the account is asked for once and
            ' reused for every payment in the file.
            Do While Not bFirstTime
                ' ask for account
                sOrderNo = InputBox("Legg inn konto for belastning", "Belastningskonto")
                ' Or evaluates both tests. Any entry that is not 11 characters, or is not numeric,
                ' shows the error and prompts again. A cancelled InputBox returns an empty string,
                ' which stops the import.
                If sOrderNo = "" Then
                    Err.Raise(10000, "ReadMitavioMediaExcel", "Brukeren har avbrutt prosessen")
                End If
                ' For example, "12345678901" is accepted, while "1234567890" (10 characters) or an
                ' 11-character entry with letters is rejected.
                If (Len(sOrderNo) <> 11) Or (Not IsNumeric(sOrderNo)) Then
                    MsgBox("Feil belastningskonto oppgitt: " & sOrderNo & vbCrLf & _
                    "Prøv på nytt!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                Else
                    Exit Do
                End If
            Loop

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            ' The same sOrderNo is stored as I_Account on every payment this loop creates.
            oPayment.I_Account = sOrderNo
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode

            ' Hands the current line buffer to the payment and keeps what it returns as the buffer
            ' for the next pass.
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirstTime = True
            ReadMitavioMediaExcelFile = sImportLineBuffer
            ' The loop ends only when the file is at end of stream and the buffer is empty or
            ' "ERROR". An "ERROR" buffer before the end of the file keeps the loop adding
            ' payments.
            If oFile.AtEndOfStream And (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If
        Loop

        ' Only the invoice amount is totalled here; unlike the XML readers, the transferred amount
        ' is not added.
        bAmountFiels = AddInvoiceAmountOnBatch()
    End Function


End Class
