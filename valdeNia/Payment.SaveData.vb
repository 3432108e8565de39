Option Strict Off
Option Explicit On

Partial Public Class Payment

    ''' <summary>
    ''' Writes this payment to the database through the shared OleDb command, then passes the same
    ''' command and keys to each invoice. The flags pick one of three modes. The first is a full
    ''' INSERT of a new row keyed by the profile's Company_ID, lBabelFile_ID, lBatch_ID and lMyID.
    ''' The second updates only name, address and ExtraD fields. The third updates the matching
    ''' fields, then deletes the payment's Freetext and Invoice rows so the invoices can be written
    ''' again. Returns True when there is nothing more to save; otherwise it returns the result of
    ''' the last invoice saved.
    ''' </summary>
    Public Function SaveData(ByVal bSQLServer As Boolean, ByRef myBBDBConnectionAccess As System.Data.OleDb.OleDbConnection, ByRef myBBDB_AccessCommand As System.Data.OleDb.OleDbCommand, ByRef bMatchedItemsOnly As Boolean, ByRef lBabelFile_ID As Integer, ByRef lBatch_ID As Integer, ByRef lMyID As Integer, ByRef bSaveOnlyThisPayment As Boolean, ByRef bSaveOnlyNameAndAddress As Boolean, ByRef bUseCommitAgainstBBDB As Boolean) As Boolean
        Dim dC As String
        Dim sSaveMySQL As String = ""
        Dim lCount As Integer
        Dim oMyInvoice As valdeNia.Invoice
        ' bSaved decides whether the invoice loop at the end runs. Only two cases set it to False:
        ' the name-and-address update and the skipped unmatched payment.
        Dim bSaved As Boolean = True
        Dim nDeletedRows As Integer

        ' Every failure jumps to SaveData_Error, including the Err.Raise calls below. The handler
        ' raises it again as error 999 with the SQL text being built at that moment.
        On Error GoTo SaveData_Error

        ' When bSaveOnlyThisPayment is False the payment is new and gets a fresh INSERT. Otherwise
        ' the row already exists and is found by PaymentCounter, BabelFile_ID and VB_ClientNo.
        If Not bSaveOnlyThisPayment Then

            ' 01.09.2010 - Removed Function AddMe in Column class
            ' Changed to oCargo.LastPayment_ID = oCargo.LastPayment_ID + 1
            If Not oCargo Is Nothing Then
                ' The cargo's LastPayment_ID counter goes up by one for each payment inserted. It
                ' moves before the SQL runs, so it has advanced even if the insert then fails.
                ' With no oCargo this step is skipped.
                oCargo.LastPayment_ID = oCargo.LastPayment_ID + 1
            End If

            ' XOKNET 12.07.2013 - Added E_Social_Security_Number
            sSaveMySQL = "INSERT INTO Payment(Company_ID, Babelfile_ID, Batch_ID, Payment_ID, " & _
            "StatusCode, StatusText, Cancel, DATE_Payment, " & _
            "MON_TransferredAmount, AmountSetInvoice, AmountSetTransferred, MON_TransferCurrency, " & _
            "MON_OriginallyPaidAmount, MON_OriginallyPaidCurrency, " & _
            "REF_Own, REF_Bank1, REF_Bank2, FormatType, " & _
            "E_Account, E_AccountPrefix, E_AccountSuffix, E_Name, E_OrgNo, " & _
            "E_Adr1, E_Adr2, E_Adr3, E_Zip, " & _
            "E_City, E_CountryCode, DATE_Value, Priority, " & _
            "I_Client, Text_E_Statement, Text_I_Statement, Cheque, " & _
            "ToOwnAccount, PayCode, PayType, I_Account, " & _
            "I_Name, I_Adr1, I_Adr2, I_Adr3, " & _
            "I_Zip, I_City, I_CountryCode, Structured, " & _
            "VB_ClientNo, ExtraD1, ExtraD2, ExtraD3, " & _
            "ExtraD4, ExtraD5, MON_LocalAmount, MON_LocalCurrency, " & _
            "MON_AccountAmount, MON_AccountCurrency, MON_InvoiceAmount, MON_InvoiceCurrency, " & _
            "MON_EuroAmount, MON_AccountExchRate, MON_LocalExchRate, MON_EuroExchRate, " & _
            "MON_LocalExchRateSet, " & _
            "MON_ChargesAmount, MON_ChargesCurrency, MON_ChargesAmountAbroad, MON_ChargeMeDomestic, MON_ChargeMeAbroad, " & _
            "ERA_ExchRateAgreed, ERA_DealMadeWith, FRW_ForwardContractRate, FRW_ForwardContractNo, " & _
            "NOTI_NotificationMessageToBank, NOTI_NotificationType, NOTI_NotificationParty, NOTI_NotificationAttention, " & _
            "NOTI_NotificationIdent, BANK_SWIFTCode, BANK_BranchNo, BANK_Name, " & _
            "BANK_Adr1, BANK_Adr2, BANK_Adr3, BANK_CountryCode, " & _
            "BANK_BranchType, " & _
            "BANK_SWIFTCodeCorrBank, ExtraI1, ExtraI2, ExtraI3, " & _
            "ImportFormat, FilenameOut_ID, StatusSplittedFreetext, Exported, DnBNORTBIPayType, " & _
            "VoucherNo, VoucherType, MATCH_Matched, Unique_PaymentID, "

            ' XokNET 0f03.2017
            ' Not allways updating Unique_ERPID
            If EmptyString(sUnique_ERPID) Then
                ' The column list and the VALUES list must branch on the same test. When
                ' sUnique_ERPID is empty, Unique_ERPID is left out of the INSERT entirely;
                ' otherwise its value is added right after Unique_PaymentID.
                sSaveMySQL = sSaveMySQL & "MATCH_MatchingIDAgainstObservationAccount, "
            Else
                sSaveMySQL = sSaveMySQL & "Unique_ERPID, MATCH_MatchingIDAgainstObservationAccount, "
            End If
            ' The column order here must match, one for one, the order in which values are
            ' appended below. A new column needs its value added at the same position, or the
            ' INSERT fails or puts fields in the wrong columns.
            sSaveMySQL = sSaveMySQL & "HowMatched, " & _
                "MATCH_UseOriginalAmountInMatching, SpecialMark, DoNotShow, KIDPayment, REF_EndToEnd, PurposeCode, UltimateE_Name, UltimateI_Name, CategoryPurposeCode, Match_Note, Ref_Own_PelnoVikGenerated, IsSEPA, " & _
                "ToSpecialReport, ProfileInUse, DATE_Initiated, " & _
                "UltimateE_Adr1, UltimateE_Adr2, UltimateE_Adr3, " & _
                "UltimateE_City, UltimateE_Zip, UltimateE_CountryCode, " & _
                "UltimateI_Adr1, UltimateI_Adr2, UltimateI_Adr3, " & _
                "UltimateI_City, UltimateI_Zip, UltimateI_CountryCode, " & _
                "e_Social_Security_Number" & _
                ") "

            ' Numbers go through Str, which always uses a period as the decimal separator and puts
            ' a leading space before non-negative values. Trim$ strips that space, so Str(1234.5)
            ' becomes "1234.5" whatever the machine's locale.
            sSaveMySQL = sSaveMySQL & "VALUES(" & Trim$(Str(oProfile.Company_ID)) & ", " & Trim$(Str(lBabelFile_ID))

            sSaveMySQL = sSaveMySQL & ", " & Trim$(Str(lBatch_ID)) & ", " & Trim$(Str(lMyID))

            ' Each text value is wrapped in single quotes. Each appending line starts by closing
            ' the previous value's quote, so the quote pairs span line boundaries.
            sSaveMySQL = sSaveMySQL & ", '" & EscapeSqlText(sStatusCode) & "', '" & EscapeSqlText(sStatusText)

            ' For SQL Server a Boolean is written as its negation: True converts to -1 in VB, so
            ' -True gives 1 and -False gives 0. The other branch passes the same Booleans through
            ' Str instead.
            If bSQLServer Then
                sSaveMySQL = sSaveMySQL & "', " & -bCancel & ", '" & DateToString(dDate_Payment)
                sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(nMON_TransferredAmount)) & ", " & -bAmountSetInvoice
                sSaveMySQL = sSaveMySQL & ", " & -bAmountSetTransferred & ", '" & sMON_TransferCurrency
            Else
                sSaveMySQL = sSaveMySQL & "', " & Str(bCancel) & ", '" & DateToString(dDate_Payment)
                sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(nMON_TransferredAmount)) & ", " & Str(bAmountSetInvoice)
                sSaveMySQL = sSaveMySQL & ", " & Str(bAmountSetTransferred) & ", '" & sMON_TransferCurrency
            End If

            sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(nMON_OriginallyPaidAmount)) & ", '" & sMON_OriginallyPaidCurrency
            ' After ReplaceIllegalCharactersInString, values are cut to fixed lengths: references
            ' to 50 characters, names and addresses to 70, the org number to 15, zip to 8, city to
            ' 35 and country code to 2. A longer value loses its tail, e.g. a 40-character city
            ' keeps its first 35.
            sSaveMySQL = sSaveMySQL & "', '" & Left$(ReplaceIllegalCharactersInString(sREF_Own), 50) & "', '" & Left$(ReplaceIllegalCharactersInString(sREF_Bank1), 50)
            sSaveMySQL = sSaveMySQL & "', '" & Left$(ReplaceIllegalCharactersInString(sREF_Bank2), 50) & "', '" & sFormatType
            ' The receiver's account is cut to 35 characters and then passed to EscapeSqlText.
            ' Prefix and suffix are escaped at full length.
            sSaveMySQL = sSaveMySQL & "', '" & EscapeSqlText(Left$(sE_Account, 35)) & "', '" & EscapeSqlText(sE_AccountPrefix)
            sSaveMySQL = sSaveMySQL & "', '" & EscapeSqlText(sE_AccountSuffix) & "', '" & Left$(ReplaceIllegalCharactersInString(sE_Name), 70)
            sSaveMySQL = sSaveMySQL & "', '" & Left$(ReplaceIllegalCharactersInString(sE_OrgNo), 15) & "', '" & Left$(ReplaceIllegalCharactersInString(sE_Adr1), 70)
            sSaveMySQL = sSaveMySQL & "', '" & Left$(ReplaceIllegalCharactersInString(sE_Adr2), 70) & "', '" & Left$(ReplaceIllegalCharactersInString(sE_Adr3), 70)
            sSaveMySQL = sSaveMySQL & "', '" & Left$(sE_Zip, 8) & "', '" & Left$(ReplaceIllegalCharactersInString(sE_City), 35)
            sSaveMySQL = sSaveMySQL & "', '" & Left$(sE_CountryCode, 2)

            If bSQLServer Then
                ' The value date follows the same quoted date pattern as DATE_Payment, and
                ' bPriority follows the Boolean rule above.
                sSaveMySQL = sSaveMySQL & "', '" & DateToString(dDATE_Value) & "', " & -bPriority
            Else
                sSaveMySQL = sSaveMySQL & "', '" & DateToString(dDATE_Value) & "', " & Str(bPriority)
            End If

            sSaveMySQL = sSaveMySQL & ", '" & sI_Client & "', '" & Left$(ReplaceIllegalCharactersInString(sText_E_Statement), 50)
            ' eCheque is appended unquoted as a number, as are eBANK_BranchType and eMATCH_Matched
            ' further down.
            sSaveMySQL = sSaveMySQL & "', '" & Left$(ReplaceIllegalCharactersInString(sText_I_Statement), 255) & "', " & eCheque

            If bSQLServer Then
                sSaveMySQL = sSaveMySQL & ", " & -bToOwnAccount & ", '" & sPayCode
            Else
                sSaveMySQL = sSaveMySQL & ", " & Str(bToOwnAccount) & ", '" & sPayCode
            End If
            sSaveMySQL = sSaveMySQL & "', '" & sPayType & "', '" & EscapeSqlText(sI_Account) & "', '" & Left$(ReplaceIllegalCharactersInString(sI_Name), 70)
            sSaveMySQL = sSaveMySQL & "', '" & Left$(ReplaceIllegalCharactersInString(sI_Adr1), 70) & "', '" & Left$(ReplaceIllegalCharactersInString(sI_Adr2), 70)
            sSaveMySQL = sSaveMySQL & "', '" & Left$(ReplaceIllegalCharactersInString(sI_Adr3), 70) & "', '" & Left$(sI_Zip, 8)
            sSaveMySQL = sSaveMySQL & "', '" & Left$(ReplaceIllegalCharactersInString(sI_City), 35)

            If bSQLServer Then
                sSaveMySQL = sSaveMySQL & "', '" & Left$(sI_CountryCode, 2) & "', " & -bStructured
            Else
                sSaveMySQL = sSaveMySQL & "', '" & Left$(sI_CountryCode, 2) & "', " & Str(bStructured)
            End If

            ' VB_ClientNo is cut to 15 characters before escaping. ExtraD1 to ExtraD5 are escaped
            ' but not shortened.
            sSaveMySQL = sSaveMySQL & ", '" & EscapeSqlText(Left$(sVB_ClientNo, 15)) & "', '" & EscapeSqlText(sExtraD1)
            sSaveMySQL = sSaveMySQL & "', '" & EscapeSqlText(sExtraD2) & "', '" & EscapeSqlText(sExtraD3)
            sSaveMySQL = sSaveMySQL & "', '" & EscapeSqlText(sExtraD4) & "', '" & EscapeSqlText(sExtraD5)
            ' Each amount is paired with its currency code. The currency codes are inserted as
            ' given.
            sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(nMON_LocalAmount)) & ", '" & sMON_LocalCurrency
            sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(nMON_AccountAmount)) & ", '" & sMON_AccountCurrency
            sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(nMON_InvoiceAmount)) & ", '" & sMON_InvoiceCurrency
            sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(nMON_EuroAmount)) & ", " & Trim$(Str(nMON_AccountExchRate))
            sSaveMySQL = sSaveMySQL & ", " & Trim$(Str(nMON_LocalExchRate)) & ", " & Trim$(Str(nMON_EuroExchRate))


            If bSQLServer Then
                sSaveMySQL = sSaveMySQL & ", " & -bMON_LocalExchRateSet
                sSaveMySQL = sSaveMySQL & ", " & Trim$(Str(nMON_ChargesAmount)) & ", '" & sMON_ChargesCurrency
                sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(nMON_ChargesAmountAbroad))
                sSaveMySQL = sSaveMySQL & ", " & -bMON_ChargeMeDomestic & ", " & -bMON_ChargeMeAbroad
            Else
                sSaveMySQL = sSaveMySQL & ", " & Str(bMON_LocalExchRateSet)
                sSaveMySQL = sSaveMySQL & ", " & Trim$(Str(nMON_ChargesAmount)) & ", '" & sMON_ChargesCurrency
                sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(nMON_ChargesAmountAbroad))
                sSaveMySQL = sSaveMySQL & ", " & Str(bMON_ChargeMeDomestic) & ", " & Str(bMON_ChargeMeAbroad)
            End If

            ' Notification and bank fields follow. Bank name and address lines are cut to 35
            ' characters and the bank country code to 2.
            sSaveMySQL = sSaveMySQL & ", " & Trim$(Str(nERA_ExchRateAgreed)) & ", '" & sERA_DealMadeWith
            sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(nFRW_ForwardContractRate)) & ", '" & sFRW_ForwardContractNo
            sSaveMySQL = sSaveMySQL & "', '" & sNOTI_NotificationMessageToBank & "', '" & sNOTI_NotificationType
            sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(iNOTI_NotificationParty)) & ", '" & sNOTI_NotificationAttention
            sSaveMySQL = sSaveMySQL & "', '" & sNOTI_NotificationIdent & "', '" & sBANK_SWIFTCode
            sSaveMySQL = sSaveMySQL & "', '" & sBANK_BranchNo & "', '" & Left$(ReplaceIllegalCharactersInString(sBANK_Name), 35)
            sSaveMySQL = sSaveMySQL & "', '" & Left$(ReplaceIllegalCharactersInString(sBANK_Adr1), 35) & "', '" & Left$(ReplaceIllegalCharactersInString(sBANK_Adr2), 35)
            sSaveMySQL = sSaveMySQL & "', '" & Left$(ReplaceIllegalCharactersInString(sBANK_Adr3), 35) & "', '" & Left$(sBANK_CountryCode, 2)
            sSaveMySQL = sSaveMySQL & "', " & eBANK_BranchType
            sSaveMySQL = sSaveMySQL & ", '" & sBANK_SWIFTCodeCorrBank & "', '" & sExtraI1
            sSaveMySQL = sSaveMySQL & "', '" & sExtraI2 & "', '" & sExtraI3
            sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(iImportFormat)) & ", " & Trim$(Str(iFilenameOut_ID))

            If bSQLServer Then
                ' iStatusSplittedFreetext uses ToString rather than Str, so it has no leading
                ' space to trim.
                sSaveMySQL = sSaveMySQL & ", " & iStatusSplittedFreetext.ToString & ", " & -bExported
            Else
                sSaveMySQL = sSaveMySQL & ", " & iStatusSplittedFreetext.ToString & ", " & Str(bExported)
            End If
            sSaveMySQL = sSaveMySQL & ", '" & sDnBNORTBIPayType
            sSaveMySQL = sSaveMySQL & "', '" & sVoucherNo
            sSaveMySQL = sSaveMySQL & "', '" & sVoucherType
            sSaveMySQL = sSaveMySQL & "', " & Trim$(Str(eMATCH_Matched))

            ' All tables must have a Unique_PaymentID (pub. 15.11-2016)
            sSaveMySQL = sSaveMySQL & ", " & nUnique_PaymentID.ToString

            ' XokNET 0f03.2017
            ' Not allways updating Unique_ERPID
            If EmptyString(sUnique_ERPID) Then
                ' This matches the column branch above: the trimmed ERP ID comes first only when
                ' present, followed by the trimmed observation-account matching ID.
                sSaveMySQL = sSaveMySQL & ", '" & Trim$(sMATCH_MatchingIDAgainstObservationAccount)
            Else
                sSaveMySQL = sSaveMySQL & ", '" & Trim$(sUnique_ERPID) & "', '" & Trim$(sMATCH_MatchingIDAgainstObservationAccount)
            End If
            If bSQLServer Then
                ' HowMatched keeps the last 250 characters rather than the first: a 300-character
                ' text keeps characters 51 to 300.
                sSaveMySQL = sSaveMySQL & "', '" & Right$(Trim$(ReplaceIllegalCharactersInString(sMATCH_HowMatched)), 250)
                sSaveMySQL = sSaveMySQL & "', " & -bMATCH_UseOriginalAmountInMatching & ", " & -bSpecialMark & ", " & -bDoNotShow
                ' KIDPayment is not a stored flag. It is derived from sPayCode through
                ' IsKIDPayment at save time and written as 1 or 0 for SQL Server, or through
                ' Str(True) or Str(False) otherwise.
                If IsKIDPayment(sPayCode) Then
                    sSaveMySQL = sSaveMySQL & ", 1"
                Else
                    sSaveMySQL = sSaveMySQL & ", 0"
                End If

            Else
                sSaveMySQL = sSaveMySQL & "', '" & Right$(Trim$(ReplaceIllegalCharactersInString(sMATCH_HowMatched)), 250)
                sSaveMySQL = sSaveMySQL & "', " & Str(bMATCH_UseOriginalAmountInMatching) & ", " & Str(bSpecialMark) & ", " & Str(bDoNotShow)
                If IsKIDPayment(sPayCode) Then
                    sSaveMySQL = sSaveMySQL & ", " & Str(True)
                Else
                    sSaveMySQL = sSaveMySQL & ", " & Str(False)
                End If
            End If
            ' From here on each value closes its own quote on the same line, unlike the lines
            ' above.
            sSaveMySQL = sSaveMySQL & ", '" & Trim(sREF_EndToEnd) & "'" 'Added XOKNET 23.08.2011
            sSaveMySQL = sSaveMySQL & ", '" & Trim(sPurposeCode) & "'"

            sSaveMySQL = sSaveMySQL & ", '" & Left$(ReplaceIllegalCharactersInString(Trim$(sUltimateE_Name)), 70) & "'" 'Added UltimateE_Name, XOKNET 19.08.2016
            sSaveMySQL = sSaveMySQL & ", '" & Left$(ReplaceIllegalCharactersInString(Trim$(sUltimateI_Name)), 70) & "'" 'Added UltimateI_Name, XOKNET 19.08.2016

            sSaveMySQL = sSaveMySQL & ", '" & Trim(sCategoryPurposeCode) & "'"
            sSaveMySQL = sSaveMySQL & ", '" & Trim(sMatch_Note) & "'"
            sSaveMySQL = sSaveMySQL & ", '" & Trim(sRef_Own_PelnoVikGenerated) & "'"
            If bSQLServer Then
                sSaveMySQL = sSaveMySQL & ", " & -bIsSEPA
                sSaveMySQL = sSaveMySQL & ", " & -bToSpecialReport
                sSaveMySQL = sSaveMySQL & ", " & -bProfileInUse
            Else
                sSaveMySQL = sSaveMySQL & ", " & Str(bIsSEPA)
                sSaveMySQL = sSaveMySQL & ", " & Str(bToSpecialReport)
                sSaveMySQL = sSaveMySQL & ", " & Str(bProfileInUse)
            End If
            sSaveMySQL = sSaveMySQL & ", '" & DateToString(dDATE_Initiated) & "'"

            ' The ultimate-party address fields are trimmed and passed through
            ' ReplaceIllegalCharactersInString but not cut to a length, while the E_ and I_
            ' addresses above are.
            sSaveMySQL = sSaveMySQL & ", '" & ReplaceIllegalCharactersInString(sUltimateE_Adr1.Trim) & "', '" & ReplaceIllegalCharactersInString(sUltimateE_Adr2.Trim) & "', '" & ReplaceIllegalCharactersInString(sUltimateE_Adr3.Trim) & "'"
            sSaveMySQL = sSaveMySQL & ", '" & ReplaceIllegalCharactersInString(sUltimateE_City.Trim) & "', '" & ReplaceIllegalCharactersInString(sUltimateE_Zip.Trim) & "', '" & sUltimateE_CountryCode.Trim & "'"

            sSaveMySQL = sSaveMySQL & ", '" & ReplaceIllegalCharactersInString(sUltimateI_Adr1.Trim) & "', '" & ReplaceIllegalCharactersInString(sUltimateI_Adr2.Trim) & "', '" & ReplaceIllegalCharactersInString(sUltimateI_Adr3.Trim) & "'"
            sSaveMySQL = sSaveMySQL & ", '" & ReplaceIllegalCharactersInString(sUltimateI_City.Trim) & "', '" & ReplaceIllegalCharactersInString(sUltimateI_Zip.Trim) & "', '" & sUltimateI_CountryCode.Trim & "'"

            ' XokNET 12.07.2013 - Added E_Social_Security_Number
            sSaveMySQL = sSaveMySQL & ", '" & Left$(ReplaceIllegalCharactersInString(sE_Social_Security_Number), 20) & "'"

            ' End of table
            sSaveMySQL = sSaveMySQL & ")"

            ' The INSERT must affect exactly one row. Any other count raises error 14000 with the
            ' SQL text, which the handler then turns into error 999.
            myBBDB_AccessCommand.CommandText = sSaveMySQL
            lCount = myBBDB_AccessCommand.ExecuteNonQuery

            If lCount <> 1 Then
                Err.Raise(14000, "Payment", dC & vbCrLf & vbCrLf & "SQL: " & sSaveMySQL)
            Else

            End If
        Else
            'WE SAVE ONLY THIS PAYMENT, THE PAYMENT ALREADY EXISTS IN PELNOVIK
            If bSaveOnlyNameAndAddress Then
                ' XNET - 28.02.2013, IKKE BRUKT NOE STEDS!
                sSaveMySQL = "UPDATE Payment SET E_Name = '" & Left$(ReplaceIllegalCharactersInString(sE_Name), 35)
                ' In this mode names and address lines are cut to 35 characters instead of the 70
                ' used by the INSERT, and ExtraD1 to ExtraD3 are cut to 50.
                sSaveMySQL = sSaveMySQL & "', E_Adr1 = '" & Left$(ReplaceIllegalCharactersInString(sE_Adr1), 35)
                sSaveMySQL = sSaveMySQL & "', E_Adr2 = '" & Left$(ReplaceIllegalCharactersInString(sE_Adr2), 35)
                sSaveMySQL = sSaveMySQL & "', E_Adr3 = '" & Left$(ReplaceIllegalCharactersInString(sE_Adr3), 35)
                sSaveMySQL = sSaveMySQL & "', E_Zip = '" & Left$(ReplaceIllegalCharactersInString(sE_Zip), 8)
                sSaveMySQL = sSaveMySQL & "', E_City = '" & Left$(ReplaceIllegalCharactersInString(sE_City), 35)
                sSaveMySQL = sSaveMySQL & "', E_CountryCode = '" & sE_CountryCode
                'XOKNETNew 28.04.2015 Added this -> sVB_ClientNo is a unique number for the 10 first characters
                sSaveMySQL = sSaveMySQL & "', ExtraD1 = '" & Left$(ReplaceIllegalCharactersInString(sExtraD1), 50) & _
                                          "', ExtraD2 = '" & Left$(ReplaceIllegalCharactersInString(sExtraD2), 50) & _
                                          "', ExtraD3 = '" & Left$(ReplaceIllegalCharactersInString(sExtraD3), 50) & _
                                          "' WHERE PaymentCounter = "
                ' The row is located by PaymentCounter, BabelFile_ID and VB_ClientNo, not by the
                ' four ID keys the INSERT uses.
                sSaveMySQL = sSaveMySQL & nPaymentCounter.ToString & _
                             " AND BabelFile_ID = " & lBabelFile_ID.ToString
                sSaveMySQL = sSaveMySQL & " AND VB_ClientNo = '" & sVB_ClientNo & "'"
                ' With bSaved False the invoices are left untouched, and the function returns True
                ' once this update succeeds.
                bSaved = False
                myBBDB_AccessCommand.CommandText = sSaveMySQL
                ' Exactly one row must be updated; any other count raises error 14000.
                lCount = myBBDB_AccessCommand.ExecuteNonQuery
                If lCount <> 1 Then
                    Err.Raise(14000, "Payment", dC & vbCrLf & vbCrLf & "SQL: " & sSaveMySQL)
                Else

                End If
            Else
                'ONLY MATCHED PAYMENTS
                If bMatchedItemsOnly = True And eMATCH_Matched = BabelFiles.MatchStatus.NotMatched Then
                    'NO UPDATING
                    bSaved = False
                Else

                    ' This line is reached unless bMatchedItemsOnly is set and the payment is
                    ' NotMatched; in that case nothing is written, bSaved becomes False and the
                    ' function returns True. The update rewrites only the matching fields, E_Name,
                    ' ExtraD1, ExtraD3, PayCode and StatusCode. ExtraD2 and the address fields
                    ' keep their stored values.
                    sSaveMySQL = "UPDATE Payment SET Match_Matched = " & Trim$(Str(eMATCH_Matched))
                    sSaveMySQL = sSaveMySQL & ", MATCH_MatchingIDAgainstObservationAccount = '" & Trim$(sMATCH_MatchingIDAgainstObservationAccount)
                    sSaveMySQL = sSaveMySQL & "', MON_LocalExchRate = " & Trim$(Str(nMON_LocalExchRate))
                    If bSQLServer Then
                        sSaveMySQL = sSaveMySQL & ", MON_LocalExchRateSet = " & -bMON_LocalExchRateSet
                    Else
                        sSaveMySQL = sSaveMySQL & ", MON_LocalExchRateSet = " & Str(bMON_LocalExchRateSet)
                    End If
                    sSaveMySQL = sSaveMySQL & ", E_Name = '" & Left$(ReplaceIllegalCharactersInString(sE_Name), 35)
                    sSaveMySQL = sSaveMySQL & "', ExtraD1 = '" & Left$(ReplaceIllegalCharactersInString(sExtraD1), 50)
                    sSaveMySQL = sSaveMySQL & "', ExtraD3 = '" & Left$(ReplaceIllegalCharactersInString(sExtraD3), 50)
                    sSaveMySQL = sSaveMySQL & "', HowMatched = '" & Right$(Trim$(ReplaceIllegalCharactersInString(sMATCH_HowMatched)), 250)
                    If bSQLServer Then
                        sSaveMySQL = sSaveMySQL & "', MATCH_UseOriginalAmountInMatching = " & -bMATCH_UseOriginalAmountInMatching
                        sSaveMySQL = sSaveMySQL & ", SpecialMark = " & -bSpecialMark
                        sSaveMySQL = sSaveMySQL & ", DoNotShow = " & -bDoNotShow
                    Else
                        sSaveMySQL = sSaveMySQL & "', MATCH_UseOriginalAmountInMatching = " & Str(bMATCH_UseOriginalAmountInMatching)
                        sSaveMySQL = sSaveMySQL & ", SpecialMark = " & Str(bSpecialMark)
                        sSaveMySQL = sSaveMySQL & ", DoNotShow = " & Str(bDoNotShow)
                    End If
                    sSaveMySQL = sSaveMySQL & ", PayCode = '" & sPayCode
                    sSaveMySQL = sSaveMySQL & "', StatusCode = '" & EscapeSqlText(sStatusCode) & "' WHERE PaymentCounter = "
                    sSaveMySQL = sSaveMySQL & nPaymentCounter.ToString & " AND BabelFile_ID = " & lBabelFile_ID.ToString
                    sSaveMySQL = sSaveMySQL & " AND VB_ClientNo = '" & EscapeSqlText(sVB_ClientNo) & "'"

                    ' The update must hit exactly one row before the delete-and-recreate step
                    ' below runs.
                    myBBDB_AccessCommand.CommandText = sSaveMySQL
                    lCount = myBBDB_AccessCommand.ExecuteNonQuery
                    If lCount <> 1 Then
                        Err.Raise(14000, "Payment", dC & vbCrLf & vbCrLf & "SQL: " & sSaveMySQL)
                    Else

                    End If

                    ' We must delete the updated payment and invoices and recreate them:
                    ' First, find INDEX fields for this payment:

                    sSaveMySQL = "SELECT Company_ID, Babelfile_ID, Batch_ID, Payment_ID FROM Payment WHERE PaymentCounter = "
                    sSaveMySQL = sSaveMySQL & nPaymentCounter.ToString & _
                                 " AND BabelFile_ID = " & lBabelFile_ID.ToString
                    sSaveMySQL = sSaveMySQL & " AND VB_ClientNo = '" & EscapeSqlText(sVB_ClientNo) & "'"

                    myBBDB_AccessCommand.CommandText = sSaveMySQL
                    ' The key columns are read back from the stored row. lBabelFile_ID, lBatch_ID
                    ' and lMyID are ByRef, so the values read here replace the caller's values.
                    ' They are then used by the deletes and passed to each Invoice.SaveData.
                    Dim myReader As System.Data.OleDb.OleDbDataReader = myBBDB_AccessCommand.ExecuteReader
                    lCount = 0
                    If myReader.HasRows Then
                        Do While myReader.Read
                            lCount = lCount + 1
                            ' Column 0, Company_ID, is not read; the deletes use
                            ' oProfile.Company_ID instead.
                            lBabelFile_ID = myReader.GetInt32(1)
                            lBatch_ID = myReader.GetInt32(2)
                            lMyID = myReader.GetInt32(3)
                        Loop
                    Else
                        lCount = 0
                    End If
                    ' Both zero rows and several rows raise error 99999, which the handler
                    ' re-raises as 999. With several rows the loop would have kept only the last
                    ' row's keys.
                    If lCount <> 1 Then
                        Err.Raise(99999, , "An error occured when trying to save this payment")
                    End If

                    sSaveMySQL = "DELETE FROM [Freetext] WHERE Company_ID = "
                    sSaveMySQL = sSaveMySQL & Trim$(Str(oProfile.Company_ID)) & " AND BabelFile_ID = "
                    sSaveMySQL = sSaveMySQL & Trim$(Str(lBabelFile_ID)) & " AND Batch_ID = "
                    sSaveMySQL = sSaveMySQL & Trim$(Str(lBatch_ID)) & " AND Payment_ID = "
                    sSaveMySQL = sSaveMySQL & Trim$(Str(lMyID))

                    myBBDB_AccessCommand.CommandText = sSaveMySQL
                    ' The reader is closed before ExecuteNonQuery runs on the same command and
                    ' connection. OleDb does not run another statement on a connection while a
                    ' reader on it is open.
                    If Not myReader.IsClosed Then
                        myReader.Close()
                    End If

                    ' Deletes the Freetext rows for the payment's four keys. The returned count is
                    ' not checked, so finding no rows is not an error.
                    nDeletedRows = myBBDB_AccessCommand.ExecuteNonQuery

                    sSaveMySQL = "DELETE FROM Invoice WHERE Company_ID = "
                    sSaveMySQL = sSaveMySQL & Trim$(Str(oProfile.Company_ID)) & " AND BabelFile_ID = "
                    sSaveMySQL = sSaveMySQL & Trim$(Str(lBabelFile_ID)) & " AND Batch_ID = "
                    sSaveMySQL = sSaveMySQL & Trim$(Str(lBatch_ID)) & " AND Payment_ID = "
                    sSaveMySQL = sSaveMySQL & Trim$(Str(lMyID))

                    If Not myReader.IsClosed Then
                        myReader.Close()
                    End If

                    myBBDB_AccessCommand.CommandText = sSaveMySQL
                    ' Invoice rows are deleted so that the loop below, with bSaved still True,
                    ' inserts the current invoices again under the same keys.
                    nDeletedRows = myBBDB_AccessCommand.ExecuteNonQuery
                End If

            End If
        End If

        If bSaved = True Then

            lCount = 0
            ' A payment with no invoices returns True.
            If oInvoices.Count = 0 Then
                SaveData = True
            Else
                ' lCount restarts at 0 and numbers the invoices 1, 2, 3 and so on in collection
                ' order. Each call receives that number along with the payment's keys. SaveData
                ' keeps only the last call's result, so an earlier False is replaced by a later
                ' True.
                For Each oMyInvoice In Invoices
                    lCount = lCount + 1
                    SaveData = oMyInvoice.SaveData(bSQLServer, myBBDBConnectionAccess, myBBDB_AccessCommand, bMatchedItemsOnly, lBabelFile_ID, lBatch_ID, lMyID, lCount, bUseCommitAgainstBBDB)
                Next oMyInvoice
            End If
        Else
            ' Reached when bSaved is False: either only name and address were updated, or an
            ' unmatched payment was skipped.
            SaveData = True
        End If

        Exit Function

SaveData_Error:
        ' An error already numbered 999 is raised again unchanged, so its text is not wrapped
        ' twice. Any other error becomes 999 with source "Payment" and the current SQL text
        ' appended. That covers 14000 and 99999 above as well as database exceptions.
        If Err.Number = 999 Then
            Err.Raise(Err.Number, Err.Source, Err.Description)
        Else
            Err.Raise(999, "Payment", Err.Description & vbCrLf & vbCrLf & "SQL: " & sSaveMySQL)
        End If

    End Function


End Class
