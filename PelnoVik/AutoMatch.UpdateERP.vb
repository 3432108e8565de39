Option Strict Off
Option Explicit On
Imports valdeNia
Partial Module AutoMatch
    ''' <summary>
    ''' Writes data learned from a matched payment back to the ERP database, or rewrites the payment
    ''' and invoice in memory, depending on a special-rule name. Most rules fill the caller's SQL
    ''' template, sMySQL, by replacing BB_ placeholder tokens with payment, invoice and client
    ''' values, then run it through oMyERPDal or oMyERPDal2. Several rules read back the
    ''' affected-row count and fall back to an INSERT when the UPDATE touched nothing. Other rules
    ''' change invoice fields such as MyField or MATCH_ID in place, so later steps see the new
    ''' values. Rule names not listed go to a generic path chosen by the receiving account's
    ''' country. The result is True on success and False when a check rejects the input or an error
    ''' is swallowed; only errors raised after bMySQLOK is set reach the caller, wrapped as a
    ''' PaymentException.
    ''' </summary>
    Private Function UpdateERP(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sMySQL As String, ByRef sSpecialRule As String, ByRef bKIDUpdate As Boolean, Optional ByRef iKIDStart As Short = 0, Optional ByRef iKIDLength As Short = 0) As Object
        Dim sTmp As String
        Dim oFreeText As Freetext
        Dim bReturnValue As Boolean
        Dim sNation As String
        Dim sSQL As String = ""
        Dim oAccount As Account
        Dim nUpdated As Integer
        Dim sInvoiceNo As String
        Dim bDoUpdate As Boolean
        Dim bMySQLOK As Boolean
        Dim sMyText As String = ""
        Dim iStart As Short, iEnd As Short
        Dim sBaseString As String

        Dim sClientNo As String = ""
        Dim sMyField As String = ""

        Try
            ' Starts False so that any exception in the rules below ends in the Catch as a plain
            ' False return. Only the currency and EUROSOFT rules set it True, and they do so right
            ' before Err.Raise, so just those raised errors are passed on to the caller as a
            ' PaymentException.
            bMySQLOK = False

            ' UCase makes the rule names match regardless of case, so 'eurosoft' selects the
            ' EUROSOFT case. The later checks for BKK, ISCU9 and BAMA inside Case Else compare
            ' sSpecialRule as passed in, so those three are case-sensitive.
            Select Case UCase(sSpecialRule)
                Case "SI_OPPDATERKONTO"
                    ' Acts only on PayType 'D' payments whose payer account has exactly 11
                    ' characters, whose fifth character is not '9' and whose ExtraD1 is not 'RTV'.
                    ' For example, '12349012345' is skipped because its fifth character is '9'.
                    ' Any failed check leaves the ERP untouched, and the function still returns
                    ' True.
                    If oPayment.PayType = "D" Then
                        If Len(oPayment.E_Account) = 11 Then
                            If Mid(oPayment.E_Account, 5, 1) <> "9" Then
                                If oPayment.ExtraD1 <> "RTV" Then
                                    ' Every token replace uses vbTextCompare, so 'bb_customerno'
                                    ' in the template is matched too. Apostrophes are stripped
                                    ' from the payer name before it goes into the template; the
                                    ' other values are inserted as they are.
                                    sTmp = Replace(sMySQL, "BB_CustomerNo", oInvoice.CustomerNo, , , vbTextCompare)
                                    sTmp = Replace(sTmp, "BB_AccountNo", oPayment.E_Account, , , vbTextCompare)
                                    sTmp = Replace(sTmp, "BB_Name", Replace(oPayment.E_Name, "'", ""), , , vbTextCompare)
                                    sTmp = Replace(sTmp, "BB_ValueDate", oPayment.DATE_Value, , , vbTextCompare)
                                    nUpdated = 0
                                    ' This rule runs on oMyERPDal2 and never reads
                                    ' RecordsAffected. An update that matches no row still counts
                                    ' as success, and no insert fallback follows.
                                    oMyERPDal2.SQL = sTmp
                                    If oMyERPDal2.ExecuteNonQuery() Then
                                    Else
                                        ' A failed execute becomes an exception that the Catch
                                        ' handles with bMySQLOK still False, so the caller
                                        ' receives False instead of the message. The same holds
                                        ' for every Throw in this function.
                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal2.ErrorMessage)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Case "ELKEM_ADR9"
                    bDoUpdate = False
                    ' The update runs only when the trimmed payer name is longer than two
                    ' characters and is not exactly 'OVERF RSEL'. A name like 'AB', or an empty
                    ' name, skips the rule entirely.
                    If Len(Trim(oPayment.E_Name)) > 2 Then
                        If Trim(oPayment.E_Name) <> "OVERF RSEL" Then
                            bDoUpdate = True
                        End If
                    End If
                    If bDoUpdate Then
                        If Not EmptyString(oInvoice.CustomerNo) Then
                            ' Needs a customer number and at least one of payer account or payer
                            ' name, because with both empty there is nothing to write.
                            If Not EmptyString(oPayment.E_Account) Or Not EmptyString(oPayment.E_Name) Then
                                sTmp = Replace(sMySQL, "BB_CustomerNo", oInvoice.CustomerNo, , , vbTextCompare)
                                If EmptyString(oPayment.E_Account) = True Then
                                    ' With no account, the whole ", OPCUA1 = 'BB_AccountNo'"
                                    ' fragment is cut from the template. The template must
                                    ' therefore contain that text exactly as written here, case
                                    ' aside; otherwise the placeholder stays in the statement and
                                    ' the update runs with it.
                                    sTmp = Replace(sTmp, ", OPCUA1 = 'BB_AccountNo'", "", , , vbTextCompare)
                                Else
                                    sTmp = Replace(sTmp, "BB_AccountNo", oPayment.E_Account, , , vbTextCompare)
                                End If
                                If EmptyString(oPayment.E_Name) = True Then
                                    ' The name assignment is cut the same way when the payer name
                                    ' is empty. When both values are present, both assignments
                                    ' stay and both tokens are filled.
                                    sTmp = Replace(sTmp, ", OPCUNM = 'BB_Name'", "", , , vbTextCompare)
                                Else
                                    ' Here the name goes through ReplaceIllegalCharactersInString
                                    ' rather than the apostrophe stripping used by other rules.
                                    sTmp = Replace(sTmp, "BB_Name", ReplaceIllegalCharactersInString(oPayment.E_Name), , , vbTextCompare)
                                End If
                                oMyERPDal.SQL = sTmp
                                nUpdated = 0
                                If oMyERPDal.ExecuteNonQuery Then
                                    ' RecordsAffected is kept because a zero count is what
                                    ' triggers the insert below.
                                    nUpdated = oMyERPDal.RecordsAffected
                                Else
                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                End If
                                If nUpdated = 0 Then
                                    ' no updates done to OCUSAD, try insert
                                    sTmp = "INSERT INTO mvxjdta.ocusad (OPCONO, OPADRT, OPCUNO, OPADID, OPCUNM, OPCUA1, OPRGDT, OPRGTM, OPLMDT, OPCHID) "
                                    ' The new row gets fixed values: company 1, address type 9,
                                    ' address id 'BABEL' and change id 'BABEL1'. The registration
                                    ' date, registration time and change date come from SYSDATE,
                                    ' formatted with To_Char as YYYYMMDD and HHMISS.
                                    sTmp = sTmp & "values (1, 9, 'BB_CustomerNo', 'BABEL', 'BB_Name', 'BB_AccountNo', To_Char(SYSDATE,'YYYYMMDD'), "
                                    sTmp = sTmp & "To_Char(SYSDATE,'HHMISS'), To_Char(SYSDATE,'YYYYMMDD'), 'BABEL1')"
                                    sTmp = Replace(sTmp, "BB_CustomerNo", oInvoice.CustomerNo, , , vbTextCompare)
                                    If EmptyString(oPayment.E_Account) = True Then
                                        ' A column and its value placeholder are removed together
                                        ' so the column list and the VALUES list stay the same
                                        ' length. The full insert has ten of each, and without an
                                        ' account both drop to nine.
                                        sTmp = Replace(sTmp, ", OPCUA1", "", , , vbTextCompare)
                                        sTmp = Replace(sTmp, ", 'BB_AccountNo'", "", , , vbTextCompare)
                                    Else
                                        sTmp = Replace(sTmp, "BB_AccountNo", oPayment.E_Account, , , vbTextCompare)
                                    End If
                                    If EmptyString(oPayment.E_Name) = True Then
                                        ' The name column and its value are dropped as a pair in
                                        ' the same way. Since the checks above ensure account or
                                        ' name is present, the insert never loses both optional
                                        ' columns.
                                        sTmp = Replace(sTmp, ", OPCUNM", "", , , vbTextCompare)
                                        sTmp = Replace(sTmp, ", 'BB_Name'", "", , , vbTextCompare)
                                    Else
                                        sTmp = Replace(sTmp, "BB_Name", ReplaceIllegalCharactersInString(oPayment.E_Name), , , vbTextCompare)
                                    End If
                                    oMyERPDal.SQL = sTmp
                                    If oMyERPDal.ExecuteNonQuery Then
                                    Else
                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Case "REDCROSS_UPDATEACCOUNT"
                    ' Runs for 11-character payer accounts whose fifth character is not '9'. It
                    ' skips payments whose payer account is all zeros or whose receiving account
                    ' I_Account is the one number listed. This rule makes no PayType check.
                    If Len(oPayment.E_Account) = 11 Then
                        If Mid(oPayment.E_Account, 5, 1) <> "9" Then
                            If Not oPayment.E_Account = "00000000000" And Not oPayment.I_Account = "16440865058" Then
                                ' The key written to the ERP depends on the payment code. When
                                ' IsOCR accepts PayCode, the key is the eight characters from
                                ' position 12 of the trimmed Unique_Id, so '1234567890ABCDEFGHIJK'
                                ' gives 'BCDEFGHI'; otherwise it is the invoice's CustomerNo.
                                If IsOCR(oPayment.PayCode) Then
                                    sInvoiceNo = Mid(Trim(oInvoice.Unique_Id), 12, 8)
                                Else
                                    sInvoiceNo = oInvoice.CustomerNo
                                End If
                                ' The template is filled with the chosen key, the payer account
                                ' and the value date, and is expected to update an existing row.
                                ' Its affected-row count decides whether the insert fallback runs.
                                sTmp = Replace(sMySQL, "BB_CustomerNo", sInvoiceNo, , , vbTextCompare)
                                sTmp = Replace(sTmp, "BB_AccountNo", oPayment.E_Account, , , vbTextCompare)
                                sTmp = Replace(sTmp, "BB_ValueDate", oPayment.DATE_Value, , , vbTextCompare)
                                nUpdated = 0
                                oMyERPDal.SQL = sTmp
                                If oMyERPDal.ExecuteNonQuery Then
                                    nUpdated = oMyERPDal.RecordsAffected
                                Else
                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                End If
                                If nUpdated = 0 Then
                                    ' no updates done to RK_Bankkonto, try insert
                                    ' Each value goes in quoted, its quotes doubled, so no text of it can change the statement
                                    sTmp = "INSERT INTO rk_bankgiro (bg_ps_id, bg_konto, bg_sistbrukt, bg_antbrukt) VALUES('" & DoubleSqlQuotes(sInvoiceNo) & "', '" & DoubleSqlQuotes(oPayment.E_Account) & "', TO_DATE('" & DoubleSqlQuotes(oPayment.DATE_Value) & "', 'YYYYMMDD'), 1)"
                                    oMyERPDal.SQL = sTmp
                                    If oMyERPDal.ExecuteNonQuery Then
                                    Else
                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                    End If
                                End If
                            End If
                        End If
                    End If
                ' Uses the same filters, key choice and update-then-insert flow as
                ' REDCROSS_UPDATEACCOUNT; only the fallback table and its column names differ. A
                ' change to the filters of one rule is not picked up by the other.
                Case "FOLKEHJELP_UPDATE_ACCOUNT"
                    If Len(oPayment.E_Account) = 11 Then
                        If Mid(oPayment.E_Account, 5, 1) <> "9" Then
                            If Not oPayment.E_Account = "00000000000" And Not oPayment.I_Account = "16440865058" Then
                                If IsOCR(oPayment.PayCode) Then
                                    sInvoiceNo = Mid(Trim(oInvoice.Unique_Id), 12, 8)
                                Else
                                    sInvoiceNo = oInvoice.CustomerNo
                                End If
                                sTmp = Replace(sMySQL, "BB_CustomerNo", sInvoiceNo, , , vbTextCompare)
                                sTmp = Replace(sTmp, "BB_AccountNo", oPayment.E_Account, , , vbTextCompare)
                                sTmp = Replace(sTmp, "BB_ValueDate", oPayment.DATE_Value, , , vbTextCompare)
                                nUpdated = 0
                                oMyERPDal.SQL = sTmp
                                If oMyERPDal.ExecuteNonQuery Then
                                    nUpdated = oMyERPDal.RecordsAffected
                                Else
                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                End If
                                If nUpdated = 0 Then
                                    ' no updates done to NF_Bankkonto, try insert
                                    ' Each value goes in quoted, its quotes doubled, so no text of it can change the statement
                                    sTmp = "INSERT INTO NF_bankkonto (NF_ps_id, NF_konto, NF_sistbrukt, NF_antbrukt) VALUES('" & DoubleSqlQuotes(sInvoiceNo) & "', '" & DoubleSqlQuotes(oPayment.E_Account) & "', TO_DATE('" & DoubleSqlQuotes(oPayment.DATE_Value) & "', 'YYYYMMDD'), 1)"
                                    oMyERPDal.SQL = sTmp
                                    If oMyERPDal.ExecuteNonQuery Then
                                    Else
                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                    End If
                                End If
                            End If
                        End If
                    End If
                ' Differs from the two rules above in two ways. There is no exclusion on the
                ' receiving account, and the payer account is stored in the form returned by
                ' BBEncrypt.
                Case "KN_UPDATEACCOUNT"
                    If Len(oPayment.E_Account) = 11 Then
                        If Mid(oPayment.E_Account, 5, 1) <> "9" Then
                            If Not oPayment.E_Account = "00000000000" Then
                                If IsOCR(oPayment.PayCode) Then
                                    sInvoiceNo = Mid(Trim(oInvoice.Unique_Id), 12, 8)
                                Else
                                    sInvoiceNo = oInvoice.CustomerNo
                                End If
                                sTmp = Replace(sMySQL, "BB_CustomerNo", sInvoiceNo, , , vbTextCompare)
                                ' The account passes through BBEncrypt with second argument 95
                                ' here and again in the insert below, so the update and the
                                ' fallback row use the same value. Changing that argument in only
                                ' one place would make the stored values disagree.
                                sTmp = Replace(sTmp, "BB_AccountNo", BBEncrypt(oPayment.E_Account, 95), , , vbTextCompare)
                                sTmp = Replace(sTmp, "BB_ValueDate", oPayment.DATE_Value, , , vbTextCompare)
                                nUpdated = 0
                                oMyERPDal.SQL = sTmp
                                If oMyERPDal.ExecuteNonQuery Then
                                    nUpdated = oMyERPDal.RecordsAffected
                                Else
                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                End If
                                If nUpdated = 0 Then
                                    ' no updates done to RK_Bankkonto, try insert
                                    ' Each value goes in quoted, its quotes doubled, so no text of it can change the statement
                                    sTmp = "INSERT INTO rk_bankgiro (bg_ps_id, bg_konto, bg_sistbrukt, bg_antbrukt) VALUES('" & DoubleSqlQuotes(sInvoiceNo) & "', '" & DoubleSqlQuotes(BBEncrypt(oPayment.E_Account, 95)) & "', TO_DATE('" & DoubleSqlQuotes(oPayment.DATE_Value) & "', 'YYYYMMDD'), 1)"
                                    oMyERPDal.SQL = sTmp
                                    If oMyERPDal.ExecuteNonQuery Then
                                    Else
                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Case "NC UPDATE"
                    ' Only PayType 'D' payments with an 11-character payer account whose fifth
                    ' character is not '9' are considered. Other payments fall to the empty Else,
                    ' and nothing is written.
                    If oPayment.PayType = "D" Then
                        If Len(oPayment.E_Account) = 11 Then
                            If Mid(oPayment.E_Account, 5, 1) <> "9" Then
                                bDoUpdate = True
                                ' Payer accounts starting with '838603', or equal to any of the
                                ' eleven listed numbers, are excluded. The inner Select does
                                ' nothing except clear bDoUpdate.
                                If Left(Trim(oPayment.E_Account), 6) = "838603" Then
                                    bDoUpdate = False
                                Else
                                    Select Case Trim(oPayment.E_Account)
                                        Case "60030635550", "60050633465", "62220514744", "60050636847", "60050633511", "61050579629", "60050630202", "60050630180", "60050633481", "90550000019", "90412256483"
                                            bDoUpdate = False
                                        Case Else

                                    End Select
                                End If

                                ' Customer numbers are excluded independently of the account test.
                                ' Any number ending in '209004' or '888888' is excluded, as is any
                                ' equal to one of the eight listed values after trimming. Either
                                ' exclusion alone skips the update.
                                If Right(oInvoice.CustomerNo, 6) = "209004" Then
                                    bDoUpdate = False
                                ElseIf Right(oInvoice.CustomerNo, 6) = "888888" Then
                                    bDoUpdate = False
                                Else
                                    Select Case Trim(oInvoice.CustomerNo)
                                        Case "100002", "600300299997", "20002302", "20002303", "20002921", "800000000010", "1070", "70"
                                            bDoUpdate = False
                                        Case Else

                                    End Select
                                End If

                                If bDoUpdate Then
                                    ' lKCounter is not declared in this function, so its count
                                    ' carries across calls and payments. It only grows for
                                    ' accounts that passed every exclusion.
                                    lKCounter = lKCounter + 1 'Count and verifyCounter
                                    sSQL = ""
                                    'Check if exist in Kundens_bankkonto
                                    sSQL = "SELECT COUNT(*) AS Occurance FROM ""dbo"".""BB_ClientName$Customer Bank Account"" CBA WHERE CBA.""Customer No_"" = 'BB_CustomerNo' AND CBA.""Code"" = 'BABEL" & Right(oPayment.E_Account, 5) & "'"
                                    sSQL = Replace(sSQL, "BB_CustomerNo", oInvoice.CustomerNo, , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_ClientName", Trim(oClient.Name), , , vbTextCompare)
                                    oMyERPDal.SQL = sSQL
                                    nUpdated = 0
                                    If oMyERPDal.Reader_Execute() Then
                                        Do While oMyERPDal.Reader_ReadRecord
                                            ' Reader_GetString returns text that Option Strict Off
                                            ' converts into the Integer. COUNT(*) yields one row;
                                            ' if no row comes back, the count stays 0 and the
                                            ' insert runs.
                                            nUpdated = oMyERPDal.Reader_GetString("Occurance")
                                        Loop
                                    Else
                                        Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                                    End If
                                    If nUpdated = 0 Then
                                        ' need to insert onew special based on last 5 digits in BABEL + account number
                                        sSQL = Replace(sMySQL, "BB_ClientNo", oClient.ClientNo, , , vbTextCompare)
                                        sSQL = Replace(sSQL, "BB_AccountNo", Trim(oPayment.E_Account), , , vbTextCompare)
                                        sSQL = Replace(sSQL, "BB_CustomerNo", oInvoice.CustomerNo, , , vbTextCompare)
                                        sSQL = Replace(sSQL, "BB_Special", "BABEL" & Right(oPayment.E_Account, 5), , , vbTextCompare)
                                        sSQL = Replace(sSQL, "BB_ClientName", Trim(oClient.Name), , , vbTextCompare)
                                        nUpdated = 0
                                        oMyERPDal.SQL = sSQL
                                        If oMyERPDal.ExecuteNonQuery Then
                                            nUpdated = oMyERPDal.RecordsAffected
                                        Else
                                            Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Else  'Utbetalinger
                    End If

                ' Uses the same payment and customer exclusions as NC UPDATE. The difference is
                ' the existence check, which matches the payer account and customer number
                ' directly instead of a 'BABEL' code.
                Case "NORLINES_UPDATE"
                    If oPayment.PayType = "D" Then
                        If Len(oPayment.E_Account) = 11 Then
                            If Mid(oPayment.E_Account, 5, 1) <> "9" Then
                                bDoUpdate = True
                                If Left(Trim(oPayment.E_Account), 6) = "838603" Then
                                    bDoUpdate = False
                                Else
                                    Select Case Trim(oPayment.E_Account)
                                        Case "60030635550", "60050633465", "62220514744", "60050636847", "60050633511", "61050579629", "60050630202", "60050630180", "60050633481", "90550000019", "90412256483"
                                            bDoUpdate = False
                                        Case Else

                                    End Select
                                End If

                                If Right(oInvoice.CustomerNo, 6) = "209004" Then
                                    bDoUpdate = False
                                ElseIf Right(oInvoice.CustomerNo, 6) = "888888" Then
                                    bDoUpdate = False
                                Else
                                    Select Case Trim(oInvoice.CustomerNo)
                                        Case "100002", "600300299997", "20002302", "20002303", "20002921", "800000000010", "1070", "70"
                                            bDoUpdate = False
                                        Case Else

                                    End Select
                                End If

                                If bDoUpdate Then
                                    lKCounter = lKCounter + 1 'Count and verifyCounter
                                    'Check if exist in Kundens_bankkonto
                                    sSQL = vbNullString
                                    ' Both the account number and the customer number must match
                                    ' for a row to count. The same account registered on another
                                    ' customer therefore still leads to an insert for this one.
                                    sSQL = "SELECT COUNT(*) AS Occurance FROM ""Kundens_bankkonto"" WHERE ""Kundens_bankkonto"".Bankkontonr_ = 'BB_AccountNo' AND ""Kundens_bankkonto"".Kundenr_ = 'BB_CustomerNo'"
                                    sSQL = Replace(sSQL, "BB_CustomerNo", oInvoice.CustomerNo, , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_ClientName", Trim(oClient.Name), , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_AccountNo", Trim(oPayment.E_Account), , , vbTextCompare)
                                    oMyERPDal.SQL = sSQL
                                    nUpdated = 0
                                    If oMyERPDal.Reader_Execute() Then
                                        Do While oMyERPDal.Reader_ReadRecord
                                            nUpdated = oMyERPDal.Reader_GetString("Occurance")
                                        Loop
                                    Else
                                        Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                                    End If
                                    If nUpdated = 0 Then
                                        ' need to insert onew special based on last 5 digits in BABEL + account number
                                        sSQL = Replace(sMySQL, "BB_ClientNo", oClient.ClientNo, , , vbTextCompare)
                                        sSQL = Replace(sSQL, "BB_AccountNo", Trim(oPayment.E_Account), , , vbTextCompare)
                                        sSQL = Replace(sSQL, "BB_CustomerNo", oInvoice.CustomerNo, , , vbTextCompare)
                                        sSQL = Replace(sSQL, "BB_Special", "BABEL" & Right(oPayment.E_Account, 5), , , vbTextCompare)
                                        sSQL = Replace(sSQL, "BB_ClientName", Trim(oClient.Name), , , vbTextCompare)
                                        nUpdated = 0
                                        oMyERPDal.SQL = sSQL
                                        If oMyERPDal.ExecuteNonQuery Then
                                            nUpdated = oMyERPDal.RecordsAffected
                                        Else
                                            Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Else  'Utbetalinger
                    End If
                Case "COASTADDCURRENCY"
                    ' Runs only when no local exchange rate has been set on the payment yet, so an
                    ' already set rate is never overwritten.
                    If Not oPayment.MON_LocalExchRateSet Then
                        ' The transfer currency is used when it is exactly three characters after
                        ' trimming, such as 'EUR'. A blank or differently sized value falls back
                        ' to the invoice currency.
                        If Len(Trim(oPayment.MON_TransferCurrency)) = 3 Then
                            sSQL = Replace(sMySQL, "BB_Currency", Trim(oPayment.MON_TransferCurrency), , , vbTextCompare)
                        Else
                            sSQL = Replace(sMySQL, "BB_Currency", Trim(oPayment.MON_InvoiceCurrency), , , vbTextCompare)
                        End If
                        oMyERPDal.SQL = sSQL
                        Dim nFoundRecordCount As Integer = 0
                        Dim sRate As String = ""
                        If oMyERPDal.Reader_Execute Then
                            ' Reading stops as soon as a second row is seen, since two rows
                            ' already decide the outcome. sRate then holds the second row's value,
                            ' which is not applied.
                            Do While oMyERPDal.Reader_ReadRecord
                                nFoundRecordCount = nFoundRecordCount + 1
                                sRate = oMyERPDal.Reader_GetString("BBRET_CurrencyRate")
                                If nFoundRecordCount > 1 Then
                                    Exit Do
                                End If
                            Loop
                        Else
                            Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                        End If
                        ' Exactly one rate row is accepted. Zero rows raise error 19713, and more
                        ' than one raise 19714. In both cases bMySQLOK is set first, so the Catch
                        ' passes the error on instead of returning False.
                        Select Case nFoundRecordCount
                            Case 0
                                bMySQLOK = True
                                Err.Raise(19713, "UpdateERP", LRS(19713, oPayment.MON_TransferCurrency))
                            Case 1
                                ' PS. KZV has only 10 significant digits,
                                ' therefore we lose presision here, versus check in Access
                                oPayment.MON_LocalExchRate = Replace(sRate, ".", ",")
                            Case Else
                                bMySQLOK = True
                                Err.Raise(19714, "UpdateERP", LRS(19714, oPayment.MON_TransferCurrency))
                        End Select
                    End If
                Case "EUROSOFT"
                    ' Acts only on fully matched payments, and only on the invoice passed in when
                    ' it is final and matched. Anything else leaves the ERP untouched.
                    If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                        If oInvoice.MATCH_Final Then 'Avoid returning deleted MATCH-objects
                            If oInvoice.MATCH_Matched Then
                                sSQL = Replace(sMySQL, "BB_InvoiceIdentifier", oInvoice.InvoiceNo, , , vbTextCompare)
                                sSQL = Replace(sSQL, "BB_ClientNo", oInvoice.MATCH_ClientNo, , , vbTextCompare)
                                ' The template is filled with the invoice number and the client
                                ' number recorded at match time. It is expected to return one row
                                ' with a BBRET_MyField column.
                                oMyERPDal.SQL = sSQL
                                nUpdated = 0
                                sMyField = ""
                                If oMyERPDal.Reader_Execute() Then
                                    Do While oMyERPDal.Reader_ReadRecord
                                        ' Counting stops at the second row, which is enough to
                                        ' tell a unique hit from an ambiguous one.
                                        nUpdated = nUpdated + 1
                                        sMyField = oMyERPDal.Reader_GetString("BBRET_MyField")
                                        If nUpdated > 1 Then
                                            Exit Do
                                        End If
                                    Loop
                                Else
                                    Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                                End If
                                ' Zero rows and more than one row both raise error 19732, with the
                                ' payer name, the amount and the payer account in the message. The
                                ' two cases are told apart by the '19732-1: ' and '19732-2: '
                                ' prefixes put in place of %3, and bMySQLOK makes both errors
                                ' reach the caller.
                                Select Case nUpdated
                                    Case 0
                                        bMySQLOK = True
                                        ' Can't accept NO MATCHING ENTRIES BACK FROM ERP-SYSTEM
                                        Err.Raise(19732, "UpdateERP", Replace(Replace(LRS(19732, oPayment.E_Name & " ", ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ",")), "%3", "19732-1: "), "%4", oPayment.E_Account))
                                    Case 1
                                        ' replace "-" with spaces,
                                        ' in short, use medias monthly for eurosoft
                                        oInvoice.MyField = Replace(sMyField, ".", ",")
                                        ' When xDelim finds no fourth '-'-separated part in
                                        ' MyField, a new reference is built and placed in that
                                        ' gap. It is the customer number and the fifth part, each
                                        ' left-padded with '0' to six characters, then MATCH_ID
                                        ' padded to eight, then a check digit from AddCDV10digit.
                                        ' Customer '123', fifth part '45' and MATCH_ID '789' give
                                        ' '000123' '000045' '00000789' plus the digit, 21
                                        ' characters.
                                        If EmptyString(xDelim(oInvoice.MyField, "-", 4, "", "", "")) Then ' no amount is given in Invoicenumber
                                            sTmp = PadLeft(oInvoice.CustomerNo, 6, "0") 'XNET 28.01.2010 Changed from ".", to "0" in Padding
                                            sTmp = sTmp & PadLeft(xDelim(oInvoice.MyField, "-", 5), 6, "0") 'XNET 28.01.2010 Changed from ".", to "0" in Padding
                                            sTmp = sTmp & PadLeft(oInvoice.MATCH_ID, 8, "0") 'XNET 28.01.2010 Changed from ".", to "0" in Padding
                                            sTmp = sTmp & AddCDV10digit(sTmp)
                                            ' Walking to the third '-' gives the prefix to keep,
                                            ' and the fourth '-' gives the suffix, so the text
                                            ' between them is replaced. For MyField 'A-B-C--E' the
                                            ' dashes sit at 2, 4, 6 and 7, and the result is
                                            ' 'A-B-C-' plus the new reference plus '-E'.
                                            iEnd = InStr(1, oInvoice.MyField, "-", vbTextCompare)
                                            iEnd = InStr(iEnd + 1, oInvoice.MyField, "-", vbTextCompare)
                                            iEnd = InStr(iEnd + 1, oInvoice.MyField, "-", vbTextCompare)
                                            sTmp = Left(oInvoice.MyField, iEnd) & sTmp
                                            iEnd = InStr(iEnd + 1, oInvoice.MyField, "-", vbTextCompare)
                                            sTmp = sTmp & Mid(oInvoice.MyField, iEnd)
                                            oInvoice.MyField = sTmp
                                        End If
                                    Case Else
                                        bMySQLOK = True
                                        Err.Raise(19732, "UpdateERP", Replace(Replace(LRS(19732, oPayment.E_Name & " ", ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ",")), "%3", "19732-2: "), "%4", oPayment.E_Account))
                                End Select
                            End If
                        End If
                    End If

                ' The setup script is filled with the client number and the payer account. If it
                ' returns any row, the account is cleared on the payment object itself, so every
                ' later step working on this payment sees no payer account.
                Case "SG_REMOVE_AC"
                    ' XokNET 30.01.2012 - Workaround for the mess it created in initial installation
                    If Not EmptyString(oPayment.E_Account) Then
                        ' Run MySQL-script from SETUP
                        sSQL = Replace(sMySQL, "BB_ClientNo", oClient.ClientNo, , , vbTextCompare)
                        sSQL = Replace(sSQL, "BB_AccountNo", oPayment.E_Account, , , vbTextCompare)
                        oMyERPDal.SQL = sSQL
                        If oMyERPDal.Reader_Execute() Then
                            If oMyERPDal.Reader_HasRows Then 'We have found som kind of match
                                ' removing rest of payment.
                                oPayment.E_Account = ""
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                        End If
                    End If

                Case "FONDET_OPPDATERKONTO"
                    ' XOKNET 22.03.2011
                    bDoUpdate = False
                    If oPayment.PayType = "D" Then
                        If Len(oPayment.E_Account) = 11 Then
                            ' The account is kept for 'D' payments with 11 characters unless the
                            ' fifth character is '9' and the first is not '0'. So '01239012345' is
                            ' kept and '12349012345' is not.
                            If Not (Mid(oPayment.E_Account, 5, 1) = "9" And Left(oPayment.E_Account, 1) <> "0") Then 'Allow national transfers and international with leading 0
                                bDoUpdate = True
                            End If
                        End If
                    End If
                    ' MyField is written only for final invoices. For special-match invoices it
                    ' becomes the payer account or empty; for any other match type it is emptied.
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.ByEmptySpecialMatch Then
                            If bDoUpdate Then
                                oInvoice.MyField = oPayment.E_Account
                            Else
                                oInvoice.MyField = ""
                            End If
                        Else
                            ' Will not be saved to the invoice, go for original value
                            oInvoice.MyField = ""
                        End If
                    End If
                    bReturnValue = True

                Case "AKTIV_ADDKID" ' XokNET 13.09.2011
                    If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                        ' oInvoice is a ByRef parameter reused as the loop variable. The invoice
                        ' passed in gets no special treatment, every invoice of the payment is
                        ' examined, and the loop reassigns the caller's variable.
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final Then
                                If oInvoice.MATCH_Matched Then
                                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.ByEmptySpecialMatch Then
                                        ' Only if from Special Match
                                        If oInvoice.MyField = "SAKSKID" Then
                                            ' A SAKSKID reference is '01', then MATCH_ID
                                            ' left-padded with '0' to eight characters, then
                                            ' CustomerNo padded to eight, then a check digit.
                                            ' MATCH_ID '4711' and customer '20' give '01'
                                            ' '00004711' '00000020' plus the digit, 19 characters
                                            ' in all, which replaces MATCH_ID.
                                            sTmp = "01"
                                            ' UniqueID
                                            sTmp = sTmp & PadLeft(oInvoice.MATCH_ID, 8, "0")
                                            ' Customer No
                                            sTmp = sTmp & PadLeft(oInvoice.CustomerNo, 8, "0")
                                            ' Cd10
                                            sTmp = sTmp & AddCDV10digit(sTmp)
                                            oInvoice.MATCH_ID = sTmp
                                        ElseIf oInvoice.MyField = "AVDRAGSKID" Then
                                            ' An AVDRAGSKID invoice is looked up with its trimmed
                                            ' MATCH_ID and customer number. The answer decides
                                            ' between the short '11' reference and a fallback to
                                            ' the SAKSKID form.
                                            sSQL = Replace(sMySQL, "BB_InvoiceIdentifier", Trim(oInvoice.MATCH_ID), , , vbTextCompare)
                                            sSQL = Replace(sSQL, "BB_CustomerNo", Trim(oInvoice.CustomerNo), , , vbTextCompare)
                                            oMyERPDal.SQL = sSQL
                                            If oMyERPDal.Reader_Execute() Then
                                                If oMyERPDal.Reader_HasRows Then 'We have found som kind of match
                                                    Do While oMyERPDal.Reader_ReadRecord
                                                        ' Only the first returned row is used. The reference
                                                        ' is '11', the customer number padded to eight,
                                                        ' BBRET_UniqueID padded to two and a check digit, 13
                                                        ' characters in all. For example, customer '20' and
                                                        ' id '3' give '11' '00000020' '03' plus the digit.
                                                        sTmp = "11"
                                                        ' add customerno here
                                                        sTmp = sTmp & PadLeft(oInvoice.CustomerNo, 8, "0")
                                                        ' add opplink
                                                        sTmp = sTmp & PadLeft(oMyERPDal.Reader_GetString("BBRET_UniqueID"), 2, "0")
                                                        ' Cd10
                                                        sTmp = sTmp & AddCDV10digit(sTmp)
                                                        oInvoice.MATCH_ID = sTmp
                                                        Exit Do
                                                    Loop
                                                Else
                                                    ' With no row, the invoice gets the 19-character
                                                    ' SAKSKID reference instead, and MyField is switched
                                                    ' to 'SAKSKID'. Any later code reading MyField
                                                    ' therefore treats the invoice as that kind.
                                                    sTmp = "01"
                                                    ' UniqueID
                                                    sTmp = sTmp & PadLeft(oInvoice.MATCH_ID, 8, "0")
                                                    ' Customer No
                                                    sTmp = sTmp & PadLeft(oInvoice.CustomerNo, 8, "0")
                                                    ' Cd10
                                                    sTmp = sTmp & AddCDV10digit(sTmp)
                                                    oInvoice.MATCH_ID = sTmp
                                                    ' set  back to match as avdragssaker
                                                    oInvoice.MyField = "SAKSKID"
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                                            End If
                                        Else
                                            ' Will not be saved to the invoice, go for original value
                                        End If
                                    Else
                                        ' Will not be saved to the invoice, go for original value
                                    End If
                                End If
                            End If
                        Next
                    End If

                Case "AKTIV_ADDKIDNEW"
                    If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                        ' Follows the same flow as AKTIV_ADDKID, except that MATCH_ID may carry a
                        ' '-' suffix. The part before the dash is the identifier, and the part
                        ' after it, if present, narrows the lookup.
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final Then
                                If oInvoice.MATCH_Matched Then
                                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.ByEmptySpecialMatch Then
                                        ' Only if from Special Match
                                        If oInvoice.MyField = "SAKSKID" Then
                                            sTmp = "01"
                                            ' UniqueID
                                            sTmp = sTmp & PadLeft(xDelim(oInvoice.MATCH_ID, "-", 1), 8, "0")
                                            ' Customer No
                                            sTmp = sTmp & PadLeft(oInvoice.CustomerNo, 8, "0")
                                            ' Cd10
                                            sTmp = sTmp & AddCDV10digit(sTmp)
                                            oInvoice.MATCH_ID = sTmp
                                        ElseIf oInvoice.MyField = "AVDRAGSKID" Then
                                            sMyText = "0"
                                            ' For '4711-3' the lookup uses identifier '4711' and
                                            ' sMyText '3'. Without a dash, sMyText stays '0'.
                                            If InStr(1, oInvoice.MATCH_ID, "-", vbTextCompare) <> 0 Then
                                                sMyText = xDelim(oInvoice.MATCH_ID, "-", 2)
                                                sSQL = Replace(sMySQL, "BB_InvoiceIdentifier", xDelim(Trim(oInvoice.MATCH_ID), "-", 1), , , vbTextCompare)
                                            Else
                                                sSQL = Replace(sMySQL, "BB_InvoiceIdentifier", Trim(oInvoice.MATCH_ID), , , vbTextCompare)
                                            End If
                                            sSQL = Replace(sSQL, "BB_CustomerNo", Trim(oInvoice.CustomerNo), , , vbTextCompare)
                                            If sMyText <> "0" Then
                                                ' Is an added invoicenumber/Unique_ID
                                                sSQL = Replace(sSQL, "BB_MyText", sMyText, , , vbTextCompare)
                                            Else
                                                ' With no suffix, or a suffix of exactly '0', the '
                                                ' AND AmortNo = BB_MyText' condition is cut from the
                                                ' template. For the cut to take effect, the template
                                                ' must contain that text exactly, case aside.
                                                sSQL = Replace(sSQL, " AND AmortNo = BB_MyText", "", , , vbTextCompare)
                                            End If

                                            oMyERPDal.SQL = sSQL
                                            If oMyERPDal.Reader_Execute() Then
                                                If oMyERPDal.Reader_HasRows Then 'We have found som kind of match
                                                    ' Rows are read with Reader_ReadERPRecord here, not
                                                    ' Reader_ReadRecord as in AKTIV_ADDKID. The first
                                                    ' row still ends the loop.
                                                    Do While oMyERPDal.Reader_ReadERPRecord
                                                        sTmp = "11"
                                                        ' add customerno here
                                                        sTmp = sTmp & PadLeft(oInvoice.CustomerNo, 8, "0")
                                                        ' add opplink
                                                        sTmp = sTmp & PadLeft(oMyERPDal.Reader_GetString("BBRET_UniqueID"), 2, "0")
                                                        ' Cd10
                                                        sTmp = sTmp & AddCDV10digit(sTmp)
                                                        oInvoice.MATCH_ID = sTmp
                                                        Exit Do
                                                    Loop
                                                Else
                                                    sTmp = "01"
                                                    ' UniqueID
                                                    sTmp = sTmp & PadLeft(oInvoice.MATCH_ID, 8, "0")
                                                    ' Customer No
                                                    sTmp = sTmp & PadLeft(oInvoice.CustomerNo, 8, "0")
                                                    ' Cd10
                                                    sTmp = sTmp & AddCDV10digit(sTmp)
                                                    oInvoice.MATCH_ID = sTmp
                                                    ' set  back to match as avdragssaker
                                                    oInvoice.MyField = "SAKSKID"
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                                            End If
                                        Else
                                            ' Will not be saved to the invoice, go for original value
                                        End If
                                    Else
                                        ' Will not be saved to the invoice, go for original value
                                    End If
                                End If
                            End If
                        Next
                    End If

                Case "GARDAVEX_AF_ACCOUNT" 'Dette burde løses i Gardavex
                    ' XokNET 30.01.2012
                    ' Retrieve cliend ID from PelnoVik and add to Structured information on file OR in Statement
                    If oPayment.PayType = "D" Then
                        ' Applies to 'D' payments whose 11-character payer account does not have
                        ' '9' as its fifth character. The client number is taken from the match
                        ' when present, otherwise from the payment.
                        If Len(oPayment.E_Account) = 11 Then
                            If Not (Mid(oPayment.E_Account, 5, 1) = "9") Then 'Altid RTV for kollektivbetalinger
                                If Not EmptyString(oInvoice.MATCH_ClientNo) Then
                                    sClientNo = oInvoice.MATCH_ClientNo
                                Else
                                    sClientNo = oPayment.VB_ClientNo
                                End If

                                MsgBox("The function ERP_ExecuteProcedure is not yet converted to vb.net" & vbCrLf & vbCrLf & "Please contact ZenlaFen AS", MsgBoxStyle.Critical, "Function not available")

                                ' The template runs exactly as configured, with no tokens
                                ' replaced, and must affect exactly one row. Zero or several rows
                                ' raise an error that the Catch turns into a False return.
                                oMyERPDal.SQL = sMySQL
                                If oMyERPDal.ExecuteNonQuery Then
                                    If oMyERPDal.RecordsAffected = 1 Then
                                    Else
                                        Throw New Exception("No records affected" & vbCrLf & oMyERPDal.ErrorMessage)
                                    End If
                                Else
                                    Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                End If

                            End If
                        End If
                    End If

                Case "GARDAVEX_ADDKID"
                    ' For final, matched special-match invoices with a non-empty MATCH_ID, a check
                    ' digit from AddCDV10digit is appended, so '123456' becomes '123456' plus one
                    ' digit. Each call appends another digit, so running this twice on one invoice
                    ' adds two.
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_Matched Then
                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.ByEmptySpecialMatch Then
                                If Not EmptyString(oInvoice.MATCH_ID) Then
                                    oInvoice.MATCH_ID = oInvoice.MATCH_ID & AddCDV10digit(oInvoice.MATCH_ID)
                                End If
                            End If
                        End If
                    End If

                ' NO_QUERY, GARDAVEX_DELETEACCOUNT and KOKO do no ERP work. Giving them their own
                ' cases keeps them out of the generic Case Else path, and each returns True.
                Case "NO_QUERY"
                    'Do nothing, search in another way

                Case "GARDAVEX_DELETEACCOUNT"
                    ' XOKNET 26.10.2011
                    bReturnValue = True

                Case "KOKO"
                    ' Do not consider kundenr in ERP, but use CustomerNo from BankTrailer if available
                    ' XNET 07.02.2012
                    bReturnValue = True

                Case Else
                    ' The receiving account's country is found by comparing I_Account with each
                    ' client account's Account or ConvertedAccount, and the first match wins. If
                    ' none matches, sNation stays Nothing, and the payment takes the non-domestic
                    ' path below.
                    For Each oAccount In oClient.Accounts
                        If oPayment.I_Account = oAccount.Account Or oPayment.I_Account = oAccount.ConvertedAccount Then
                            sNation = oAccount.DebitAccountCountryCode
                            'XokNET - 13.02.2012 - This one may never be "null"
                            If sNation = "" Then
                                If Not EmptyString(oAccount.SWIFTAddress) Then
                                    ' Without a country code, characters five and six of the SWIFT
                                    ' address are used; in a BIC these are the country code, so
                                    ' 'ABCDNOKK' gives 'NO'. If that also yields nothing, the
                                    ' country defaults to 'NO'.
                                    sNation = Mid(oAccount.SWIFTAddress, 5, 2)
                                End If
                                If sNation = "" Then
                                    sNation = "NO"
                                End If
                            End If
                            Exit For
                        End If
                    Next
                    ' The domestic path runs only for PayType 'D' payments received on an account
                    ' whose country is 'NO'. Everything else goes to the Else branch near the end,
                    ' which has different preconditions.
                    If oPayment.PayType = "D" And sNation = "NO" Then
                        If Len(oPayment.E_Account) = 11 Then
                            ' Uses the same account test as FONDET_OPPDATERKONTO: 11 characters,
                            ' and no '9' in fifth place unless the first character is '0'. A
                            ' failed test does nothing, and the function returns True.
                            If Not (Mid(oPayment.E_Account, 5, 1) = "9" And Left(oPayment.E_Account, 1) <> "0") Then 'Allow national transfers and international with leading 0
                                ' Replace for match on Accountnumber
                                ' As we have special account numbers to this
                                ' replace spesific chars for spesific file ! :-(
                                ' --------------------------------------------
                                sSQL = Replace(sMySQL, "BB_Amount", Trim(Str(oInvoice.MON_InvoiceAmount)), , , vbTextCompare)
                                sSQL = Replace(sSQL, "BB_ClientNo", oClient.ClientNo, , , vbTextCompare)
                                sSQL = Replace(sSQL, "BB_Currency", Trim(oPayment.MON_InvoiceCurrency), , , vbTextCompare)
                                sSQL = Replace(sSQL, "BB_InvoiceIdentifier", Trim(oInvoice.InvoiceNo), , , vbTextCompare)
                                sSQL = Replace(sSQL, "BB_AccountNo", oPayment.E_Account, , , vbTextCompare)
                                sSQL = Replace(sSQL, "BB_ValueDate", oPayment.DATE_Value, , , vbTextCompare)
                                ' For BKK and ISCU9 during a KID update, BB_MyField stays in the
                                ' statement so the KID branch below can fill it with the
                                ' Unique_Id.
                                If (sSpecialRule = "BKK" Or sSpecialRule = "ISCU9") And bKIDUpdate Then
                                    ' Omit MyField, it is not needed for these rules
                                    ' (MyField is used for retrieve J. Reg.nr from invoice, and dates in MATCH-file)
                                Else
                                    sSQL = Replace(sSQL, "BB_MyField", oInvoice.MyField, , , vbTextCompare)
                                End If
                                ' BB_ClientName is filled from the invoice's MyField, not from the
                                ' client, while BB_UtleieName gets the client's Name.
                                sSQL = Replace(sSQL, "BB_ClientName", oInvoice.MyField, , , vbTextCompare) '1.mars 2016
                                sSQL = Replace(sSQL, "BB_UtleieName", oClient.Name, , , vbTextCompare) '1.mars 2016

                                ' In a KID update the customer key comes from the Unique_Id. With
                                ' iKIDLength set, a slice of the Unique_Id is used; without it,
                                ' the invoice must be matched and its own CustomerNo is used. Each
                                ' branch can return False early, skipping the execute.
                                If bKIDUpdate Then
                                    ' + 10 char CustomerNo
                                    If iKIDLength > 0 Then
                                        ' 14.03.2011
                                        If sSpecialRule = "BKK" Or sSpecialRule = "ISCU9" Then
                                            ' KID is added to the eInvoice
                                            If Len(oInvoice.Unique_Id) = 22 Or Len(oInvoice.Unique_Id) = 13 _
                                                Or Len(oInvoice.Unique_Id) = 20 Then
                                                ' Retrieve KID from Uique_ID (as we moved it for Overføringer)
                                                sSQL = Replace(sSQL, "BB_MyField", oInvoice.Unique_Id, , , vbTextCompare)
                                            Else
                                                Return False
                                            End If
                                        Else
                                            sSQL = Replace(sSQL, "BB_InvoiceNo", Trim(oInvoice.InvoiceNo), , , vbTextCompare)
                                            sSQL = Replace(sSQL, "BB_InvoiceIdentifier", Trim(oInvoice.InvoiceNo), , , vbTextCompare)
                                        End If
                                        ' The slice must fit inside Unique_Id. With iKIDStart 5
                                        ' and iKIDLength 10, the Id needs at least 14 characters,
                                        ' and Mid takes characters 5 through 14 as the customer
                                        ' key. A shorter Id returns False.
                                        If Len(oInvoice.Unique_Id) >= iKIDStart + iKIDLength - 1 Then
                                            sInvoiceNo = Mid(oInvoice.Unique_Id, iKIDStart, iKIDLength)
                                            sSQL = Replace(sSQL, "BB_CustomerNo", sInvoiceNo, , , vbTextCompare)
                                        Else
                                            Return False
                                        End If
                                    Else
                                        ' Without a KID length, the invoice's own invoice and
                                        ' customer numbers fill the tokens, but only for a matched
                                        ' invoice. An unmatched invoice returns False, and nothing
                                        ' is executed.
                                        If oInvoice.MATCH_Matched Then
                                            sSQL = Replace(sSQL, "BB_InvoiceNo", Trim(oInvoice.InvoiceNo), , , vbTextCompare)
                                            sSQL = Replace(sSQL, "BB_InvoiceIdentifier", Trim(oInvoice.InvoiceNo), , , vbTextCompare)
                                            sSQL = Replace(sSQL, "BB_CustomerNo", oInvoice.CustomerNo, , , vbTextCompare)
                                        Else
                                            'XokNET 30 sep 2014
                                            ' No value
                                            Return False
                                        End If
                                    End If
                                    ' XOKNET 30.05.2011 NB NB NB
                                    ' Hardcodet in BabelSetup as well
                                    ' If not changed, must be changed in babelsetup also
                                Else
                                    ' Outside a KID update, the invoice number fills both invoice
                                    ' tokens and the invoice's CustomerNo fills BB_CustomerNo.
                                    sSQL = Replace(sSQL, "BB_InvoiceNo", Trim(oInvoice.InvoiceNo), , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_InvoiceIdentifier", Trim(oInvoice.InvoiceNo), , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_CustomerNo", oInvoice.CustomerNo, , , vbTextCompare)
                                End If
                                ' Apostrophes are removed from both the payer name and the trimmed
                                ' Unique_Id, so neither can end a quoted value early in the
                                ' template.
                                sSQL = Replace(sSQL, "BB_Name", Replace(oPayment.E_Name, "'", ""), , , vbTextCompare)
                                sSQL = Replace(sSQL, "BB_UniqueID", Replace(Trim(oInvoice.Unique_Id), "'", ""), , , vbTextCompare)

                                ' XOKNET 24.09.2015
                                ' Check SQL for "BB_ENCRYPT(" in string
                                If sSQL.ToUpper.Contains("BB_ENCRYPT(") Then
                                    ' Only the first BB_ENCRYPT( marker is handled, closed by the
                                    ' first ')' after it. Its content is upper-cased and run
                                    ' through BBEncrypt with 95, and every apostrophe in the
                                    ' result becomes '@?@' before the marker is replaced.
                                    ' Identical copies of the marker elsewhere are replaced too.
                                    ' For example, BB_ENCRYPT(12345678901) becomes the encrypted
                                    ' form of '12345678901'.
                                    iStart = sSQL.ToUpper.IndexOf("BB_ENCRYPT(")
                                    iEnd = sSQL.ToUpper.IndexOf(")", iStart)
                                    sTmp = sSQL.Substring(iStart, iEnd - iStart + 1)
                                    sBaseString = sTmp.ToUpper.Replace("BB_ENCRYPT(", "")
                                    sBaseString = sBaseString.Replace(")", "")
                                    sBaseString = BBEncrypt(sBaseString, 95)
                                    sBaseString = sBaseString.Replace("'", "@?@")
                                    ' *******************************************
                                    sSQL = sSQL.Replace(sTmp, sBaseString)
                                End If
                                '*************************************************************************

                                nUpdated = 0
                                oMyERPDal.SQL = sSQL
                                ' A statement containing 'NOT IN USE', in any case, is never
                                ' executed. A template set to that text therefore disables the
                                ' update while the function still returns True.
                                If Not sSQL.ToUpper.Contains("NOT IN USE") Then
                                    If oMyERPDal.ExecuteNonQuery Then
                                        nUpdated = oMyERPDal.RecordsAffected
                                    Else
                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                    End If
                                    ' For BAMA, an update that touched no row adds two free-text
                                    ' lines with qualifier 3 to the invoice. Together they say
                                    ' that an account other than the payer's is registered on the
                                    ' customer.
                                    If nUpdated = 0 And sSpecialRule = "BAMA" Then
                                        oFreeText = oInvoice.Freetexts.Add()
                                        oFreeText.Qualifier = 3
                                        oFreeText.Text = "Et annet kontonummer enn " & oPayment.E_Account & ","
                                        oFreeText = oInvoice.Freetexts.Add()
                                        oFreeText.Qualifier = 3
                                        oFreeText.Text = "er registrert på kunde: " & oInvoice.CustomerNo
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' This path handles every payment the domestic test did not take, such as
                        ' non-'D' payments or receiving accounts whose country is not 'NO'. It
                        ' needs a payer name and a customer number, and skips templates that use
                        ' BB_AccountNo when the payer account is empty.
                        If Len(oPayment.E_Name) > 0 Then
                            If Len(oInvoice.CustomerNo) > 0 Then
                                If Not (sMySQL.IndexOf("BB_AccountNo") > 0 And EmptyString(oPayment.E_Account)) Then
                                    ' Replace for match on Accountnumber
                                    ' As we have special account numbers to this
                                    ' replace spesific chars for spesific file ! :-(
                                    ' --------------------------------------------
                                    sSQL = Replace(sMySQL, "BB_Amount", Trim(Str(oInvoice.MON_InvoiceAmount)), , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_ClientNo", oClient.ClientNo, , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_Currency", Trim(oPayment.MON_InvoiceCurrency), , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_InvoiceIdentifier", Trim(oInvoice.InvoiceNo), , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_AccountNo", oPayment.E_Account, , , vbTextCompare)
                                    ' Here the customer token always takes the invoice's
                                    ' CustomerNo; this path has no KID handling.
                                    sSQL = Replace(sSQL, "BB_CustomerNo", oInvoice.CustomerNo, , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_Name", Replace(oPayment.E_Name, "'", ""), , , vbTextCompare)
                                    ' Fant ikke utleietakernavn i ERP-databasen, først og fremst kunde og eventuelle åpneposter
                                    'Sjekke DB-oppsett for ULEIETAKER_AVD og ULEIETAKERNR_N og AVDELING_N
                                    sSQL = Replace(sSQL, "BB_ClientName", oInvoice.MyField, , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_UtleieName", oClient.Name, , , vbTextCompare)
                                    sSQL = Replace(sSQL, "BB_ValueDate", oPayment.DATE_Value, , , vbTextCompare)
                                    nUpdated = 0

                                    ' XOKNET 24.09.2015
                                    ' Check SQL for "BB_ENCRYPT(" in string
                                    If sSQL.ToUpper.Contains("BB_ENCRYPT(") Then
                                        iStart = sSQL.ToUpper.IndexOf("BB_ENCRYPT(")
                                        iEnd = sSQL.ToUpper.IndexOf(")", iStart)
                                        sTmp = sSQL.Substring(iStart, iEnd - iStart + 1)
                                        sBaseString = sTmp.ToUpper.Replace("BB_ENCRYPT(", "")
                                        sBaseString = sBaseString.Replace(")", "")
                                        ' Unlike the domestic path, this path checks for empty
                                        ' marker content. When it is empty, nothing is encrypted
                                        ' and the statement becomes 'NOT IN USE', so an update
                                        ' that needs an encrypted account is skipped when there is
                                        ' no account.
                                        If sBaseString IsNot Nothing And sBaseString <> "" Then
                                            sBaseString = BBEncrypt(sBaseString, 95)
                                            sBaseString = sBaseString.Replace("'", "@?@")
                                            ' *******************************************
                                            sSQL = sSQL.Replace(sTmp, sBaseString)
                                        Else
                                            sBaseString = ""
                                        End If
                                        If sBaseString = "" Then 'If no accountnumber, then don't even try to update
                                            sSQL = "NOT IN USE"
                                        End If
                                    End If
                                    '*************************************************************************

                                    oMyERPDal.SQL = sSQL
                                    If Not sSQL.ToUpper.Contains("NOT IN USE") Then
                                        ' With an Oracle provider, the statement runs through
                                        ' Reader_Execute instead of ExecuteNonQuery, and no row
                                        ' count is taken, so nUpdated stays 0. Other providers use
                                        ' ExecuteNonQuery and throw when it fails.
                                        If oMyERPDal.Provider = DAL.ProviderType.OracleClient Then
                                            oMyERPDal.Reader_Execute()
                                        Else
                                            If oMyERPDal.ExecuteNonQuery Then
                                                nUpdated = oMyERPDal.RecordsAffected
                                            Else
                                                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyERPDal.ErrorMessage)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
            End Select
            ' Every case that neither threw nor returned early ends here with True. This includes
            ' cases that skipped their work because a filter failed.
            bReturnValue = True

        Catch ex As Exception

            ' Only errors raised after bMySQLOK was set are passed on, wrapped in a
            ' PaymentException that carries the payment. Every other exception, including failed
            ' statements, becomes a False result, and its message is dropped.
            If bMySQLOK Then
                Throw New valdeNia.Payment.PaymentException("Function: UpdateERP" & vbCrLf & ex.Message, ex, oPayment)
            Else
                bReturnValue = False
            End If

        Finally

        End Try

        ' The Boolean is returned boxed as Object. The early Return False statements bypass this
        ' assignment but give the same value.
        UpdateERP = bReturnValue

    End Function
End Module
