' Loads one Payment from the current row of an OleDb payment reader the caller has already
' positioned, copying each column by its position into the payment's fields, then loads that
' payment's invoices from the Invoice table over the same connection. For each invoice row an
' Invoice is appended to oInvoices and fills itself from a second reader through
' Invoice.RetrieveData. When the query returns no rows, a single placeholder invoice is built from
' the payment's own amounts and text. The caller keeps ownership of the payment reader and the
' connection, and only the temporary invoice command and reader are released here. When
' bUseProfile is set, oProfile is handed to every invoice, and bProfileInUse records whether it
' was.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment



    ''' <summary>
    ''' Returns the success flag of the last invoice loaded, or True when the placeholder invoice is
    ''' created. Any exception is rethrown wrapped in a plain Exception. The invoice query is keyed
    ''' by the Payment_ID read from column 0 of the current payment row, while bSQLServer and
    ''' bOpenItemsOnly are only passed on to Invoice.RetrieveData.
    ''' </summary>
    Public Function RetrieveData(ByVal bSQLServer As Boolean, ByRef myBBDB_AccessPaymentReader As System.Data.OleDb.OleDbDataReader, ByRef myBBDB_AccessConnection As System.Data.OleDb.OleDbConnection, ByRef bOpenItemsOnly As Boolean, ByRef iCompanyNo As Short, ByRef lBabelFile_ID As Integer, ByRef lBatch_ID As Integer, ByRef lPayment_ID As Integer, ByRef bUseProfile As Boolean) As Boolean

        Dim oInvoice As Invoice
        Dim sInvoiceSQL As String
        Dim i As Integer
        ' Ordinal pointer into the payment row, advanced by one before each read. The sequence of
        ' reads below must match the column order of the caller's SELECT exactly, because
        ' inserting or moving a column there shifts every later field onto the wrong value or
        ' type.
        Dim lCounter As Integer
        ' Holds the outcome of the most recent invoice load. Each loop pass overwrites it, so the
        ' function's result reflects only the final invoice row.
        Dim bx As Boolean
        Dim sMySQL As String = ""
        Dim oTempCommand As System.Data.OleDb.OleDbCommand = Nothing
        Dim oTempReader As System.Data.OleDb.OleDbDataReader = Nothing
        Dim oFreetext As Freetext

        Try

            ' lCounter is still 0 here because an Integer local starts at zero, so column 0 is
            ' read twice: once into i for the invoice query, and again into nIndex.
            i = myBBDB_AccessPaymentReader.GetInt32(lCounter)
            lCounter = 0
            nIndex = CDbl(myBBDB_AccessPaymentReader.GetInt32(lCounter))

            lCounter = lCounter + 1
            ' Columns read without an IsDBNull check must never be NULL, since GetString,
            ' GetBoolean and similar typed getters throw on DBNull and the Catch below rewraps
            ' that error. Guarded columns simply leave the field's existing value in place when
            ' the column is NULL.
            sStatusCode = myBBDB_AccessPaymentReader.GetString(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sStatusText = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            bCancel = myBBDB_AccessPaymentReader.GetBoolean(lCounter)

            lCounter = lCounter + 1
            ' Dates are stored as text in the table and converted through vb_Utils.StringToDate,
            ' so the stored format must be one that helper accepts.
            dDate_Payment = vb_Utils.StringToDate(myBBDB_AccessPaymentReader.GetString(lCounter))

            lCounter = lCounter + 1
            ' Amount columns such as this one must hold a double-precision value, because
            ' GetDouble does not convert from other numeric types.
            nMON_TransferredAmount = CDbl(myBBDB_AccessPaymentReader.GetDouble(lCounter))

            lCounter = lCounter + 1
            bAmountSetInvoice = myBBDB_AccessPaymentReader.GetBoolean(lCounter)

            lCounter = lCounter + 1
            bAmountSetTransferred = myBBDB_AccessPaymentReader.GetBoolean(lCounter)

            lCounter = lCounter + 1
            sMON_TransferCurrency = myBBDB_AccessPaymentReader.GetString(lCounter)

            lCounter = lCounter + 1
            nMON_OriginallyPaidAmount = CDbl(myBBDB_AccessPaymentReader.GetDouble(lCounter))

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sMON_OriginallyPaidCurrency = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                ' References, names and address lines pass through
                ' vb_Utils.RetrieveIllegalCharactersInString before being stored. Codes, account
                ' numbers and some zip and city fields are copied exactly as read.
                sREF_Own = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sREF_Bank1 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sREF_Bank2 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If

            lCounter = lCounter + 1
            sFormatType = myBBDB_AccessPaymentReader.GetString(lCounter)

            lCounter = lCounter + 1
            ' sE_Account, like sFormatType above, is unguarded, so every payment row must carry a
            ' value in this column.
            sE_Account = myBBDB_AccessPaymentReader.GetString(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sE_AccountPrefix = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sE_AccountSuffix = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sE_Name = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sE_Adr1 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sE_Adr2 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sE_Adr3 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sE_OrgNo = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                ' The payee zip is copied as read, without the character helper that the
                ' neighbouring name and address columns use.
                sE_Zip = (myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sE_City = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            sE_CountryCode = myBBDB_AccessPaymentReader.GetString(lCounter)

            lCounter = lCounter + 1
            ' The value date is unguarded, unlike dDATE_Initiated further down, so a NULL here
            ' fails the whole load.
            dDATE_Value = vb_Utils.StringToDate(myBBDB_AccessPaymentReader.GetString(lCounter))

            lCounter = lCounter + 1
            bPriority = myBBDB_AccessPaymentReader.GetBoolean(lCounter)

            lCounter = lCounter + 1
            sI_Client = myBBDB_AccessPaymentReader.GetString(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sText_E_Statement = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sText_I_Statement = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If

            lCounter = lCounter + 1
            ' The cheque column must be a one-byte type for GetByte to succeed. CType onto an enum
            ' performs no range check, so any byte value is kept as is.
            eCheque = CType(myBBDB_AccessPaymentReader.GetByte(lCounter), BabelFiles.ChequeType)

            lCounter = lCounter + 1
            bToOwnAccount = myBBDB_AccessPaymentReader.GetBoolean(lCounter)

            lCounter = lCounter + 1
            sPayCode = myBBDB_AccessPaymentReader.GetString(lCounter)

            lCounter = lCounter + 1
            sPayType = myBBDB_AccessPaymentReader.GetString(lCounter)

            lCounter = lCounter + 1
            ' sI_Account is required, while the payer name and address columns that follow are
            ' optional.
            sI_Account = myBBDB_AccessPaymentReader.GetString(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sI_Name = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sI_Adr1 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sI_Adr2 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sI_Adr3 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sI_Zip = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                ' Payer city and country are copied as stored, whereas the payer name and address
                ' lines above pass through the character helper.
                sI_City = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sI_CountryCode = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            bStructured = myBBDB_AccessPaymentReader.GetBoolean(lCounter)

            lCounter = lCounter + 1
            sVB_ClientNo = myBBDB_AccessPaymentReader.GetString(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                ' The five ExtraD columns are optional free fields, and a NULL leaves the current
                ' field value untouched.
                sExtraD1 = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sExtraD2 = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sExtraD3 = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sExtraD4 = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sExtraD5 = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            ' Local, account, invoice and euro amounts plus the exchange rates are all unguarded
            ' doubles, so the payment row must supply each of them.
            nMON_LocalAmount = myBBDB_AccessPaymentReader.GetDouble(lCounter)

            lCounter = lCounter + 1
            sMON_LocalCurrency = myBBDB_AccessPaymentReader.GetString(lCounter)

            lCounter = lCounter + 1
            nMON_AccountAmount = myBBDB_AccessPaymentReader.GetDouble(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sMON_AccountCurrency = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            nMON_InvoiceAmount = myBBDB_AccessPaymentReader.GetDouble(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sMON_InvoiceCurrency = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            nMON_EuroAmount = myBBDB_AccessPaymentReader.GetDouble(lCounter)

            lCounter = lCounter + 1
            nMON_AccountExchRate = myBBDB_AccessPaymentReader.GetDouble(lCounter)
            lCounter = lCounter + 1
            nMON_LocalExchRate = myBBDB_AccessPaymentReader.GetDouble(lCounter)
            lCounter = lCounter + 1
            bMON_LocalExchRateSet = myBBDB_AccessPaymentReader.GetBoolean(lCounter)

            lCounter = lCounter + 1
            nMON_EuroExchRate = myBBDB_AccessPaymentReader.GetDouble(lCounter)

            lCounter = lCounter + 1
            ' The charges column may be stored either as a double or as an integer, so its OLE DB
            ' type name decides which getter to use. For example, a Double column reports
            ' DBTYPE_R8 and is read with GetDouble, while a Long Integer column reports a
            ' different name (DBTYPE_I4) and its Int32 value is widened into the Double field.
            ' Option Compare Text makes this string comparison case-insensitive.
            If myBBDB_AccessPaymentReader.GetDataTypeName(lCounter) = "DBTYPE_R8" Then
                nMON_ChargesAmount = myBBDB_AccessPaymentReader.GetDouble(lCounter)
            Else
                nMON_ChargesAmount = myBBDB_AccessPaymentReader.GetInt32(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sMON_ChargesCurrency = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            ' Both charge-bearer flags are required booleans.
            bMON_ChargeMeDomestic = myBBDB_AccessPaymentReader.GetBoolean(lCounter)
            lCounter = lCounter + 1
            bMON_ChargeMeAbroad = myBBDB_AccessPaymentReader.GetBoolean(lCounter)

            lCounter = lCounter + 1
            nERA_ExchRateAgreed = myBBDB_AccessPaymentReader.GetDouble(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sERA_DealMadeWith = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            ' The forward contract rate is read with GetInt32, so the column must be an integer
            ' type, and the field receives a whole number.
            nFRW_ForwardContractRate = myBBDB_AccessPaymentReader.GetInt32(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sFRW_ForwardContractNo = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sNOTI_NotificationMessageToBank = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sNOTI_NotificationType = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            ' The notification party is a required integer, while the notification text fields
            ' around it are optional.
            iNOTI_NotificationParty = myBBDB_AccessPaymentReader.GetInt32(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sNOTI_NotificationAttention = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sNOTI_NotificationIdent = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                ' Bank SWIFT, branch and country codes are copied raw, while bank name and address
                ' lines go through the character helper.
                sBANK_SWIFTCode = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sBANK_BranchNo = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sBANK_Name = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sBANK_Adr1 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sBANK_Adr2 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sBANK_Adr3 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sBANK_CountryCode = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sBANK_SWIFTCodeCorrBank = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sExtraI1 = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sExtraI2 = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sExtraI3 = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            ' Import format, outgoing filename id, split-freetext status and the exported flag are
            ' unguarded and must be present on every row.
            iImportFormat = myBBDB_AccessPaymentReader.GetInt32(lCounter)

            lCounter = lCounter + 1
            iFilenameOut_ID = myBBDB_AccessPaymentReader.GetInt32(lCounter)

            lCounter = lCounter + 1
            iStatusSplittedFreetext = myBBDB_AccessPaymentReader.GetInt32(lCounter)

            lCounter = lCounter + 1
            bExported = myBBDB_AccessPaymentReader.GetBoolean(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sVoucherNo = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sVoucherType = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            ' The stored integer is cast to MatchStatus without validation. It may later be
            ' overwritten with NotMatched if no invoice rows are found.
            eMATCH_Matched = CType(myBBDB_AccessPaymentReader.GetInt32(lCounter), BabelFiles.MatchStatus)
            lCounter = lCounter + 1
            ' nUnique_PaymentID comes from a required integer column, while the ERP id that
            ' follows is optional.
            nUnique_PaymentID = myBBDB_AccessPaymentReader.GetInt32(lCounter)
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUnique_ERPID = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sMATCH_MatchingIDAgainstObservationAccount = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUserID = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sMATCH_HowMatched = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            ' The original-amount matching flag is required, and like the match status it is reset
            ' in the placeholder branch.
            bMATCH_UseOriginalAmountInMatching = myBBDB_AccessPaymentReader.GetBoolean(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                ' From here on most columns are guarded, so a NULL keeps whatever flag or text the
                ' field already held instead of failing the load.
                bSpecialMark = myBBDB_AccessPaymentReader.GetBoolean(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                bDoNotShow = myBBDB_AccessPaymentReader.GetBoolean(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                ' The branch type integer is cast to BankBranchType only when present, and
                ' otherwise the field keeps its prior value.
                eBANK_BranchType = CType(myBBDB_AccessPaymentReader.GetInt32(lCounter), BabelFiles.BankBranchType)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sDnBNORTBIPayType = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sREF_EndToEnd = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sPurposeCode = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateE_Name = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateI_Name = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sCategoryPurposeCode = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sMatch_Note = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sRef_Own_PelnoVikGenerated = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                bIsSEPA = myBBDB_AccessPaymentReader.GetBoolean(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                bToSpecialReport = myBBDB_AccessPaymentReader.GetBoolean(lCounter)
            End If

            lCounter = lCounter + 1
            ' The payment counter is one of the few late columns read unguarded, so it must always
            ' be filled.
            nPaymentCounter = myBBDB_AccessPaymentReader.GetInt32(lCounter)

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                nMON_ChargesAmountAbroad = myBBDB_AccessPaymentReader.GetDouble(lCounter)
            End If

            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                ' The initiation date is optional, and when it is present it is converted through
                ' the same string-to-date helper as the payment and value dates.
                dDATE_Initiated = vb_Utils.StringToDate(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                ' Ultimate payee address, city and zip go through the character helper, but the
                ' country code does not.
                sUltimateE_Adr1 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateE_Adr2 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateE_Adr3 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateE_City = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateE_Zip = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateE_CountryCode = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                ' Ultimate payer fields follow the same pattern as the ultimate payee fields: text
                ' through the helper and country code raw.
                sUltimateI_Adr1 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateI_Adr2 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateI_Adr3 = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateI_City = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateI_Zip = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessPaymentReader.GetString(lCounter))
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                sUltimateI_CountryCode = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If
            lCounter = lCounter + 1
            If Not myBBDB_AccessPaymentReader.IsDBNull(lCounter) Then
                ' The social security number is the last positional column, so any column added to
                ' the payment SELECT must be read after this point to keep the earlier ordinals
                ' valid.
                sE_Social_Security_Number = myBBDB_AccessPaymentReader.GetString(lCounter)
            End If

            ' 22.05.2020
            sMySQL = "SELECT Invoice_ID, StatusCode, Cancel, MON_DiscountAmount, MON_InvoiceAmount, MON_TransferredAmount, MON_AccountAmount, MON_LocalAmount, "
            ' The column order of this SELECT is what Invoice.RetrieveData reads by position, so
            ' the two must change together.
            sMySQL = sMySQL & "AmountSetTransferred, AmountSetInvoice, REF_Own, REF_Bank, InvoiceNo, CustomerNo, Unique_Id, STATEBANK_Code, "
            sMySQL = sMySQL & "STATEBANK_Text, STATEBANK_DATE, Extra1, MATCH_Original, MATCH_Final, MATCH_Matched, MyField, MATCH_Type, "
            sMySQL = sMySQL & "MATCH_ID, MATCH_ClientNo, MATCH_VATCode, MATCH_ERPName, MATCH_PartlyPaid, MON_CurrencyAmount, MON_Currency, "
            sMySQL = sMySQL & "Dim1, Dim2, Dim3, Dim4, Dim5, Dim6, Dim7, Dim8, Dim9, Dim10, MyField2, MyField3, BackPayment, BackPaymentAccount "
            ' Filter values are numeric and are appended with ToString. ORDER BY Invoice_ID makes
            ' invoices enter the collection in key order. Payment_ID is matched against i, the
            ' value taken from column 0 of the payment row.
            sInvoiceSQL = sMySQL & "FROM Invoice WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & lBabelFile_ID.ToString & " AND Batch_ID = " & lBatch_ID.ToString & " AND Payment_ID = " & i.ToString & " ORDER BY Invoice_ID"
            If oTempCommand Is Nothing Then
                ' The invoice command runs on the caller's connection, so the payment reader stays
                ' open and keeps its position while this second reader is used. The 120-second
                ' timeout applies only to the invoice query.
                oTempCommand = myBBDB_AccessConnection.CreateCommand
                oTempCommand.CommandType = CommandType.Text
                ' 02.11.2017
                oTempCommand.CommandTimeout = 120
                oTempCommand.Connection = myBBDB_AccessConnection
            End If
            ' Makes sure no earlier invoice reader is still open on this command before a new one
            ' is executed.
            If oTempReader IsNot Nothing Then
                If oTempReader.IsClosed = False Then
                    oTempReader.Close()
                End If
            End If
            oTempCommand.CommandText = sInvoiceSQL

            oTempReader = oTempCommand.ExecuteReader

            ' HasRows chooses between loading real invoices and building the single placeholder
            ' invoice.
            If oTempReader.HasRows Then
                Do While oTempReader.Read()
                    ' The new invoice is appended with an empty key to whatever oInvoices already
                    ' holds; this branch, unlike the placeholder branch, does not replace the
                    ' collection.
                    oInvoice = oInvoices.Add("")
                    ' set to Profile Is new 06.03.2018:
                    ' set to VB_Profile If used:
                    If bUseProfile Then
                        ' The profile reference is shared with each invoice, and bProfileInUse is
                        ' reassigned on every pass, ending with the same value since bUseProfile
                        ' does not change.
                        oInvoice.VB_Profile = oProfile
                        bProfileInUse = True
                    Else
                        bProfileInUse = False
                    End If
                    ' The invoice reads its fields from oTempReader at its current row, so it must
                    ' not advance the reader itself. The column 0 Payment_ID is passed in place of
                    ' lPayment_ID, and the result of each call replaces the previous one in bx.
                    If oInvoice.RetrieveData(bSQLServer, oTempReader, myBBDB_AccessConnection, bOpenItemsOnly, iCompanyNo, lBabelFile_ID, lBatch_ID, i, True) Then
                        bx = True
                    Else
                        bx = False
                    End If
                Loop
            Else

                ' No invoice has been added, due to result from sInvoiceSQL :
                ' This may occur with SI,SK and SW records which are NOT related to an invoicenumber, but only carry Foreign Exchange information
                ' or exchangeInfo on RemitteeNo
                ' If so; add a blank invoice with the charges- and exchange rates
                eMATCH_Matched = BabelFiles.MatchStatus.NotMatched
                ' When no invoice rows are found, the payment's match information is reset to an
                ' unmatched state before the placeholder invoice is built.
                sMATCH_HowMatched = ""
                bMATCH_UseOriginalAmountInMatching = False
                ' A fresh Invoices collection replaces the existing one, so any invoices held
                ' before this call are dropped. Str(1) yields " 1" with a leading sign space, and
                ' Trim turns it into the key "1".
                oInvoices = New Invoices
                oInvoice = oInvoices.Add(Trim(Str(1)))
                ' set to Profile Is new 06.03.2018:
                ' set to VB_Profile If used:
                If bUseProfile Then
                    oInvoice.VB_Profile = oProfile
                    bProfileInUse = True
                Else
                    bProfileInUse = False
                End If
                ' The placeholder is the only invoice, so it gets index 1 to match its key.
                oInvoice.Index = 1
                '
                oInvoice.StatusCode = sStatusCode
                ' The placeholder carries the payment's own invoice, transferred, account and
                ' local amounts, so totals computed over invoices still equal the payment amounts.
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                oInvoice.MON_AccountAmount = nMON_AccountAmount
                oInvoice.MON_LocalAmount = nMON_LocalAmount
                ' The placeholder is marked as both original and final, unmatched, not partly paid
                ' and of the OpenInvoice match type.
                oInvoice.MATCH_Original = True
                oInvoice.MATCH_Final = True
                oInvoice.MATCH_Matched = False
                oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice
                oInvoice.MATCH_PartlyPaid = False
                oFreetext = oInvoice.Freetexts.Add("")
                ' The text LRS returns for 48012 is split into up to three 40-character freetext
                ' lines. For example, a 95-character text gives lines of 40, 40 and 15 characters,
                ' and anything past character 120 is not stored.
                oFreetext.Text = Left$(LRS(48012, Nothing, Nothing, Nothing), 40)
                If Len(LRS(48012, Nothing, Nothing, Nothing)) > 40 Then
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = Mid$(LRS(48012, Nothing, Nothing, Nothing), 41, 40)
                End If
                If Len(LRS(48012, Nothing, Nothing, Nothing)) > 80 Then
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = Mid$(LRS(48012, Nothing, Nothing, Nothing), 81, 40)
                End If
                ' Building the placeholder invoice always counts as a successful load.
                bx = True
            End If
            RetrieveData = bx
        Catch ex As Exception

            ' The original exception is kept as InnerException, but callers see a plain Exception
            ' type carrying the same message.
            Throw New Exception(ex.Message, ex)

        Finally

            ' Cleanup runs on both success and failure and releases only the invoice reader and
            ' command created here. The payment reader and the connection are left open for the
            ' caller.
            If oTempReader IsNot Nothing Then
                If oTempReader.IsClosed = False Then
                    oTempReader.Close()
                End If
                oTempReader = Nothing
            End If

            If oTempCommand IsNot Nothing Then
                ' Disposing the command after its reader is closed frees it on every exit path,
                ' including when ExecuteReader itself throws.
                oTempCommand.Dispose()
                oTempCommand = Nothing
            End If
        End Try


    End Function
End Class
