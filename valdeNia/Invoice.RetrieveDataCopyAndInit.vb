Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Public Class Invoice


#Region "Local variables"
#End Region

    ''' <summary>
    ''' Maps the invoice row the reader is currently on into this object by fixed column positions 0
    ''' to 44, so the caller must already have called Read and the SELECT must return columns in
    ''' exactly this order. It then loads this invoice's freetexts with a second query on the same
    ''' connection. Returns True when there are no freetext rows or when every freetext row loads,
    ''' and False as soon as one freetext fails to load.
    ''' </summary>
    Function RetrieveData(ByVal bSQLServer As Boolean, ByRef myBBDB_AccessInvoiceReader As OleDb.OleDbDataReader, ByRef myBBDB_AccessConnection As OleDb.OleDbConnection, ByRef bOpenItemsOnly As Boolean, ByRef iCompanyNo As Short, ByRef lBabelFile_ID As Integer, ByRef lBatch_ID As Integer, ByRef lPayment_ID As Integer, ByRef bUseProfile As Boolean) As Boolean
        Dim bReturnValue As Boolean
        Dim lCounter As Integer
        Dim sSelectPart As String
        Dim myFreetext As Freetext
        Dim sMySQL As String
        Dim lInvoice_ID As Integer
        Dim myBBDB_AccessFreetextReader As OleDb.OleDbDataReader = Nothing
        Dim myBBDB_AccessCommand As OleDb.OleDbCommand = Nothing

        Try
            ' Column 0 is used twice: as nIndex, and as the Invoice_ID key in the freetext query
            ' below.
            lInvoice_ID = myBBDB_AccessInvoiceReader.GetInt32(0)

            Me.nIndex = myBBDB_AccessInvoiceReader.GetInt32(0)
            Me.sStatusCode = myBBDB_AccessInvoiceReader.GetString(1)
            Me.bCancel = myBBDB_AccessInvoiceReader.GetBoolean(2)
            ' Nullable amount columns fall back to 0. For nullable text columns that have an Else
            ' branch, NULL becomes "". For those without one, a NULL leaves the field with
            ' whatever value it already held.
            If Not myBBDB_AccessInvoiceReader.IsDBNull(3) Then
                Me.nMON_DiscountAmount = myBBDB_AccessInvoiceReader.GetDouble(3)
            Else
                Me.nMON_DiscountAmount = 0
            End If
            Me.nMON_InvoiceAmount = myBBDB_AccessInvoiceReader.GetDouble(4)
            Me.nMON_TransferredAmount = myBBDB_AccessInvoiceReader.GetDouble(5)
            Me.nMON_AccountAmount = myBBDB_AccessInvoiceReader.GetDouble(6)
            Me.nMON_LocalAmount = myBBDB_AccessInvoiceReader.GetDouble(7)
            Me.bAmountSetTransferred = myBBDB_AccessInvoiceReader.GetBoolean(8)
            Me.bAmountSetInvoice = myBBDB_AccessInvoiceReader.GetBoolean(9)
            Me.sREF_Own = RetrieveIllegalCharactersInString(myBBDB_AccessInvoiceReader.GetString(10))
            ' Whatever RetrieveIllegalCharactersInString returns, a Nothing result is turned into
            ' "" so later string work does not meet Nothing.
            If Me.sREF_Own Is Nothing Then
                Me.sREF_Own = ""
            End If
            Me.sREF_Bank = RetrieveIllegalCharactersInString(myBBDB_AccessInvoiceReader.GetString(11))
            If Me.sREF_Bank Is Nothing Then
                Me.sREF_Bank = ""
            End If
            ' Here a NULL column skips the assignment. The Nothing test that follows only matters
            ' if the field was Nothing before, so a NULL normally keeps the constructor's "".
            If Not myBBDB_AccessInvoiceReader.IsDBNull(12) Then
                Me.sInvoiceNo = RetrieveIllegalCharactersInString(myBBDB_AccessInvoiceReader.GetString(12))
            End If
            If Me.sInvoiceNo Is Nothing Then
                Me.sInvoiceNo = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(13) Then
                Me.sCustomerNo = RetrieveIllegalCharactersInString(myBBDB_AccessInvoiceReader.GetString(13))
            End If
            If Me.sCustomerNo Is Nothing Then
                Me.sCustomerNo = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(14) Then
                Me.sUnique_Id = myBBDB_AccessInvoiceReader.GetString(14)
            End If
            If Me.sUnique_Id Is Nothing Then
                Me.sUnique_Id = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(15) Then
                Me.sSTATEBANK_Code = myBBDB_AccessInvoiceReader.GetString(15)
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(16) Then
                Me.sSTATEBANK_Text = myBBDB_AccessInvoiceReader.GetString(16)
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(17) Then
                Me.sSTATEBANK_DATE = myBBDB_AccessInvoiceReader.GetString(17)
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(18) Then
                Me.sExtra1 = myBBDB_AccessInvoiceReader.GetString(18)
            End If
            Me.bMATCH_Original = myBBDB_AccessInvoiceReader.GetBoolean(19)
            Me.bMATCH_Final = myBBDB_AccessInvoiceReader.GetBoolean(20)
            Me.bMATCH_Matched = myBBDB_AccessInvoiceReader.GetBoolean(21)
            If Not myBBDB_AccessInvoiceReader.IsDBNull(22) Then
                Me.sMyField = myBBDB_AccessInvoiceReader.GetString(22)
            End If
            ' The integer column is assigned straight to the enum field; Option Strict Off allows
            ' this implicit conversion.
            Me.eMATCH_Type = myBBDB_AccessInvoiceReader.GetInt32(23)
            If Not myBBDB_AccessInvoiceReader.IsDBNull(24) Then
                Me.sMATCH_ID = myBBDB_AccessInvoiceReader.GetString(24)
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(25) Then
                Me.sMATCH_ClientNo = myBBDB_AccessInvoiceReader.GetString(25)
            Else
                Me.sMATCH_ClientNo = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(26) Then
                Me.sMATCH_VATCode = myBBDB_AccessInvoiceReader.GetString(26)
            Else
                Me.sMATCH_VATCode = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(27) Then
                Me.sMATCH_ERPName = myBBDB_AccessInvoiceReader.GetString(27)
            Else
                sMATCH_ERPName = ""
            End If
            Me.bMATCH_PartlyPaid = myBBDB_AccessInvoiceReader.GetBoolean(28)
            If Not myBBDB_AccessInvoiceReader.IsDBNull(29) Then
                Me.nMON_CurrencyAmount = myBBDB_AccessInvoiceReader.GetDouble(29)
            Else
                Me.nMON_CurrencyAmount = 0
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(30) Then
                ' From here on, text columns are trimmed before they are stored. Each has an
                ' explicit "" fallback, so these fields are never Nothing after a read.
                Me.sMON_Currency = myBBDB_AccessInvoiceReader.GetString(30).Trim
            Else
                Me.sMON_Currency = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(31) Then
                Me.sDim1 = myBBDB_AccessInvoiceReader.GetString(31).Trim
            Else
                Me.sDim1 = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(32) Then
                Me.sDim2 = myBBDB_AccessInvoiceReader.GetString(32).Trim
            Else
                Me.sDim2 = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(33) Then
                Me.sDim3 = myBBDB_AccessInvoiceReader.GetString(33).Trim
            Else
                Me.sDim3 = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(34) Then
                Me.sDim4 = myBBDB_AccessInvoiceReader.GetString(34).Trim
            Else
                Me.sDim4 = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(35) Then
                Me.sDim5 = myBBDB_AccessInvoiceReader.GetString(35).Trim
            Else
                Me.sDim5 = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(36) Then
                Me.sDim6 = myBBDB_AccessInvoiceReader.GetString(36).Trim
            Else
                Me.sDim6 = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(37) Then
                Me.sDim7 = myBBDB_AccessInvoiceReader.GetString(37).Trim
            Else
                Me.sDim7 = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(38) Then
                Me.sDim8 = myBBDB_AccessInvoiceReader.GetString(38).Trim
            Else
                Me.sDim8 = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(39) Then
                Me.sDim9 = myBBDB_AccessInvoiceReader.GetString(39).Trim
            Else
                Me.sDim9 = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(40) Then
                Me.sDim10 = myBBDB_AccessInvoiceReader.GetString(40).Trim
            Else
                Me.sDim10 = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(41) Then
                Me.sMyField2 = myBBDB_AccessInvoiceReader.GetString(41).Trim
            Else
                Me.sMyField2 = ""
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(42) Then
                Me.sMyField3 = myBBDB_AccessInvoiceReader.GetString(42).Trim
            Else
                Me.sMyField3 = ""
            End If
            ' A NULL flag reads as False, matching the constructor default.
            If Not myBBDB_AccessInvoiceReader.IsDBNull(43) Then
                Me.bBackPayment = myBBDB_AccessInvoiceReader.GetBoolean(43)
            Else
                Me.bBackPayment = False
            End If
            If Not myBBDB_AccessInvoiceReader.IsDBNull(44) Then
                Me.sBackPaymentAccount = myBBDB_AccessInvoiceReader.GetString(44).Trim
            Else
                Me.sBackPaymentAccount = ""
            End If

            ' Freetext:
            sSelectPart = "SELECT Freetext_ID, Qualifier, XText "
            ' Str puts a leading space before non-negative numbers, which Trim removes: Str(5)
            ' gives " 5" and Trim gives "5". The five keys tie each freetext to this exact
            ' invoice, and ORDER BY Freetext_ID keeps freetexts in their stored order.
            sMySQL = sSelectPart & "FROM [Freetext] WHERE Company_ID = " & Trim(Str(iCompanyNo)) & " AND BabelFile_ID = " & Trim(Str(lBabelFile_ID)) & " AND Batch_ID = " & Trim(Str(lBatch_ID)) & " AND Payment_ID = " & Trim(Str(lPayment_ID)) & " AND Invoice_ID = " & Trim(Str(lInvoice_ID)) & " ORDER BY Freetext_ID"


            ' The command is created on the caller's connection, which must already be open for
            ' ExecuteReader to work. It has a 120-second timeout and lives only for this call.
            If myBBDB_AccessCommand Is Nothing Then
                myBBDB_AccessCommand = myBBDB_AccessConnection.CreateCommand
                myBBDB_AccessCommand.CommandType = CommandType.Text
                myBBDB_AccessCommand.CommandTimeout = 120
                myBBDB_AccessCommand.Connection = myBBDB_AccessConnection
            End If
            If Not myBBDB_AccessFreetextReader Is Nothing Then
                If Not myBBDB_AccessFreetextReader.IsClosed Then
                    myBBDB_AccessFreetextReader.Close()
                End If
            End If

            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessFreetextReader = myBBDB_AccessCommand.ExecuteReader()
            ' The Freetexts collection is replaced only when rows exist. With no rows, the
            ' collection from the constructor stays as it is and the method counts as a success.
            If myBBDB_AccessFreetextReader.HasRows Then
                Me.oFreetexts = New valdeNia.Freetexts
                While myBBDB_AccessFreetextReader.Read
                    ' Each row gets a fresh freetext added to the collection, which then reads its
                    ' own values from the reader's current row.
                    myFreetext = Me.oFreetexts.Add("")
                    If myFreetext.RetrieveData(bSQLServer, myBBDB_AccessFreetextReader) Then
                        'All OK
                        bReturnValue = True
                    Else
                        'Something went wrong
                        bReturnValue = False
                        ' On the first failed freetext the loop stops. Freetexts already added
                        ' stay in the collection.
                        Exit While
                    End If
                End While
            Else
                bReturnValue = True
            End If

        Catch ex As Exception
            ' The exception is rethrown with the same message and the original as its inner
            ' exception, so the caller still sees the real cause.
            Throw New Exception(ex.Message, ex)

        Finally
            ' Runs on success and on error alike. The freetext reader is closed and the command
            ' disposed, but the invoice reader and the connection belong to the caller and are
            ' left open.
            If Not myBBDB_AccessFreetextReader Is Nothing Then
                If Not myBBDB_AccessFreetextReader.IsClosed Then myBBDB_AccessFreetextReader.Close()
                myBBDB_AccessFreetextReader = Nothing
            End If
            If Not myBBDB_AccessCommand Is Nothing Then
                myBBDB_AccessCommand.Dispose()
                myBBDB_AccessCommand = Nothing
            End If
        End Try


        Return bReturnValue

    End Function
    ''' <summary>
    ''' Builds a new Invoice through its constructor, then copies values across through the public
    ''' properties. Fields not assigned here, such as nIndex, the freetexts, sInvoiceDate, the
    ''' amount-set flags and the back-payment fields, are not taken from this object.
    ''' </summary>
    Public Function CopyObject() As Invoice
        Dim myPar As New valdeNia.Invoice

        myPar.VB_Profile = Me.oProfile
        myPar.Cargo = Me.oCargo
        myPar.StatusCode = Me.sStatusCode
        myPar.Visma_StatusCode = Me.sVisma_StatusCode
        myPar.Cancel = Me.bCancel  'Added 26.05.2017
        myPar.MON_DiscountAmount = Me.nMON_DiscountAmount
        myPar.MON_InvoiceAmount = Me.nMON_InvoiceAmount
        myPar.MON_TransferredAmount = Me.nMON_TransferredAmount
        myPar.MON_AccountAmount = Me.nMON_AccountAmount
        myPar.MON_LocalAmount = Me.nMON_LocalAmount
        myPar.REF_Own = Me.sREF_Own
        myPar.REF_Bank = Me.sREF_Bank
        ' The copy takes its Invoice_ID from the string field sInvoice_ID, not from nIndex, which
        ' RetrieveData fills from column 0.
        myPar.Invoice_ID = Me.sInvoice_ID
        myPar.InvoiceNo = Me.sInvoiceNo
        myPar.CustomerNo = Me.sCustomerNo
        myPar.SupplierNo = Me.sSupplierNo
        myPar.Unique_Id = Me.sUnique_Id
        myPar.STATEBANK_Code = Me.sSTATEBANK_Code
        myPar.STATEBANK_Text = Me.sSTATEBANK_Text
        myPar.STATEBANK_DATE = Me.sSTATEBANK_DATE
        myPar.Extra1 = Me.sExtra1
        myPar.ImportFormat = Me.iImportFormat
        myPar.MATCH_Original = Me.bMATCH_Original
        myPar.MATCH_Final = Me.bMATCH_Final
        myPar.MATCH_Matched = Me.bMATCH_Matched
        myPar.MATCH_MatchType = Me.eMATCH_Type
        myPar.MATCH_ID = Me.sMATCH_ID
        myPar.MATCH_ClientNo = Me.sMATCH_ClientNo
        myPar.MATCH_VATCode = Me.sMATCH_VATCode
        myPar.MATCH_PartlyPaid = Me.bMATCH_PartlyPaid
        myPar.MATCH_ERPName = Me.sMATCH_ERPName
        myPar.CargoFTX = Me.sCargoFTX
        myPar.MyField = Me.sMyField  'Added 18.05.2018
        myPar.ToSpecialReport = Me.bToSpecialReport   'Added 06.03.2019
        myPar.MON_CurrencyAmount = Me.nMON_CurrencyAmount   'Added 19.06.2020
        myPar.MON_Currency = Me.sMON_Currency
        myPar.Dim1 = Me.sDim1
        myPar.Dim2 = Me.sDim2
        myPar.Dim3 = Me.sDim3
        myPar.Dim4 = Me.sDim4
        myPar.Dim5 = Me.sDim5
        myPar.Dim6 = Me.sDim6
        myPar.Dim7 = Me.sDim7
        myPar.Dim8 = Me.sDim8
        myPar.Dim9 = Me.sDim9
        myPar.Dim10 = Me.sDim10
        myPar.MyField2 = Me.sMyField2
        myPar.MyField3 = Me.sMyField3

        ' The result is returned by assigning to the function name.
        CopyObject = myPar

    End Function


    ''' <summary>
    ''' Sets every field to a known default so the readers and RetrieveData can concatenate and
    ''' compare without meeting Nothing. Status codes start as "00". Both match flags start True
    ''' with Matched False, and the match type starts as an open invoice.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        oErrorObjects = New ErrorObjects
        ' Creating the collection here lets every reader call oFreetexts.Add without a null check.
        ' RetrieveData replaces it only when freetext rows are found.
        oFreetexts = New Freetexts
        Me.sStatusCode = "00"
        Me.sVisma_StatusCode = "00"
        Me.bCancel = False
        Me.bExported = False
        Me.nMON_DiscountAmount = 0
        Me.nMON_InvoiceAmount = 0
        Me.nMON_TransferredAmount = 0
        Me.nMON_AccountAmount = 0
        Me.nMON_LocalAmount = 0
        Me.bAmountSetInvoice = False
        Me.bAmountSetTransferred = False
        Me.sREF_Own = ""
        Me.sREF_Bank = ""
        Me.sInvoice_ID = ""
        Me.sInvoiceNo = ""
        Me.sCustomerNo = ""
        Me.sSupplierNo = ""
        Me.sUnique_Id = ""
        Me.sInvoiceDate = ""
        Me.sSTATEBANK_Code = ""
        Me.sSTATEBANK_Text = ""
        Me.sExtra1 = ""
        Me.iImportFormat = 0
        Me.bMATCH_Original = True
        Me.bMATCH_Final = True  'If this property is true, the invoice is final matched.
        'Invoices that are not matched will not be written to BabelFile.
        Me.bMATCH_Matched = False
        Me.sMyField = ""
        Me.eMATCH_Type = BabelFiles.MatchType.OpenInvoice
        Me.eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.NotStructured
        Me.sMATCH_ID = ""
        Me.sMATCH_ClientNo = ""
        Me.sMATCH_VATCode = ""
        Me.bMATCH_PartlyPaid = False
        Me.sMATCH_ERPName = ""
        Me.bToSpecialReport = False
        ' sVisma_FrmNo is left Nothing. VB's & operator treats Nothing as "", so
        ' ReadVisma_Database can still join it into sREF_Own.
        Me.sVisma_FrmNo = Nothing
        Me.nMON_CurrencyAmount = 0
        Me.sMON_Currency = ""
        Me.sDim1 = ""
        Me.sDim2 = ""
        Me.sDim3 = ""
        Me.sDim4 = ""
        Me.sDim5 = ""
        Me.sDim6 = ""
        Me.sDim7 = ""
        Me.sDim8 = ""
        Me.sDim9 = ""
        Me.sDim10 = ""
        Me.sMyField2 = ""
        Me.sMyField3 = ""
        Me.bBackPayment = False
        Me.sBackPaymentAccount = ""

    End Sub

    ''' <summary>
    ''' The base constructor runs first, then the defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        'UPGRADE_NOTE: Object oFreetexts may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        oFreetexts = Nothing
    End Sub

    ''' <summary>
    ''' Consumes consecutive records from oFile, dispatching on the three-character record type in
    ''' columns 1-3. Some types fill fields, cargo values or freetexts; others only set sMemo. The
    ''' only Exit Do is at end of stream, so the loop keeps reading records until the file is done.
    ''' It returns the buffer as last read.
    ''' </summary>
    Private Function ReadValrobex_S2000_PAYMULFile() As String
        Dim sUnique_Id As String
        Dim iPos As Short
        Dim bContinue As Boolean
        Dim sMemo As String
        Dim nCents As Double
        Dim nDueDate As Double
        Dim myFreeText As valdeNia.Freetext

        Do While True

            bContinue = True
            Select Case Mid(Me.sImportLineBuffer, 1, 3)
                Case "000" ' FirmaNr
                    sMemo = "Leser 000-record, BabelFile / ReadValrobex_S2000_PAYMULFile()"

                Case "020" ' Bruker
                    sMemo = "Leser 020-record, bFromLevelUnder = True, Invoice / ReadValrobex_S2000_PAYMULFile()"

                Case "040" ' Forsendelsesinfo
                    sMemo = "Leser 040-record, Invoice / ReadValrobex_S2000_PAYMULFile()"

                Case "070" ' Hovedtransaksjon beløp- og statistikkinfo
                    sMemo = "Tolker 070-record, Invoice / ReadValrobex_S2000_PAYMULFile()"
                    ' Record 070 has a 3-character code at columns 4-6 and a 70-character text at
                    ' columns 7-76. Cargo's FreeText receives the two joined.
                    Me.sSTATEBANK_Code = Mid(Me.sImportLineBuffer, 4, 3)
                    Me.sSTATEBANK_Text = Mid(Me.sImportLineBuffer, 7, 70)
                    Me.oCargo.FreeText = Me.sSTATEBANK_Code & Me.sSTATEBANK_Text

                Case "071" ' Navn/adresseinfo til statssdervisning
                    sMemo = "Tolker 071-record, Invoice / ReadValrobex_S2000_PAYMULFile()"
                    ' The first text slot (columns 4-37) is always added, even if blank. The
                    ' second slot (columns 38-72) is added only when it is not empty.
                    myFreeText = Me.oFreetexts.Add("")
                    myFreeText.Text = Mid(Me.sImportLineBuffer, 4, 34)
                    If Not EmptyString(Mid(Me.sImportLineBuffer, 38, 35)) Then
                        myFreeText = Me.oFreetexts.Add("")
                        myFreeText.Text = Mid(Me.sImportLineBuffer, 38, 35)
                    End If

                Case "072" ' Navn/adresseinfo til mottaker
                    sMemo = "Leser 072-record, Invoice / ReadValrobex_S2000_PAYMULFile()"

                Case "078" ' Hovedtransaksjons- tilleggsinfo vedr betaling - fakturanr
                    sMemo = "Tolker 078-record, Invoice / ReadValrobex_S2000_PAYMULFile()"
                    ' Columns 4-73 are appended to Cargo.Temp, so consecutive 078 records build up
                    ' one string across iterations.
                    Me.oCargo.Temp = Me.oCargo.Temp & Mid(Me.sImportLineBuffer, 4, 70)

                Case "080" ' Transaksjonsinfo - kontroll
                    sMemo = "Leser 080-record, Invoice / ReadValrobex_S2000_PAYMULFile()"

                Case "081" ' Navn/adresseinfo til statligfordring
                    sMemo = "Leser 081-record, DENNE ER ENNÅ IKKE PROGRAMMERT. Invoice / ReadValrobex_S2000_PAYMULFile()"
                    ' Record types 081, 082, 083 and 089 are passed to BabelImportError with the
                    ' import format, input file name, memo plus the raw line, and the current line
                    ' number.
                    BabelError.BabelImportError(Me.iImportFormat, Me.oCargo.FilenameIn, sMemo & " " & Me.sImportLineBuffer, "10010-005", "", "", "", Me.oFile.Line)

                Case "082" ' Navn/adresseinfo til sluttmottaker
                    sMemo = "Leser 082-record, DENNE ER ENNÅ IKKE PROGRAMMERT. Invoice / ReadValrobex_S2000_PAYMULFile()"
                    BabelError.BabelImportError(Me.iImportFormat, Me.oCargo.FilenameIn, sMemo & " " & Me.sImportLineBuffer, "10010-005", "", "", "", Me.oFile.Line)

                Case "083" ' Transaksjons tilleggsinfo kid/mandatref.blad1
                    sMemo = "Leser 083-record, DENNE ER ENNÅ IKKE PROGRAMMERT. Invoice / ReadValrobex_S2000_PAYMULFile()"
                    BabelError.BabelImportError(Me.iImportFormat, Me.oCargo.FilenameIn, sMemo & " " & Me.sImportLineBuffer, "10010-005", "", "", "", Me.oFile.Line)

                Case "084" ' Transaksjons tilleggsinfo kid/mandatref.blad2
                    sMemo = "Tolker 084-record, Invoice / ReadValrobex_S2000_PAYMULFile()"
                    ' Unique_Id takes columns 4-38 without trimming, so trailing spaces are kept.
                    Me.sUnique_Id = Mid(Me.sImportLineBuffer, 4, 35)
                    Me.oCargo.PayCode = "301"

                Case "089" ' Navn/adresseinfo til betaler
                    sMemo = "Leser 089-record, DENNE ER ENNÅ IKKE PROGRAMMERT. Invoice / ReadValrobex_S2000_PAYMULFile()"
                    BabelError.BabelImportError(Me.iImportFormat, Me.oCargo.FilenameIn, sMemo & " " & Me.sImportLineBuffer, "10010-005", "", "", "", Me.oFile.Line)

                Case Else
                    ' Invalid recordtype for this structure
                    'Just to prevent looping, in case a corrupt file
                    BabelError.BabelImportError(Me.iImportFormat, Me.oCargo.FilenameIn, sMemo & " " & Me.sImportLineBuffer, "10010-008", "", "", "", Me.oFile.Line)

            End Select

            '' This stops the reading of lines in BabelFile
            If Me.oFile.AtEndOfStream Then
                ' The end test comes after the Select, so the last record is processed before the
                ' loop ends. A new record is read only when the stream has more.
                Exit Do
            End If

            If bContinue Then
                Me.sImportLineBuffer = ReadValrobex_S2000_PAYMULRecord(Me.oFile)
            End If

        Loop
        ' The buffer returned is the last record read, which has already been processed.
        ReadValrobex_S2000_PAYMULFile = Me.sImportLineBuffer

    End Function


    ''' <summary>
    ''' Reads one tab-delimited line and does not advance the file; it returns the same buffer.
    ''' </summary>
    Private Function ReadOBSADEX_ExcelUtbetaling() As String
        ' Invoice-object
        Me.nMON_InvoiceAmount = Val(Replace(Trim(xDelim(Me.sImportLineBuffer, vbTab, 5, "", "", "")), ",", ".")) * 100
        ' Field 5 has its comma replaced by a dot before Val parses it, and it is scaled by 100
        ' before being negated. For example, "1234,50" becomes 1234.5, then 123450, then -123450.
        Me.nMON_InvoiceAmount = Me.nMON_InvoiceAmount * -1
        ' The transferred amount mirrors the negated invoice amount.
        Me.nMON_TransferredAmount = Me.nMON_InvoiceAmount
        Me.bAmountSetInvoice = True '16.03.2017

        Dim sRemainFTX As String
        Dim oFreetext As Freetext

        ' Might have Freetext in KID-field
        sRemainFTX = Trim(xDelim(Me.sImportLineBuffer, vbTab, 20, "", "", ""))
        ' Field 20 is cut into 40-character freetexts, and the last piece is right-padded with
        ' spaces to 40. For example, 95 characters give pieces of 40, 40 and 15, with the last
        ' padded to 40.
        Do While Len(sRemainFTX) > 0
            oFreetext = Me.oFreetexts.Add("")
            oFreetext.Text = Left$(PadRight(sRemainFTX, 40, " "), 40)
            sRemainFTX = Mid$(sRemainFTX, 41)
        Loop

        Me.sUnique_Id = Trim(xDelim(Me.sImportLineBuffer, vbTab, 15, "", "", ""))

        ' A blank field 15 falls back to the fixed value "UTBET", so Unique_Id is never empty
        ' after this reader.
        If EmptyString(Me.sUnique_Id) Then
            Me.sUnique_Id = "UTBET"
        End If

        Return Me.sImportLineBuffer
    End Function

    Private Function ReadCalviNo_US_Penta() As String
        ' The amount is taken from the fixed-width columns 5-19.
        Me.nMON_InvoiceAmount = CDbl(ConvertToAmount(Mid(Me.sImportLineBuffer, 5, 15), "", ".", True, False))
        Me.bAmountSetInvoice = True
        Dim oFreetext As Freetext

        ' Lines starting with "A" or "L" carry two 40-character text slots at columns 557 and 597.
        ' Other lines use up to four 35-character slots at columns 557, 637, 672 and 707. In both
        ' layouts the first slot is added even when blank.
        If Left$(Me.sImportLineBuffer, 1) = "A" Or Left$(Me.sImportLineBuffer, 1) = "L" Then
            ' Adviced payment - new with FuncReq. CalviNo 11.06.03
            oFreetext = Me.oFreetexts.Add("")
            oFreetext.Text = Mid$(Me.sImportLineBuffer, 557, 40)
            If Not EmptyString(Mid$(Me.sImportLineBuffer, 597, 40)) Then
                oFreetext = Me.oFreetexts.Add("")
                oFreetext.Text = Mid$(Me.sImportLineBuffer, 597, 40)
            End If

        Else
            ' Old code for Penta, using LEGACY-files
            oFreetext = Me.oFreetexts.Add("")
            oFreetext.Text = Mid$(Me.sImportLineBuffer, 557, 35)
            If Not EmptyString(Mid$(Me.sImportLineBuffer, 637, 35)) Then
                oFreetext = Me.oFreetexts.Add("")
                oFreetext.Text = Mid$(Me.sImportLineBuffer, 637, 35)
            End If
            If Not EmptyString(Mid$(Me.sImportLineBuffer, 672, 35)) Then
                oFreetext = Me.oFreetexts.Add("")
                oFreetext.Text = Mid$(Me.sImportLineBuffer, 672, 35)
            End If
            If Not EmptyString(Mid$(Me.sImportLineBuffer, 707, 35)) Then
                oFreetext = Me.oFreetexts.Add("")
                oFreetext.Text = Mid$(Me.sImportLineBuffer, 707, 35)
            End If
        End If

        ' Unlike the previous readers, this one advances the file. At end of stream the buffer
        ' becomes "", telling the caller there are no more lines.
        If Not Me.oFile.AtEndOfStream Then
            Me.sImportLineBuffer = ReadDnBNOR_US_PentaRecord(Me.oFile)
        Else
            Me.sImportLineBuffer = ""
        End If

        ReadCalviNo_US_Penta = Me.sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads one fixed-width line and returns the same buffer without advancing the file.
    ''' </summary>
    Private Function Read_MelveNix_UK_Sage() As String

        ' Invoice
        Me.nMON_InvoiceAmount = Val(Mid$(Me.sImportLineBuffer, 32, 15))
        ' Columns 65-82 are used twice: trimmed for REF_Own, and padded to 40 characters for the
        ' freetext.
        Me.sREF_Own = Trim$(Mid$(Me.sImportLineBuffer, 65, 18))
        ' FreeText
        Dim oFreetext As Freetext
        oFreetext = Me.oFreetexts.Add("")
        oFreetext.Text = PadRight(Mid$(Me.sImportLineBuffer, 65, 18), 40, " ")
        ' A blank reference gives the freetext the fixed text "Payment", so every invoice from
        ' this reader has at least one non-blank freetext.
        If EmptyString(oFreetext.Text) Then
            oFreetext.Text = "Payment"
        End If

        Return Me.sImportLineBuffer

    End Function

    Private Function ReadRalvadorWages() As String
        ' Field 7 of the semicolon-separated line is the amount; ConvertToAmount is given both "."
        ' and "," in its separator argument.
        Me.nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(Me.sImportLineBuffer, ";", 7, "", "", ""), "", ".,", True, False))
        Me.bAmountSetInvoice = True

        Dim oFreetext As Freetext
        oFreetext = Me.oFreetexts.Add("")
        ' Every invoice from this reader gets the same fixed freetext "Wages".
        oFreetext.Text = "Wages"

        ' Store fieldinfo after import of all Invoices.
        Me.sREF_Own = xDelim(Me.sImportLineBuffer, ";", 1, "", "", "")
        ' The next line comes from the worksheet through ReadLineFromExcel, not from oFile.
        Me.sImportLineBuffer = ReadLineFromExcel(Me.oXLWSheet, 7, 99999999) ' RecordNo 7, which starts import. RecordNo set to 99999999

        Return Me.sImportLineBuffer

    End Function


End Class
