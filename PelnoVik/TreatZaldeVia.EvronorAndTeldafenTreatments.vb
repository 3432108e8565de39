' Holds routines that each walk the BabelFiles, Batches, Payments and Invoices hierarchy and
' rewrite payment fields in place before further processing. One routine fills the receiver
' account from a database lookup keyed by a case number in the invoice freetext. Another sets
' payment dates from an Excel workbook. Others set statistics codes, charge flags, country codes
' and Unique_Id values, or remove returned batches and files. None of the routines calls another.
' Most rethrow errors as PaymentException carrying the current file and payment, but the Excel
' routine returns False instead.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports System.IO
Imports Microsoft.Office.Interop

Partial Module TreatZaldeVia

    ''' <summary>
    ''' Sets oPayment.E_Account from the ExternalBankAccounts table for invoices whose first
    ''' freetext contains the marker phrase followed by a seven-digit case number. It returns True
    ''' when it finishes, and failures surface as PaymentException.
    ''' </summary>
    Function TreatEvronor_Telepay(ByVal oBabelFiles As BabelFiles) As Boolean

        Dim oDAL As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim sOwnRef As String
        Dim sAccount As String

        Try
            ' The connection is opened once before the loops and reused for every lookup. A failed
            ' connect throws with the DAL's own message, which the Catch below wraps.
            oDAL = New valdeNia.DAL

            oDAL.TypeOfDB = DAL.DatabaseType.BBDB

            If Not oDAL.ConnectToDB() Then
                Throw New System.Exception(oDAL.ErrorMessage)
            End If

            ' Read through freetext, and find "for mye betalt på sak nr"
            ' Connect to ExternalBankAccounts, and get Kontonummer

            TreatEvronor_Telepay = True

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' Only the first freetext is examined, so invoices without freetexts
                            ' or with an empty first line are skipped.
                            If oInvoice.Freetexts.Count > 0 Then
                                If Not EmptyString(oInvoice.Freetexts.Item(1).Text) Then
                                    sOwnRef = oInvoice.Freetexts.Item(1).Text
                                    ' Contains is case-sensitive, so the phrase must match exactly
                                    ' as written, including the capital F.
                                    If sOwnRef.Contains("For mye betalt på sak nr") Then
                                        ' Worked example: "For mye betalt på sak nr 1234567 ref"
                                        ' becomes "1234567 ref" after the replace and trim, and
                                        ' the next step keeps "1234567".
                                        sOwnRef = Trim$(sOwnRef.Replace("For mye betalt på sak nr", ""))
                                        ' Texts with fewer than seven characters left after the
                                        ' phrase are ignored rather than padded.
                                        If sOwnRef.Length >= 7 Then
                                            sOwnRef = sOwnRef.Substring(0, 7)
                                            ' IsNumeric filters out references such as "12345AB",
                                            ' so only numeric case numbers reach the query.
                                            If sOwnRef.Length = 7 And IsNumeric(sOwnRef) Then
                                                sSQL = "SELECT Kontonummer FROM ExternalBankAccounts WHERE Saksnummer = '" & sOwnRef & "'"
                                                oDAL.SQL = sSQL
                                                ' Each row read overwrites E_Account, so with
                                                ' several matching rows the last one wins. With no
                                                ' rows the account stays as imported. Several
                                                ' qualifying invoices on one payment also overwrite
                                                ' each other.
                                                If oDAL.Reader_Execute(-1) Then
                                                    Do While oDAL.Reader_ReadRecord
                                                        sAccount = oDAL.Reader_GetString("Kontonummer", True)
                                                        oPayment.E_Account = sAccount
                                                    Loop
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As System.Exception

            ' When a current file is set, the exception carries it, the current payment and the
            ' input filename; otherwise it carries only the message and the cause.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally

            ' Runs on success and on failure, so the database connection is closed in both cases.
            If Not oDAL Is Nothing Then
                oDAL.Close()
                oDAL = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Looks up each payment's customer number in an Excel workbook and, on a qualifying row,
    ''' replaces the payment and value dates with that row's date. Returns False if the file is
    ''' missing or any error occurs, and errors are not rethrown.
    ''' </summary>
    Function TreatTeldafenCollection(ByVal oBabelFiles As BabelFiles) As Boolean
        Dim oXLApp As Excel.Application
        Dim oXLWbook As Excel.Workbook
        Dim oXLSheet As Excel.Worksheet
        Dim nRow As Long
        Dim aExcelarray(,) As String
        Dim lEmptyRows As Long
        Dim sExcelFilename As String
        Dim sErrorString As String
        Dim sCustomerNumber As String
        Dim lArrayCounter As Long
        Dim sInvoiceDate As String

        Try

            ' The workbook path comes from the profile. It is used only when the first file's
            ' StatusCode differs from "00"; otherwise nothing is changed and True is returned.
            sExcelFilename = oBabelFiles.VB_Profile.Custom1Value

            ' Check that right file is inputted and that we have the file
            If oBabelFiles.Item(1).StatusCode <> "00" Then
                ' Dir returns an empty string when the path does not exist, which leads to the
                ' message box and a False result.
                If Dir(sExcelFilename) <> "" Then

                    sErrorString = "Klar for å åpne Excel avtalefil"

                    oXLApp = New Excel.Application

                    ' Alerts are turned off so Excel shows no dialogs while the workbook is opened
                    ' read-only.
                    oXLApp.DisplayAlerts = False
                    oXLWbook = oXLApp.Workbooks.Open(getlongpath(sExcelFilename), ReadOnly:=True)
                    oXLSheet = oXLWbook.Worksheets(1)

                    sErrorString = "Etter åpning av Excel avtalefil"

                    ' nRow is incremented before the first read, so reading starts at row 2 and
                    ' row 1 of the sheet is never loaded.
                    nRow = 1
                    lEmptyRows = 0

                    Do
                        nRow = nRow + 1
                        ' The array grows by one column per row read, whether or not the row has
                        ' data. Empty rows leave columns holding Nothing, which never match later.
                        If Array_IsEmpty(aExcelarray) Then
                            ReDim aExcelarray(3, 0)
                        Else
                            ReDim Preserve aExcelarray(3, UBound(aExcelarray, 2) + 1)
                        End If
                        ' Fill with data
                        If oXLSheet.Cells(nRow, 1).Value <> Nothing Then
                            ' Array row 0 takes sheet column 1 (the customer number), row 1 takes
                            ' column 4, row 2 takes column 6 (the date text) and row 3 takes
                            ' column 9 (the status).
                            aExcelarray(0, UBound(aExcelarray, 2)) = oXLSheet.Cells(nRow, 1).Value
                            aExcelarray(1, UBound(aExcelarray, 2)) = oXLSheet.Cells(nRow, 4).Value
                            aExcelarray(2, UBound(aExcelarray, 2)) = oXLSheet.Cells(nRow, 6).Value
                            aExcelarray(3, UBound(aExcelarray, 2)) = oXLSheet.Cells(nRow, 9).Value
                        Else
                            ' The empty-row count is never reset, so the loop stops on the 21st
                            ' empty row met in total, whether or not the empty rows are
                            ' consecutive.
                            lEmptyRows = lEmptyRows + 1
                        End If

                        ' No more applications from the file but search until 20 empty rows
                        If lEmptyRows > 20 Then
                            Exit Do
                        End If
                    Loop

                    sErrorString = "Etter gjennomgang, før lukking av  Excel avtalefil"

                    'Close the AvtaleBibliotek
                    oXLSheet = Nothing
                    ' Each object is set to Nothing right after being closed. The Finally block
                    ' closes whatever is still set, so this keeps it from closing the object a
                    ' second time.
                    oXLWbook.Close()
                    oXLWbook = Nothing
                    oXLApp.Quit()
                    oXLApp = Nothing
                    sErrorString = "Etter lukking av Excel avtalefil"

                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                ' Only the first invoice's CustomerNo is matched. A payment with
                                ' no invoices raises an error, and the routine then returns False.
                                sCustomerNumber = oPayment.Invoices(1).CustomerNo
                                For lArrayCounter = 0 To UBound(aExcelarray, 2)
                                    ' A row qualifies when column 1 equals the customer number,
                                    ' column 4 is exactly "11000100" and column 9 is exactly "OK".
                                    ' The first qualifying row is used and the search stops.
                                    If aExcelarray(0, lArrayCounter) = sCustomerNumber _
                                    And aExcelarray(1, lArrayCounter) = "11000100" _
                                    And aExcelarray(3, lArrayCounter) = "OK" Then
                                        sInvoiceDate = aExcelarray(2, lArrayCounter)
                                        ' Assumes the date text is laid out as dd.mm.yyyy. The
                                        ' last four characters, then characters 4-5, then
                                        ' characters 1-2 are joined, so "dd.mm.yyyy" becomes
                                        ' "yyyymmdd".
                                        oPayment.DATE_Payment = Right$(sInvoiceDate, 4) & Mid$(sInvoiceDate, 4, 2) & Mid$(sInvoiceDate, 1, 2)
                                        oPayment.DATE_Value = oPayment.DATE_Payment
                                        Exit For
                                    End If
                                Next lArrayCounter
                            Next oPayment
                        Next oBatch
                    Next oBabelFile

                Else
                    ' A missing workbook stops the routine with a visible message and a False
                    ' result before any payment is touched.
                    MsgBox("AVBRYTER" & vbCrLf & "Finner ikke filen " & sExcelFilename)
                    TreatTeldafenCollection = False
                    Exit Function
                End If
            Else
                ' Do nothing
            End If

            TreatTeldafenCollection = True

        Catch ex As Exception
            ' Errors are swallowed here, so the caller learns of them only through the False
            ' result.
            TreatTeldafenCollection = False

        Finally
            ' Closes Excel after an error part-way through. On the normal path both objects are
            ' already Nothing.
            If Not oXLWbook Is Nothing Then
                oXLWbook.Close()
                oXLWbook = Nothing
            End If
            If Not oXLApp Is Nothing Then
                oXLApp.Quit()
                oXLApp = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Looks up each payment's debit account in the profile's client setup to find a country code.
    ''' It then fills in statistics codes, receiver name and merged freetext, depending on whether
    ''' PayType is "I" and on the account's country.
    ''' </summary>
    Public Function Treat_MiroRex(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean
        Dim sCountryCode As String
        Dim sInvoiceText As String

        Try

            Treat_MiroRex = True

            ' Set BANK_AccountCountryCode = debitCountryCode in clientsetup

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' This starting value makes the first payment of every batch differ from
                    ' sOwnAccount, which forces a lookup. Later payments in the batch reuse that
                    ' lookup until I_Account changes.
                    Dim sOwnAccount As String = "zzzzzzzzzzzzzzzzzzzz"
                    Dim bClientFound As Boolean = False
                    Dim sBankCountryCode As String = ""
                    For Each oPayment In oBatch.Payments


                        If oPayment.I_Account <> sOwnAccount Then
                            ' New account on this batch
                            sOwnAccount = oPayment.I_Account
                            bClientFound = False
                            sBankCountryCode = ""
                            ' Searches every file setup and client for the first account equal to
                            ' I_Account. The two checks below break out of the outer loops once it
                            ' is found.
                            For Each oFilesetup In oProfile.FileSetups
                                For Each oClient In oFilesetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        If oaccount.Account = oPayment.I_Account Then
                                            bClientFound = True
                                            ' if missing debitcountrycode, us swiftcode
                                            If EmptyString(oaccount.DebitAccountCountryCode) Then
                                                ' With no debit country code, the country is taken
                                                ' from characters 5-6 of the SWIFT/BIC address,
                                                ' which hold its country code. In that case
                                                ' sBankCountryCode stays empty, so
                                                ' BANK_AccountCountryCode is left as imported.
                                                sCountryCode = Mid(oaccount.SWIFTAddress, 5, 2)
                                            Else
                                                sCountryCode = oaccount.DebitAccountCountryCode
                                                sBankCountryCode = sCountryCode
                                            End If
                                            Exit For
                                        End If
                                    Next oaccount
                                    If bClientFound Then
                                        Exit For
                                    End If
                                Next oClient
                                If bClientFound Then
                                    Exit For
                                End If
                            Next oFilesetup

                            ' Err.Raise throws into the Catch below, which wraps it in a
                            ' PaymentException, so an unknown account aborts the whole run.
                            If Not bClientFound Then
                                ' We have not found a necessary client. Abort !
                                Err.Raise(10001, "TreatF&H", "Finner ikke konto " & oPayment.I_Account & " i klientoppsettet." & vbCrLf & vbCrLf & "Kontakt ZenlaFen!")
                                Treat_MiroRex = False
                            End If
                        End If
                        If Not EmptyString(sBankCountryCode) Then
                            oPayment.BANK_AccountCountryCode = sBankCountryCode
                        End If

                        sInvoiceText = "" ' Could bypass compiler warnings

                        ' Changes on norwegian payments only
                        For Each oInvoice In oPayment.Invoices
                            ' sCountryCode comes from the latest account lookup and carries over
                            ' to later payments on the same account.
                            If oPayment.PayType = "I" Then
                                ' Norwegian accounts
                                If sCountryCode = "NO" Then
                                    ' Use statistical code 14 (from 2012- not 13)
                                    If EmptyString(oInvoice.STATEBANK_Code) Then
                                        ' Existing codes and texts are kept, and only empty ones
                                        ' get the defaults.
                                        oInvoice.STATEBANK_Code = "14"
                                    End If
                                    If EmptyString(oInvoice.STATEBANK_Text) Then
                                        oInvoice.STATEBANK_Text = "Salg/kjøp varer"
                                    End If
                                    If EmptyString(oPayment.E_Name) Then
                                        oPayment.E_Name = "NN"
                                    End If
                                Else
                                    ' International:
                                    ' Always use 101 as statistical-export code
                                    If EmptyString(oInvoice.STATEBANK_Code) Then
                                        oInvoice.STATEBANK_Code = "101"
                                    End If
                                End If
                                ' Merge all freetexts to one freetext
                                sInvoiceText = ""
                                ' Worked example: freetexts "A" and "B" build " A B". Every line
                                ' is cleared, then the trimmed "A B" is written to the first line,
                                ' leaving the later lines empty but still present.
                                For Each oFreeText In oInvoice.Freetexts
                                    sInvoiceText = sInvoiceText & " " & oFreeText.Text
                                    oFreeText.Text = ""
                                Next oFreeText
                                If oInvoice.Freetexts.Count > 0 Then
                                    oInvoice.Freetexts.Item(1).Text = Trim$(sInvoiceText)
                                End If
                            Else
                                ' Utlandsposter
                                If sCountryCode = "NO" Then
                                    ' 15.02.2018 - legges til rett for å få med norske mottakere på utlandsbetalinger
                                    If EmptyString(oPayment.E_Name) Then
                                        ' For payments whose PayType is not "I", only a missing
                                        ' receiver name is filled, and only when the account
                                        ' country is NO. Statistics codes and freetexts are left
                                        ' unchanged.
                                        oPayment.E_Name = "NN"
                                    End If
                                End If
                            End If

                        Next

                    Next oPayment

                Next oBatch

            Next oBabelFile

        Catch ex As System.Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try


    End Function
    ''' <summary>
    ''' Strips a leading slash from E_Account and defaults statistics code and text on invoices
    ''' whose PayType is "I". On other invoices it turns freetext into an invoice number when no
    ''' reference exists, then deletes all freetexts.
    ''' </summary>
    Public Function Treat_Telriro(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean
        Dim iCounter As Integer
        Dim sInvoiceText As String

        Try

            Treat_Telriro = True

            For Each oBabelFile In oBabelFiles
                ' Check files for deviations/errors

                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        'Remove a leading "/" from Jernias account no.
                        If Left$(oPayment.E_Account, 1) = "/" Then
                            oPayment.E_Account = Mid$(oPayment.E_Account, 2)
                        End If

                        For Each oInvoice In oPayment.Invoices
                            If oPayment.PayType = "I" Then
                                ' An empty code or "01" is replaced by "14" and its text is
                                ' overwritten as well. Other codes keep their text unless that
                                ' text is empty.
                                If EmptyString(oInvoice.STATEBANK_Code) Or oInvoice.STATEBANK_Code = "01" Then
                                    oInvoice.STATEBANK_Code = "14"
                                    oInvoice.STATEBANK_Text = "Salg/kjøp varer"
                                End If
                                If EmptyString(oInvoice.STATEBANK_Text) Then
                                    oInvoice.STATEBANK_Text = "Salg/kjøp varer"
                                End If

                            Else
                                ' utenlandspostene skal bort
                                If Trim$(oInvoice.InvoiceNo) = "" And Trim$(oInvoice.Unique_Id) = "" _
                                    And Trim$(oInvoice.CustomerNo) = "" Then
                                    ' Put all freetexts in invoice.invoiceno
                                    sInvoiceText = ""
                                    ' Example: freetexts "ABC" and "DEF" give "ABC DEF ", which
                                    ' Left$ keeps whole because it is under 20 characters. Longer
                                    ' joins are cut at 20.
                                    For Each oFreeText In oInvoice.Freetexts
                                        sInvoiceText = sInvoiceText & oFreeText.Text & " "
                                    Next oFreeText
                                    oInvoice.InvoiceNo = Left$(sInvoiceText, 20)
                                End If

                                If oInvoice.Freetexts.Count > 0 Then
                                    ' Removal runs from the last index down, so deleting an item
                                    ' does not shift the indices still to be visited.
                                    For iCounter = oInvoice.Freetexts.Count To 1 Step -1
                                        oInvoice.Freetexts.Remove(iCounter)
                                    Next iCounter
                                End If
                            End If
                        Next oInvoice

                    Next oPayment

                Next oBatch

            Next oBabelFile

        Catch ex As System.Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sets every payment's charge flags to ChargeMeAbroad False and ChargeMeDomestic True,
    ''' overriding whatever was imported.
    ''' </summary>
    Public Function Treat_Dolphin(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean

        Try

            Treat_Dolphin = True

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.MON_ChargeMeAbroad = False
                        oPayment.MON_ChargeMeDomestic = True
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As System.Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Removes batches whose first payment has StatusCode "01", then removes files left with no
    ''' batches.
    ''' </summary>
    Function Treat_DorleriaReturn(ByVal oBabelFiles As BabelFiles) As Boolean
        Dim lCounter As Long
        Dim lBatchCounter As Long

        Try

            Treat_DorleriaReturn = True


            ' Both loops count downwards, so removing an item leaves the indices of unvisited
            ' items unchanged.
            For lCounter = oBabelFiles.Count To 1 Step -1

                oBabelFile = oBabelFiles.Item(lCounter)

                For lBatchCounter = oBabelFile.Batches.Count To 1 Step -1

                    ' Only the first payment's status decides, and batches with no payments are
                    ' kept.
                    If oBabelFile.Batches(lBatchCounter).Payments.Count > 0 Then
                        If oBabelFile.Batches(lBatchCounter).Payments(1).StatusCode = "01" Then
                            oBabelFile.Batches.Remove(lBatchCounter)
                        End If
                    End If

                Next lBatchCounter

                ' 04.09.2019 - lagt inn sjekk her, if no batches, remove from Babelfiles
                If oBabelFile.Batches.Count = 0 Then
                    ' This also removes files that had no batches to begin with.
                    oBabelFiles.Remove(lCounter)
                End If
            Next lCounter

        Catch ex As System.Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Handles payments whose receiver account starts with one of five three-character prefixes.
    ''' Each such payment gets PayCode 301 and, on every invoice, a Unique_Id built from the prefix
    ''' and the first freetext.
    ''' </summary>
    Function Treat_Dallavik(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean
        Dim sPrefix As String

        Try

            Treat_Dallavik = True

            ' Import from text-file, and export to KId With the use of exportextracode

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' E_Account must hold at least three characters; otherwise Substring
                        ' throws and the Catch wraps the error.
                        sPrefix = oPayment.E_Account.Substring(0, 3)
                        If sPrefix = "71*" Or sPrefix = "73*" Or sPrefix = "75*" Or sPrefix = "04*" Or sPrefix = "15*" Then
                            oPayment.E_Account = oPayment.E_Account.Substring(3)
                            oPayment.PayCode = "301"
                            For Each oInvoice In oPayment.Invoices
                                ' Example: E_Account "71*12345678901" becomes "12345678901", and a
                                ' first freetext " 998877 " gives Unique_Id "71998877". Every
                                ' invoice needs at least one freetext here.
                                oInvoice.Unique_Id = Left(sPrefix, 2) & Trim(oInvoice.Freetexts(1).Text)
                            Next
                        End If
                    Next
                Next
            Next

        Catch ex As System.Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function

End Module
