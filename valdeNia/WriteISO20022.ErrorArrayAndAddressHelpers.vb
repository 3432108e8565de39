' Records or reports validation errors found while writing payment data, and reshapes address
' lines to fit fixed-width output fields. AddToErrorArray maps a field name to a category and
' error number. It then either appends a row to the shared aErrorArray or raises an error,
' depending on the shared eControlLevel and bUsefrmCorrect settings. AdjustAddress calls it when
' an address cannot fit, and AnalyseSEPAStructured decides structured or unstructured remittance
' from a payment's invoices. The remaining routines write or read small fixed XML files at fixed
' paths with the System.Xml writers and readers.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Microsoft.VisualBasic.Compatibility

Partial Module WriteISO20022

    ''' <summary>
    ''' Returns True whenever it returns normally; on failure it raises instead. sErrorText is ByRef
    ''' and is rewritten in the array branch (line breaks removed, numeric prefix stripped), so
    ''' callers see the modified text. The position of the failing item comes from the shared
    ''' oBabel, oBatch, oPayment and oInvoice objects, which must point at the current item before
    ''' the call.
    ''' </summary>
    Private Function AddToErrorArray(ByRef sVariableName As String, ByRef sErrorText As String, ByRef sErrorType As String) As Boolean
        Dim sCategoryText As String 'Amount, Account, Date etc. 
        Dim sAdditionalText As String
        Dim sErrorNumber As String
        Dim iCounter As Integer
        Dim sBabelIndex As String = ""
        Dim sBatchIndex As String = ""
        Dim sPaymentIndex As String = ""
        Dim sInvoiceIndex As String = ""

        ' Only the names listed below are accepted; any other name raises error 1234 before
        ' anything is recorded. Several beneficiary names share the Payment_E_Adr3 category.
        Select Case UCase(sVariableName)
            Case "ENTERPRISENUMBER"
                sCategoryText = "Babel_CompanyNo"
                ' ENTERPRISENUMBER also overwrites the caller's sErrorType with "1", since the
                ' parameter is ByRef.
                sErrorType = "1"
                sErrorNumber = "0"

            Case "AMOUNT"
                sCategoryText = "Payment_MON_InvoiceAmount"
                sErrorNumber = "0"

            Case "MON_INVOICECURRENCY"
                sCategoryText = "Payment_MON_InvoiceCurrency"
                sErrorNumber = "1"

            Case "MON_TRANSFERCURRENCY"
                sCategoryText = "Payment_MON_TransferCurrency"
                sErrorNumber = "1"

            Case "ERA_DEALMADEWITH"
                sCategoryText = "Payment_ERA_DealMadeWith"
                sErrorNumber = "1"

            Case "FRW_FORWARDCONTRACTNO"
                sCategoryText = "Payment_FRW_ForwardContractNo"
                sErrorNumber = "1"

            Case "NATIONALCODE"
                sCategoryText = "Invoice_STATEBANK_Code"
                sErrorNumber = "1"

            Case "NATIONALNARR"
                sCategoryText = "Invoice_STATEBANK_Text"
                sErrorNumber = "1"

            Case "I_ACCOUNT"
                sCategoryText = "Payment_I_Account"
                sErrorNumber = "0"

            Case "I_NAME"
                sCategoryText = "Ordering_Customer"
                sErrorNumber = "1"

            Case "I_ADR1"
                sCategoryText = "Ordering_CustomerAdr1"
                sErrorNumber = "1"

            Case "I_ADR2"
                sCategoryText = "Ordering_CustomerAdr2"
                sErrorNumber = "1"

            Case "I_ADR3"
                sCategoryText = "Ordering_CustomerAdr3"
                sErrorNumber = "1"

            Case "PAYERSREFERENCE"
                sCategoryText = "Payment_REF_Own"
                sErrorNumber = "1"

            Case "ENDTOENDREFERENCE"
                sCategoryText = "Payment_REF_EndToEnd"
                sErrorNumber = "1"

            Case "PAYMENTDATE"
                sCategoryText = "Payment_DATE_Payment"
                sErrorNumber = "1"

            Case "BANK_SWIFTCODE"
                sCategoryText = "Payment_Bank_Swiftcode"
                sErrorNumber = "1"

            Case "BENBANKID_BRANCH"
                sCategoryText = "Payment_BANK_BranchNo"
                sErrorNumber = "1"

            Case "BENBANKIDTYPE"
                sCategoryText = "Payment_BANK_BranchType"
                sErrorNumber = "1"

            Case "BENEFICIARYADDRESS1"
                sCategoryText = "Payment_E_Name"
                sErrorNumber = "1"

            Case "BENEFICIARYADDRESS2"
                sCategoryText = "Payment_E_Adr1"
                sErrorNumber = "1"

            Case "BENEFICIARYADDRESS3"
                sCategoryText = "Payment_E_Adr2"
                sErrorNumber = "1"

            Case "BENEFICIARYADDRESS4"
                sCategoryText = "Payment_E_Adr3"
                sErrorNumber = "1"

            Case "BENEFICIARYZIP"
                sCategoryText = "Payment_E_Adr3"
                sErrorNumber = "1"

            Case "BENEFICIARYCOUNTRY"
                sCategoryText = "Payment_E_Adr3"
                sErrorNumber = "1"

            Case "BENEFICIARYBANKADDRESS1"
                sCategoryText = "Payment_BANK_Name"
                sErrorNumber = "1"

            Case "BENEFICIARYBANKADDRESS2"
                sCategoryText = "Payment_BANK_Adr1"
                sErrorNumber = "1"

            Case "BENEFICIARYBANKADDRESS3"
                sCategoryText = "Payment_BANK_Adr2"
                sErrorNumber = "1"

            Case "BENEFICIARYBANKADDRESS4"
                sCategoryText = "Payment_BANK_Adr3"
                sErrorNumber = "1"

            Case "BENEFICIARYBANKCOUNTRY"
                sCategoryText = "Payment_BANK_Adr3"
                sErrorNumber = "1"

            Case "INFOTOBENEFICIARY"
                sCategoryText = "Freetext"
                sErrorNumber = "1"

            Case "BANK_I_SWIFTCODE"
                sCategoryText = "Payment_BANK_SWIFTCodeCorrBank"
                sErrorNumber = "1"

            Case "E_ACCOUNT"
                sCategoryText = "Payment_E_Account"
                sErrorNumber = "0"

            Case "INVOICE_STATEBANK_TEXT"
                sCategoryText = "INVOICE_STATEBANK_TEXT"
                sErrorNumber = "1"

            Case "E_COUNTRYCODE"
                sCategoryText = "E_COUNTRYCODE"
                sErrorNumber = "1"

            Case Else
                Err.Raise(1234, "AddToErrorArray", "The variable " & sVariableName & " is not defined in the errorhandling." & vbCrLf & "The error message: " & sErrorText)

        End Select

        ' With NoControl nothing is recorded or raised, and the function simply returns True.
        If eControlLevel = BabelFiles.ControlLevel.NoControl Then
            ' Do nothing, no controls
        Else
            If bUsefrmCorrect Then
                ' An empty first key marks an unused first column, which is filled before the
                ' array grows. The array must therefore already be dimensioned with at least one
                ' column before the first call.
                If aErrorArray(0, 0) = "" Then
                    ' If first entry, then do not increase array;
                Else
                    ' ReDim Preserve can only resize the last dimension, so the six fields are
                    ' rows and each error is a column. Appending adds one column.
                    ReDim Preserve aErrorArray(5, UBound(aErrorArray, 2) + 1)
                End If
                iCounter = UBound(aErrorArray, 2)
                If oBabel Is Nothing Then
                    sBabelIndex = "0"
                Else
                    sBabelIndex = oBabel.Index.ToString
                End If
                If oBatch Is Nothing Then
                    sBatchIndex = "0"
                Else
                    sBatchIndex = oBatch.Index.ToString
                End If
                If oPayment Is Nothing Then
                    sPaymentIndex = "0"
                Else
                    sPaymentIndex = oPayment.Index.ToString
                End If
                If oInvoice Is Nothing Then
                    sInvoiceIndex = "0"
                Else
                    sInvoiceIndex = oInvoice.Index.ToString
                End If
                ' Builds a location key "babel,batch,payment,invoice" from the Index properties,
                ' using 0 for any object that is Nothing. For example, with no current invoice it
                ' could be "1,2,5,0".
                aErrorArray(0, iCounter) = sBabelIndex & "," & sBatchIndex & "," & sPaymentIndex & "," & sInvoiceIndex
                aErrorArray(1, iCounter) = sCategoryText
                ' Remove all vbLf/vbCr in message
                sErrorText = Replace(Replace(sErrorText, vbLf, ""), vbCr, "")
                ' A numeric first five characters are treated as a code followed by two separator
                ' characters and are dropped. For example, "15193: Too long" becomes "Too long".
                If IsNumeric(Left(sErrorText, 5)) Then
                    sErrorText = Mid(sErrorText, 8)
                End If

                aErrorArray(2, iCounter) = sErrorText
                aErrorArray(3, iCounter) = sErrorType
                aErrorArray(4, iCounter) = sErrorNumber
                aErrorArray(5, iCounter) = "General Payment" 'Eller Invoice
            Else
                ' Without the correction form, a summary of the current payment is appended to the
                ' raised message. The amount is divided by 100, so 123456 shows as "1,234.56".
                If Not oPayment Is Nothing Then
                    sAdditionalText = "From account: " & oPayment.I_Account & vbNewLine
                    sAdditionalText = sAdditionalText & "Due date: " & CStr(StringToDate(oPayment.DATE_Payment)) & vbNewLine
                    sAdditionalText = sAdditionalText & "To: " & oPayment.E_Name & vbNewLine
                    sAdditionalText = sAdditionalText & "To account: " & oPayment.E_Account & vbNewLine
                    sAdditionalText = sAdditionalText & "Amount: " & VB6.Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")
                End If ' not oPayment is nothing
                ' A numeric five-character prefix becomes the raised error number. Otherwise 20000
                ' is used.
                If IsNumeric(Left(sErrorText, 5)) Then
                    Err.Raise(CInt(Val(Left(sErrorText, 5))), "WriteISO20022", sErrorText & vbNewLine & sAdditionalText & vbNewLine & vbNewLine & LRS(15060))
                Else
                    Err.Raise(20000, "WriteISO20022", sErrorText & vbNewLine & sAdditionalText & vbNewLine & vbNewLine & LRS(15060))
                End If
            End If
        End If
        AddToErrorArray = True

    End Function
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim input As String = "Washington"
        Dim output As String = "NewYork"
        Dim rank As Integer = 1

        ' Write XmlWriterSettings to set options on writer object. 
        Dim xmlWrtStngs As New XmlWriterSettings()
        xmlWrtStngs.Indent = True
        xmlWrtStngs.NewLineOnAttributes = True

        ' The Using block disposes the writer even if a write throws, and NewLineOnAttributes puts
        ' each of the three attributes of UnitedStates on its own line. The target path is fixed
        ' and is overwritten on each run.
        Using w As XmlWriter = XmlWriter.Create("C:\xmlfile.xml", xmlWrtStngs)
            ' Start the document and add an element
            w.WriteStartDocument()
            w.WriteStartElement("countries")
            ' Start an element and add an attribute
            w.WriteStartElement("UnitedStates")
            w.WriteStartAttribute("capital")
            ' Add the attribute value
            w.WriteValue(input)
            ' Close the attribute
            w.WriteEndAttribute()

            ' Start the next attribute
            w.WriteStartAttribute("Cities")
            ' Add the attribute value
            w.WriteValue(output)
            ' Close the attribute
            w.WriteEndAttribute()

            ' Start another attribute.
            w.WriteStartAttribute("rank")
            ' Add the attribute value
            w.WriteValue(rank)
            ' Close the attribute
            w.WriteEndAttribute()
            ' Close the element
            w.WriteEndElement()
            ' Close the document
            w.WriteEndDocument()
            ' Flush pushes buffered output to the file before the Using block disposes the writer.
            w.Flush()

        End Using
    End Sub

    Private Sub Write_XML()
        Dim objWriter As System.Xml.XmlTextWriter
        Dim uniCode As System.Text.UnicodeEncoding
        uniCode = New System.Text.UnicodeEncoding

        ' UnicodeEncoding writes the file as UTF-16, and the declaration emitted by
        ' WriteStartDocument reflects that encoding.
        objWriter = New System.Xml.XmlTextWriter("C:\test.xml", uniCode)
        objWriter.Formatting = System.Xml.Formatting.Indented
        objWriter.Indentation = 3
        objWriter.WriteStartDocument()
        objWriter.WriteStartElement("Books")
        objWriter.WriteStartElement("Book")
        objWriter.WriteAttributeString("ISBN", "100000000")
        objWriter.WriteAttributeString("Title", "IvbNET.com")
        objWriter.WriteAttributeString("Price", "50.00")
        ' The two WriteEndElement calls close Book and then Books in reverse order of opening.
        ' Close then flushes and releases the file.
        objWriter.WriteEndElement()
        objWriter.WriteEndElement()
        objWriter.Close()
        MsgBox("Done", MsgBoxStyle.Exclamation, "XML")

    End Sub

    Private Sub Read_XML()
        Dim objReader As System.Xml.XmlReader
        objReader = New System.Xml.XmlTextReader("C:\test.xml")
        ' The Finally block ensures the reader's file handle is released even when Read throws on
        ' malformed XML.
        Try

        Do While objReader.Read()
            Select Case objReader.NodeType
                Case System.Xml.XmlNodeType.Element
                    If objReader.AttributeCount > 0 Then
                        ' MoveToNextAttribute steps the reader through each attribute of the
                        ' current element until it returns False.
                        Do While objReader.MoveToNextAttribute = True
                        Loop
                    End If
                Case System.Xml.XmlNodeType.Text
                Case System.Xml.XmlNodeType.Comment
            End Select
        Loop
        Finally
            objReader.Close()
        End Try
        MsgBox("Done", MsgBoxStyle.Exclamation, "XML")

    End Sub

    ''' <summary>
    ''' Returns True, meaning structured, only when no invoice has a negative amount; a payment with
    ''' no invoices also returns True. If any amount is negative the result is False.
    ''' bUnstructuredInfo is then set True only when there are at most 9 invoices, and is left
    ''' unchanged otherwise.
    ''' </summary>
    Private Function AnalyseSEPAStructured(ByVal oPayment As Payment, ByVal bPossible As Boolean, ByVal eCountryName As BabelFiles.CountryName, ByRef bUnstructuredInfo As Boolean) As Boolean
        Dim bUseStructured As Boolean = False
        Dim bInvoiceErrors As Boolean = False
        Dim bOK As Boolean
        Dim iInvoices As Integer
        Dim oInvoice As Invoice

        bOK = True
        bInvoiceErrors = False
        iInvoices = 0

        For Each oInvoice In oPayment.Invoices
            iInvoices = iInvoices + 1
            If oInvoice.MON_InvoiceAmount < 0 Then
                bInvoiceErrors = True
            End If
        Next oInvoice

        If bInvoiceErrors Then
            bUseStructured = False
            ' The invoice count only matters on the negative-amount path; 9 is the cut-off used
            ' here.
            If iInvoices > 9 Then
                bPossible = False
            Else
                bUseStructured = False
                bUnstructuredInfo = True
            End If
        Else
            bUseStructured = True
            bUnstructuredInfo = False
        End If

        AnalyseSEPAStructured = bUseStructured

    End Function

    ''' <summary>
    ''' Fits up to three address lines into iMaxOccurance lines of at most iMaxLength characters,
    ''' rewriting the ByRef strings in place. Only occurrence counts 2 and 3 are handled; any other
    ''' value leaves the lines untouched. The result is always True, even when text is cut off.
    ''' </summary>
    Private Function AdjustAddress(ByVal iMaxLength As Integer, ByVal iMaxOccurance As Integer, ByRef sAdr1 As String, ByRef sAdr2 As String, ByRef sAdr3 As String) As Boolean
        Dim sTxt As String = ""
        Dim bOK As Boolean = False

        If iMaxOccurance = 2 Then
            If Not vb_Utils.EmptyString(sAdr3) Then
                '1. Copy sAddr3 at the top of sAdr2, as far as we can:
                '- Add Postcode and city together.
                If (sAdr1 & " " & sAdr2).Length < iMaxLength Then
                    sAdr1 = sAdr1 & " " & sAdr2
                    sAdr2 = sAdr3
                    sAdr3 = ""

                ElseIf (sAdr2 & " " & sAdr3).Length <= iMaxLength Then
                    sAdr2 = sAdr2 & " " & sAdr3
                    sAdr3 = ""
                Else
                    sTxt = ""
                    sTxt = sAdr1 & sAdr2 & sAdr3

                    ' Separating spaces are added only if the total stays within two lines minus
                    ' 2, reserving room for the two spaces. For example, with limit 10 and lengths
                    ' 10, 5 and 9, the total is 24, which exceeds 18, so the lines are joined
                    ' without spaces.
                    If sTxt.Length <= iMaxLength * iMaxOccurance - 2 Then
                        'Fill formatting Charachters in....
                        sTxt = sAdr1 & " " & sAdr2 & " " & sAdr3
                        sTxt = sTxt.Trim
                    End If

                    If sTxt.Length > iMaxLength Then
                        sAdr1 = sTxt.Substring(0, iMaxLength)
                        sTxt = sTxt.Substring(iMaxLength)
                        If sTxt.Length > iMaxLength Then
                            sAdr2 = sTxt.Substring(0, iMaxLength)
                        Else
                            sAdr2 = sTxt
                        End If
                        sAdr3 = ""
                    Else
                        sAdr1 = sTxt
                        sAdr2 = ""
                        sAdr3 = ""
                    End If

                End If

            Else ' sAdr3 = "" is empty

                bOK = False
                If sAdr1.Length < iMaxLength Then
                    If sAdr2.Length < iMaxLength Then
                        bOK = True
                    End If
                End If
                If Not bOK Then
                    'Copy Adr2, to Adr1
                    sTxt = sAdr1 & " " & sAdr2
                    If sTxt.Length > iMaxLength Then
                        sAdr1 = sTxt.Substring(0, iMaxLength)
                        sTxt = sTxt.Substring(iMaxLength)
                        If sTxt.Length > iMaxLength Then
                            sAdr2 = sTxt.Substring(0, iMaxLength)
                            ' Text beyond two full lines is cut. Under TightControl this is also
                            ' logged, which itself raises an error when the correction form is not
                            ' in use.
                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                Call AddToErrorArray("BENEFICIARYADDRESS2", LRS(15193, iMaxLength.ToString, iMaxOccurance.ToString, sAdr1 & " " & sAdr2), "1")
                            End If
                        Else
                            sAdr2 = sTxt
                        End If
                    Else
                        sAdr1 = sTxt
                        sAdr2 = ""
                    End If
                End If

            End If

        ElseIf iMaxOccurance = 3 Then
            bOK = False
            If sAdr1.Length < iMaxLength Then
                If sAdr2.Length < iMaxLength Then
                    If sAdr3.Length < iMaxLength Then
                        bOK = True
                    End If
                End If
            End If
            If Not bOK Then
                'Copy Adr3 til Adr 1
                sTxt = sAdr1 & " " & sAdr2 & " " & sAdr3
                If sTxt.Length > iMaxLength Then
                    sAdr1 = sTxt.Substring(0, iMaxLength)
                    sTxt = sTxt.Substring(iMaxLength)
                    If sTxt.Length > iMaxLength Then
                        sAdr2 = sTxt.Substring(0, iMaxLength)
                        sTxt = sTxt.Substring(iMaxLength)
                        ' Text beyond three full lines is cut, and it is reported only under
                        ' TightControl.
                        If sTxt.Length > iMaxLength Then
                            sAdr3 = sTxt.Substring(0, iMaxLength)
                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                Call AddToErrorArray("BENEFICIARYADDRESS2", (LRS(15193, iMaxLength.ToString, iMaxOccurance.ToString, sAdr1 & " " & sAdr2 & " " & sAdr3)), "1")
                            End If
                        Else
                            sAdr3 = sTxt
                        End If
                    Else
                        sAdr2 = sTxt
                        sAdr3 = ""
                    End If
                Else
                    sAdr1 = sTxt
                    sAdr2 = ""
                    sAdr3 = ""
                End If
            End If
        End If 'End If iMaxOccurance = 2 or 3
        AdjustAddress = True

    End Function
End Module
