' Reads one semicolon-delimited payment record from the import line buffer into this payment's
' fields. It then hands the same text stream and profile to a new invoice, which imports its own
' lines and returns the next unread line. The stream and the profile must be set through objFile
' and VB_Profile before the read runs, because both the payment and its invoice read from them.
' Option Compare Text makes the string tests below case-insensitive, so "ach" matches "ACH".
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.ServiceModel

Partial Public Class Payment

    ' Local variables to hold property values

    Friend WriteOnly Property objFile() As Scripting.TextStream
        Set(ByVal Value As Scripting.TextStream)
            ' This stream is passed on unchanged to each invoice, so the payment and its invoices
            ' advance through one shared position in the file.
            oFile = Value
        End Set
    End Property

    Public Property VB_Profile() As Profile
        Get
            ' The same profile object is given to each invoice and passed to CheckAccountNo when a
            ' profile is in use.
            VB_Profile = oProfile
        End Get
        Set(ByVal Value As Profile)
            oProfile = Value
        End Set
    End Property
    Private Function ReadZenmeTro_TBIW_Standard() As String

        Dim oInvoice As Invoice
        ' Guards the loop: the payment fields are parsed only on the first pass, and the next pass
        ' leaves the loop, so one invoice at most is added.
        Dim bFirstInvoiceAdded As Boolean
        Dim sPayType As String

        bFirstInvoiceAdded = False
        bCancel = False

        'Loop through the file, line for line
        Do While True

            ' Reset on every pass so that an invoice is added only on a pass that parsed the
            ' payment fields.
            Dim bImportSuccessful As Boolean = False

            If Not bFirstInvoiceAdded Then
                sPayType = xDelim(sImportLineBuffer, ";", 1, """")
                Select Case sPayType
                    Case "ACH"
                        Me.sPayType = "M"
                        Me.sPayCode = "200"
                    Case "Salary"
                        Me.sPayType = "S"
                        Me.sPayCode = "203"
                    Case "FI"
                        Me.sPayType = "D"
                        Me.sPayCode = "301"
                    Case Else
                        Me.sPayType = "I"
                        Me.sPayCode = "150"
                End Select
                ' Field 3 with spaces and dots removed, so "1234.56 78901" becomes "12345678901".
                Me.sI_Account = Replace(Replace(xDelim(sImportLineBuffer, ";", 3, """"), " ", ""), ".", "")

                ' Only the exact value "0" means no cheque; any other value, including an empty
                ' field, becomes SendToReceiver.
                If xDelim(sImportLineBuffer, ";", 4, """") = "0" Then '0=No cheque
                    eCheque = BabelFiles.ChequeType.noCheque
                Else
                    eCheque = BabelFiles.ChequeType.SendToReceiver
                End If

                Me.sREF_Own = xDelim(sImportLineBuffer, ";", 5, """")

                Me.sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 6, """")
                ' The single currency in field 6 is used for the invoice, transfer and account
                ' currency alike.
                Me.sMON_TransferCurrency = Me.sMON_InvoiceCurrency
                Me.sMON_AccountCurrency = Me.sMON_InvoiceCurrency

                ' The date is set only when field 7 is exactly 10 characters: year from characters
                ' 1-4, month from 6-7 and day from 9-10, with any separators. Otherwise
                ' dDate_Payment keeps its earlier value.
                If Len(xDelim(sImportLineBuffer, ";", 7, """")) = 10 Then
                    Me.dDate_Payment = DateSerial(Int(CDbl(Left(xDelim(sImportLineBuffer, ";", 7, """"), 4))), Int(CDbl(Mid(xDelim(sImportLineBuffer, ";", 7, """"), 6, 2))), Int(CDbl(Right(xDelim(sImportLineBuffer, ";", 7, """"), 2))))
                End If

                ' CDbl raises an error on an empty or non-numeric field; only a value equal to 1
                ' turns the flag on. The same rule applies to fields 9 and 10.
                If CDbl(xDelim(sImportLineBuffer, ";", 8, """")) = 1 Then
                    bPriority = True
                Else
                    bPriority = False
                End If

                If CDbl(xDelim(sImportLineBuffer, ";", 9, """")) = 1 Then
                    bMON_ChargeMeDomestic = True
                Else
                    bMON_ChargeMeDomestic = False
                End If

                If CDbl(xDelim(sImportLineBuffer, ";", 10, """")) = 1 Then
                    bMON_ChargeMeAbroad = True
                Else
                    bMON_ChargeMeAbroad = False
                End If

                Me.sNOTI_NotificationMessageToBank = xDelim(sImportLineBuffer, ";", 13, """")
                Me.iNOTI_NotificationParty = 1

                ' Val reads only a dot as the decimal mark, so a comma is swapped first: "7,25"
                ' gives 7.25. An empty field gives 0.
                Me.nERA_ExchRateAgreed = Val(Replace(xDelim(sImportLineBuffer, ";", 14, """"), ",", "."))
                Me.sERA_DealMadeWith = xDelim(sImportLineBuffer, ";", 15, """")
                If Len(xDelim(sImportLineBuffer, ";", 16, """")) = 10 Then
                    Me.dERA_Date = DateSerial(Int(CDbl(Left(xDelim(sImportLineBuffer, ";", 16, """"), 4))), Int(CDbl(Mid(xDelim(sImportLineBuffer, ";", 16, """"), 6, 2))), Int(CDbl(Right(xDelim(sImportLineBuffer, ";", 16, """"), 2))))
                End If
                Me.sFRW_ForwardContractNo = xDelim(sImportLineBuffer, ";", 17, """")
                ' The name and address lines replace earlier values only when the trimmed name in
                ' field 18 is not blank.
                If Len(Trim(xDelim(sImportLineBuffer, ";", 18, """"))) > 0 Then
                    Me.sI_Name = xDelim(sImportLineBuffer, ";", 18, """")
                    Me.sI_Adr1 = xDelim(sImportLineBuffer, ";", 19, """")
                    Me.sI_Adr2 = xDelim(sImportLineBuffer, ";", 20, """")
                    Me.sI_Adr3 = xDelim(sImportLineBuffer, ";", 21, """")
                End If

                ' This tests the local raw field 1, not Me.sPayType. ACH and Salary records take
                ' the beneficiary name from field 45 and the code from field 46, with no address
                ' lines. Other records use fields 23-26 and 32.
                If sPayType = "ACH" Or sPayType = "Salary" Then
                    Me.sE_Name = xDelim(sImportLineBuffer, ";", 45, """")
                Else
                    Me.sE_Name = xDelim(sImportLineBuffer, ";", 23, """")
                    Me.sE_Adr1 = xDelim(sImportLineBuffer, ";", 24, """")
                    Me.sE_Adr2 = xDelim(sImportLineBuffer, ";", 25, """")
                    Me.sE_Adr3 = xDelim(sImportLineBuffer, ";", 26, """")
                End If

                Me.sBANK_Name = xDelim(sImportLineBuffer, ";", 27, """")
                Me.sBANK_Adr1 = xDelim(sImportLineBuffer, ";", 28, """")
                Me.sBANK_Adr2 = xDelim(sImportLineBuffer, ";", 29, """")
                Me.sBANK_Adr3 = xDelim(sImportLineBuffer, ";", 30, """")
                ' Two-letter branch codes map to branch types; an empty code and any unknown code
                ' both give NoBranchType.
                Select Case xDelim(sImportLineBuffer, ";", 31, """")
                    Case ""
                        Me.eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType
                    Case "SW"
                        Me.eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                    Case "FW"
                        Me.eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                    Case "SC"
                        Me.eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                    Case "BL"
                        Me.eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                    Case "CH"
                        Me.eBANK_BranchType = BabelFiles.BankBranchType.Chips
                    Case "ZA"
                        Me.eBANK_BranchType = BabelFiles.BankBranchType.ZASortCode
                    Case Else
                        Me.eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType
                End Select

                If sPayType = "ACH" Or sPayType = "Salary" Then
                    Me.sBANK_SWIFTCode = xDelim(sImportLineBuffer, ";", 46, """")
                Else
                    Me.sBANK_SWIFTCode = xDelim(sImportLineBuffer, ";", 32, """")
                End If
                Me.sE_Account = xDelim(sImportLineBuffer, ";", 33, """")

                ' Field 34 uses the same code mapping for the correspondent bank.
                Select Case xDelim(sImportLineBuffer, ";", 34, """")
                    Case ""
                        Me.eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.NoBranchType
                    Case "SW"
                        Me.eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SWIFT
                    Case "FW"
                        Me.eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Fedwire
                    Case "SC"
                        Me.eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SortCode
                    Case "BL"
                        Me.eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Bankleitzahl
                    Case "CH"
                        Me.eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.Chips
                    Case "ZA"
                        Me.eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.ZASortCode
                    Case Else
                        Me.eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.NoBranchType
                End Select
                Me.sBANK_SWIFTCodeCorrBank = xDelim(sImportLineBuffer, ";", 35, """")
                Me.sBANK_NameAddressCorrBank1 = xDelim(sImportLineBuffer, ";", 36, """")
                Me.sBANK_NameAddressCorrBank2 = xDelim(sImportLineBuffer, ";", 37, """")
                Me.sBANK_NameAddressCorrBank3 = xDelim(sImportLineBuffer, ";", 38, """")
                Me.sBANK_NameAddressCorrBank4 = xDelim(sImportLineBuffer, ";", 39, """")

                Me.sNOTI_NotificationIdent = xDelim(sImportLineBuffer, ";", 41, """")
                Me.sNOTI_NotificationMessageToBank = xDelim(sImportLineBuffer, ";", 42, """")
                Me.iNOTI_NotificationParty = 2

                sFormatType = "ZenmeTro_TBIW_Standard"
                bImportSuccessful = True

                If bCancel Then
                    Do While Not oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If

                ' For FI payments, the account read from field 33 is replaced by what SplitFI
                ' returns for part 1 of that field.
                If sPayType = "FI" Then
                    Me.sE_Account = SplitFI(xDelim(sImportLineBuffer, ";", 33, """"), 1)
                End If

            Else
                Exit Do
            End If

            If bProfileInUse Then
                ' Chooses the output file ID from the account and own reference under the active
                ' profile.
                iFilenameOut_ID = CheckAccountNo(Me.I_Account, Me.sREF_Own, oProfile, False)
            End If

            'rutine for eventuelt å legge til flere Invoices
            If bImportSuccessful Then
                ' The invoice is given the shared stream and profile. Import consumes the invoice
                ' lines and returns the next unprocessed line, which becomes the buffer for
                ' whatever reads next.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFirstInvoiceAdded = True
            End If

            ' Leaves at once when the stream is finished and nothing is left in the buffer;
            ' otherwise the next pass leaves at the Else branch.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then Exit Do
            End If

        Loop 'for hele filen

        ' Runs after the invoice import so that the payment amount reflects the invoice just
        ' added.
        AddInvoiceAmountOnPayment()

        ' Returns the line that follows this payment's records, so the caller starts the next
        ' record from it.
        ReadZenmeTro_TBIW_Standard = sImportLineBuffer

    End Function

End Class
