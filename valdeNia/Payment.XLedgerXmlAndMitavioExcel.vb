' Fills this Payment's fields from one imported record: either an XLedger XML node for accounts,
' cost centres, sub-ledgers or suppliers, or one semicolon-delimited line held in
' sImportLineBuffer. Each reader adds an Invoice to oInvoices bound to the shared oFile and
' oProfile and copies values into the Payment's own fields. When bProfileInUse is set, each reader
' also asks CheckAccountNo for the output file ID and stores it in iFilenameOut_ID. Option Compare
' Text makes the file's = and InStr string comparisons case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml
Imports Scripting
Partial Public Class Payment

    ''' <summary>
    ''' Maps an account node: Code becomes sI_Account and Description becomes sText_I_Statement.
    ''' </summary>
    Private Function ReadValrobexJDE_XLedger_Accounts_XML(ByVal nodInvoice As XmlNode) As Boolean
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim nodSubNode As XmlNode
        Dim sTmp As String = ""

        Try

            bx = False 'Return value

            ' The Invoice is added and linked to the current file and profile before any element
            ' is read, so it exists even when the node has neither Code nor Description.
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            ' Code
            nodSubNode = nodInvoice.SelectSingleNode("child::*[name()='Code']")
            ' A missing element leaves the field with whatever value it already held; the field is
            ' not cleared.
            If Not nodSubNode Is Nothing Then
                sI_Account = nodInvoice.SelectSingleNode("child::*[name()='Code']").InnerText.Trim
            End If

            ' Description
            nodSubNode = nodInvoice.SelectSingleNode("child::*[name()='Description']")
            If Not nodSubNode Is Nothing Then
                sText_I_Statement = nodInvoice.SelectSingleNode("child::*[name()='Description']").InnerText.Trim
            End If

            ' Try to get some infoe from filename
            ' "GrepTilBabel_20230808_1_B.xml"

            sTmp = Path.GetFileName(FilenameImported(""))
            ' sI_Client is built from the digits that KeepNumericsOnly keeps from the imported
            ' file's name, not from the XML.
            sI_Client = KeepNumericsOnly(sTmp)

            If bProfileInUse Then
                ' Unlike the Excel reader, the XML readers pass the fixed value "1" as the account
                ' to CheckAccountNo.
                iFilenameOut_ID = CheckAccountNo("1", sREF_Own, oProfile, False)
            End If

        Catch ex As Exception
            If Not nodInvoice Is Nothing Then
                nodInvoice = Nothing
            End If
            ' Any failure is rethrown as a PaymentException that keeps the original exception and
            ' adds this Payment and the imported file name for the caller.
            Throw New valdeNia.Payment.PaymentException(ex.Message, ex, Me, "", FilenameImported(""))
        End Try

        Return bx

    End Function
    ''' <summary>
    ''' Maps a cost-centre node: Code goes to sI_Account as in the account reader, but Description
    ''' is stored in sE_Account.
    ''' </summary>
    Private Function ReadValrobexJDE_XLedger_Costcenters_XML(ByVal nodInvoice As XmlNode) As Boolean
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim nodSubNode As XmlNode
        Dim sTmp As String = ""

        Try

            bx = False 'Return value

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            ' Code
            nodSubNode = nodInvoice.SelectSingleNode("child::*[name()='Code']")
            If Not nodSubNode Is Nothing Then
                sI_Account = nodInvoice.SelectSingleNode("child::*[name()='Code']").InnerText.Trim
            End If

            ' Description
            nodSubNode = nodInvoice.SelectSingleNode("child::*[name()='Description']")
            If Not nodSubNode Is Nothing Then
                ' The description text, not a number, is what ends up in sE_Account here.
                sE_Account = nodInvoice.SelectSingleNode("child::*[name()='Description']").InnerText.Trim
            End If

            ' Try to get some infoe from filename
            ' "GrepTilBabel_20230808_1_B.xml"

            sTmp = Path.GetFileName(FilenameImported(""))
            sI_Client = KeepNumericsOnly(sTmp)

            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo("1", sREF_Own, oProfile, False)
            End If

        Catch ex As Exception
            If Not nodInvoice Is Nothing Then
                nodInvoice = Nothing
            End If
            Throw New valdeNia.Payment.PaymentException(ex.Message, ex, Me, "", FilenameImported(""))
        End Try

        Return bx

    End Function
    ''' <summary>
    ''' Maps a sub-ledger node: Code becomes sI_Account and Description becomes sI_Name, and the
    ''' statement text is fixed.
    ''' </summary>
    Private Function ReadValrobexJDE_XLedger_Underregnskap_XML(ByVal nodInvoice As XmlNode) As Boolean
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim nodSubNode As XmlNode
        Dim sTmp As String = ""

        Try

            bx = False 'Return value

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            ' Code
            nodSubNode = nodInvoice.SelectSingleNode("child::*[name()='Code']")
            If Not nodSubNode Is Nothing Then
                sI_Account = nodInvoice.SelectSingleNode("child::*[name()='Code']").InnerText.Trim
            End If

            ' Description
            nodSubNode = nodInvoice.SelectSingleNode("child::*[name()='Description']")
            If Not nodSubNode Is Nothing Then
                sI_Name = nodInvoice.SelectSingleNode("child::*[name()='Description']").InnerText.Trim
            End If

            ' Set unconditionally, so every sub-ledger record carries the statement text "C"
            ' whatever the XML contains.
            sText_I_Statement = "C"

            ' Try to get some infoe from filename
            ' "GrepTilBabel_20230808_1_B.xml"

            sTmp = Path.GetFileName(FilenameImported(""))
            sI_Client = KeepNumericsOnly(sTmp)

            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo("1", sREF_Own, oProfile, False)
            End If

        Catch ex As Exception
            If Not nodInvoice Is Nothing Then
                nodInvoice = Nothing
            End If
            Throw New valdeNia.Payment.PaymentException(ex.Message, ex, Me, "", FilenameImported(""))
        End Try

        Return bx

    End Function
    ''' <summary>
    ''' Maps a supplier node. Code and Description become the receiver account and name,
    ''' ExtBankAccount becomes sI_Account, and CompanyNo becomes sE_OrgNo.
    ''' </summary>
    Private Function ReadValrobexJDE_XLedger_Suppliers_XML(ByVal nodInvoice As XmlNode) As Boolean
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim nodSubNode As XmlNode
        Dim sTmp As String = ""

        Try

            bx = False 'Return value

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            ' Code
            nodSubNode = nodInvoice.SelectSingleNode("child::*[name()='Code']")
            If Not nodSubNode Is Nothing Then
                sE_Account = nodInvoice.SelectSingleNode("child::*[name()='Code']").InnerText.Trim
            End If

            ' Description, Name
            nodSubNode = nodInvoice.SelectSingleNode("child::*[name()='Description']")
            If Not nodSubNode Is Nothing Then
                sE_Name = nodInvoice.SelectSingleNode("child::*[name()='Description']").InnerText.Trim
            End If

            ' bank account
            nodSubNode = nodInvoice.SelectSingleNode("child::*[name()='ExtBankAccount']")
            If Not nodSubNode Is Nothing Then
                sI_Account = nodInvoice.SelectSingleNode("child::*[name()='ExtBankAccount']").InnerText.Trim
            End If

            ' CountryCode
            sE_CountryCode = "101"

            ' SupplierGroupKey
            ' 20947074 = 103 ENKELTSTÅENDE (SWE)
            ' 20947073 -102 ENKELTSTÅENDE (DNK)
            nodSubNode = nodInvoice.SelectSingleNode("child::*[name()='SupplierGroupKey']")
            ' sE_CountryCode starts as "101". Only the two listed group keys replace it, so a
            ' missing or other key keeps "101".
            If Not nodSubNode Is Nothing Then
                sTmp = nodInvoice.SelectSingleNode("child::*[name()='SupplierGroupKey']").InnerText.Trim
                If sTmp = "20947074" Then
                    sE_CountryCode = "103"
                End If
                If sTmp = "20947073" Then
                    sE_CountryCode = "102"
                End If
            End If

            ' CompanyNo
            nodSubNode = nodInvoice.SelectSingleNode("child::*[name()='CompanyNo']")
            If Not nodSubNode Is Nothing Then
                sE_OrgNo = nodInvoice.SelectSingleNode("child::*[name()='CompanyNo']").InnerText.Trim
            End If

            ' Always priority
            bPriority = True
            ' But not if "Closed" is part of the filename
            If InStr(FilenameImported("").ToUpper(), "CLOSED", CompareMethod.Text) > 0 Then
                ' For example, a file named "suppliers_closed.xml" contains CLOSED once
                ' upper-cased, so its suppliers get bPriority False.
                bPriority = False
            End If

            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo("1", sREF_Own, oProfile, False)
            End If

        Catch ex As Exception
            If Not nodInvoice Is Nothing Then
                nodInvoice = Nothing
            End If
            Throw New valdeNia.Payment.PaymentException(ex.Message, ex, Me, "", FilenameImported(""))
        End Try

        Return bx

    End Function
    ''' <summary>
    ''' Builds one domestic NOK payment from the semicolon line in sImportLineBuffer and hands the
    ''' line to a new Invoice. It returns the buffer that the Invoice import leaves behind, or
    ''' "ERROR".
    ''' </summary>
    Private Function ReadMitavioMediaExcel() As String

        Dim oInvoice As Invoice
        Dim bContinue As Boolean = False
        Dim bOK As Boolean
        Dim bCr As Boolean
        Dim bNOTOK As Boolean = False

        ' In practice the body runs once: either the postcode error leaves the loop, or bContinue
        ' is set after the invoice import.
        Do While Not bContinue

            bCr = False
            bOK = False
            If Not bContinue Then

                sFormatType = "F"
                ' DateSerial rolls over past the month's end, so the payment date is always
                ' tomorrow; on the 31st, day 32 becomes the 1st of the next month.
                dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now) + 1)
                sFormatType = "MitavioMediaExcel"
                sPayType = "D"
                ' The name is field 2, field 3 and field 1 joined by spaces, then padded or cut to
                ' exactly 35 characters.
                sE_Name = Left(PadRight(xDelim(sImportLineBuffer, ";", 2, "", "", "") & " " & xDelim(sImportLineBuffer, ";", 3, "", "", "") & " " & xDelim(sImportLineBuffer, ";", 1, "", "", ""), 35, " "), 35)
                ' Spaces are removed so that a value like "1234 56 7890" becomes "1234567890"
                ' before validation.
                sE_Account = Replace(xDelim(sImportLineBuffer, ";", 10, "", "", ""), " ", "")
                sMON_TransferCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100

                'Set a default acount no if IBAN contains a different account no
                Dim bAccountOK As Boolean = False
                If IsNumeric(sE_Account) Then
                    ' A 10-digit account is tried with a leading zero. If "01234567890" passes
                    ' CheckAccountNoNOR, that padded form is kept.
                    If Len(sE_Account) = 10 Then
                        If CheckAccountNoNOR("0" & sE_Account) = True Then
                            sE_Account = "0" & sE_Account
                            bAccountOK = True
                        Else
                            bAccountOK = False
                        End If
                    Else
                        bAccountOK = CheckAccountNoNOR(sE_Account)
                    End If
                End If
                ' Non-numeric accounts never set bAccountOK, so they fall through to the default
                ' account along with failed checks.
                If bAccountOK = False Then
                    sE_Account = "00000000019"
                End If
                ' Any length other than 11 also gets the default account, so sE_Account always
                ' leaves this block with 11 characters.
                If Len(sE_Account) <> 11 Then
                    sE_Account = "00000000019"
                End If

                sE_Adr1 = xDelim(sImportLineBuffer, ";", 4, "", "", "")
                sE_Adr2 = xDelim(sImportLineBuffer, ";", 5, "", "", "")
                sE_Zip = xDelim(sImportLineBuffer, ";", 6, "", "", "")
                sE_City = xDelim(sImportLineBuffer, ";", 7, "", "", "")

                'Validate postnr.
                Dim bZipOK As Boolean = False
                ' This numeric test only carries through for 4-character zips; the branches below
                ' overwrite bZipOK in every other case.
                If IsNumeric(sE_Zip) Then
                    bZipOK = True
                End If
                ' A 3-character zip is accepted only when the city starts with "OSL", in any case.
                ' For example, "150" with "Oslo" becomes "0150"; this branch does not test whether
                ' the zip is numeric.
                If Len(sE_Zip) <> 4 Then
                    'Pad zero foren OSLO
                    If Len(sE_Zip) = 3 And UCase(Left(sE_City, 3)) = "OSL" Then
                        sE_Zip = "0" & sE_Zip
                        bZipOK = True
                    Else
                        bZipOK = False
                    End If
                Else
                    bZipOK = IsNumeric(sE_Zip)
                End If
                ' A bad postcode shows a blocking message box and marks the whole import as
                ' failed, not just this line.
                If bZipOK = False Then
                    MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", vbOKOnly, "Feil postnummer")
                    bNOTOK = True
                End If

                bOK = True

                bCr = True

                ' On failure, the remaining lines of oFile are skipped so the caller sees end of
                ' stream, and "ERROR" is returned as the buffer.
                If bNOTOK Then
                    Do Until oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            End If
            If bOK Then

                If bProfileInUse Then
                    ' Unlike the XML readers, this passes the current I_Account to CheckAccountNo.
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If
            If bCr Then

                ' oInvoice.Import reads from sImportLineBuffer, and possibly oFile, and returns
                ' the line that should be processed next. The payment amount is then copied from
                ' the invoice it filled.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                'Added 05.10.2012
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                'End 05.10.2012
                nMON_InvoiceAmount = oInvoice.MON_InvoiceAmount
                bContinue = True
            End If

            ' When the stream has ended and Import left an empty buffer, there is no further line
            ' to hand back.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop

        ' The caller receives the next unread line, an empty string at end of file, or "ERROR".
        ReadMitavioMediaExcel = sImportLineBuffer

    End Function

End Class
