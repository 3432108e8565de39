Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ''' <summary>
    ''' Builds one payment from the fixed-width line already held in sImportLineBuffer, with one
    ''' invoice and a "Salary" note. It then reads the next line and returns it, or returns "" when
    ''' that line starts with "0".
    ''' </summary>
    Private Function ReadTrident_Salary() As String

        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bContinue As Boolean
        Dim bAccountOK As Boolean
        Dim bGetNextLine As Boolean
        Dim bx As Boolean
        Dim sLine As String

        bContinue = False
        bCancel = False
        bGetNextLine = False
        bAccountOK = False
        If bContinue = False Then

            bAccountOK = True
            sFormatType = "Trident_Salary "

            sPayType = "I"
            sPayCode = "203"
            sI_Account = oCargo.I_Account
            ' Characters 1-2 hold the day, 3-4 the month and 5-8 the year. They are joined in
            ' year, month, day order before conversion.
            dDate_Payment = StringToDate(Mid$(sImportLineBuffer, 5, 4) & Mid$(sImportLineBuffer, 3, 2) & Mid$(sImportLineBuffer, 1, 2))
            sE_Name = Trim$(Mid$(sImportLineBuffer, 74, 30))
            sE_Account = Trim$(Mid$(sImportLineBuffer, 40, 34))
            eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
            ' Positions 29-39 are trimmed, like the name and account, so a shorter code
            ' keeps no trailing spaces.
            sBANK_SWIFTCode = Trim$(Mid$(sImportLineBuffer, 29, 11)) 'SWIFT code receiving bank

            sREF_Own = oCargo.REF

            ' The currency is taken once from positions 11-13 and used for both the transfer and
            ' the invoice.
            sMON_TransferCurrency = Mid$(sImportLineBuffer, 11, 3) 'Both Amount exchanged and Amount CRedited in Payment
            sMON_InvoiceCurrency = sMON_TransferCurrency

            ' Positions 14-28 are read with Val, which skips spaces, stops at the first
            ' non-numeric character and gives 0 for a blank field. For example, "000000000012500"
            ' becomes 12500, with no scaling.
            nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 14, 15))
            ' There is only one invoice, so the transferred amount equals the invoice amount.
            nMON_TransferredAmount = nMON_InvoiceAmount

            'Add An Invoice
            oInvoice = oInvoices.Add
            ' The invoice gets the same file, profile and import format as the payment.
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

            'Add freetext
            oFreeText = oInvoice.Freetexts.Add
            oFreeText.Text = "Salary"

            ' The invoice carries the same own reference as the payment.
            oInvoice.REF_Own = oCargo.REF

        End If

        ' bAccountOK is set True above, so the account check runs whenever a profile is in use.
        If bAccountOK Then
            If bProfileInUse Then
                ' The returned ID decides which output file this payment goes to.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If
        ' read one line
        sImportLineBuffer = ReadGenericRecord(oFile, False)
        ' simple check for some formats ending with a "0-record"
        If Left$(sImportLineBuffer, 1) = "0" Then
            ' A line starting with "0" ends the data, so an empty buffer is returned instead of a
            ' record.
            sImportLineBuffer = ""
        End If

        ' This call comes only after the invoice is in oInvoices.
        bx = AddInvoiceAmountOnPayment()

        ' The return value is the next line read ahead, not the line just parsed.
        ReadTrident_Salary = sImportLineBuffer

    End Function

    ''' <summary>
    ''' <para>Supports the creation of a <see cref="Payment"/> exception.</para>
    ''' </summary>
    Public Class PaymentException
        Inherits System.ApplicationException

        Private oErrorPayment As Payment
        Private sLastLineRead As String
        Private sFilenameImported As String

        ''' <summary>
        ''' With no payment context, ErrorPayment is Nothing and both strings are empty.
        ''' </summary>
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
            Me.oErrorPayment = Nothing
            Me.sLastLineRead = ""
            Me.sFilenameImported = ""
        End Sub

        Public Sub New(ByVal Message As String, ByVal Inner As Exception)
            MyBase.New(Message, Inner)
            Me.oErrorPayment = Nothing
            Me.sLastLineRead = ""
            Me.sFilenameImported = ""
        End Sub

        ''' <summary>
        ''' <para>Instantiliaze an exceptionerror.</para>
        ''' </summary>
        ''' <param name="Message">String. Errormessage.</param>
        ''' <param name="Inner">Exeption. The actual error.</param>
        ''' <param name="ErrorPayment">The errornous payment object.</param>
        ''' <param name="LastLineRead">String. The last read line before the error.</param>
        ''' <param name="FilenameImported">String. The filename (source) being imported.</param>
        ''' <remarks>
        ''' <example>This exemple shows how to instantiate an PaymentExceptionError with just the Message and FilenameImported.
        ''' <code language="VB.NET">
        ''' Throw New PaymentException("PAYMENT_id_not_found_in_profile", _
        '''                 vbBabelError.PaymentObjectMissing, _
        '''                  "", _
        '''                  "", _
        '''                  oProfile.FileSetups.Item(iFilesetup_ID).FromAccountingSystem)
        ''' </code>
        ''' </example>
        ''' </remarks>
        ''' <history>
        ''' 25.06.2019 - Created new
        ''' </history>
        Public Sub New(ByVal Message As String,
                       ByVal Inner As Exception,
                       ByVal ErrorPayment As Payment,
                       Optional ByVal LastLineRead As String = "",
                       Optional ByVal FilenameImported As String = "")
            MyBase.New(Message, Inner)
            Me.oErrorPayment = ErrorPayment
            Me.sLastLineRead = LastLineRead
            Me.sFilenameImported = FilenameImported
        End Sub

        ''' <summary>
        ''' <para>Get the errornous payment object.</para>
        ''' </summary>
        ''' <value>Payment - the payment object.</value>
        ''' <remarks>
        ''' <para>When payment delete because error, oCargo.Payments.Remove(oPayment.Index) is executed before throw new exception.
        '''       @Ref: Function FindnewPayment "bDeletePayment = True  'Because overload of Remove(Index-key)"</para>
        ''' </remarks>
        ''' <history>
        ''' 25.06.2019 - Created new
        ''' </history>
        Public ReadOnly Property ErrorPayment() As Payment
            Get
                Return Me.oErrorPayment
            End Get
        End Property
        ''' <summary>
        ''' <para>Get the last line read before throw exception.</para>
        ''' </summary>
        ''' <value>Unknown - any vaules read before error.</value>
        ''' <remarks>
        ''' <para>When to much payments delete because error, .oFile.Line - (oPayments.Count - iPayCount - 1) is populated.
        '''       @Ref: Function FindnewPayment "PaymentException(ex.Message...,oFile.Line - (oPayments.Count - iPayCount - 1),...</para>
        ''' </remarks>
        ''' <history>
        ''' 25.06.2019 - Created new
        ''' </history>
        Public ReadOnly Property LastLineRead() As String
            Get
                Return Me.sLastLineRead
            End Get
        End Property
        ''' <summary>
        ''' <para>Get the filename being imported when error occured.</para>
        ''' </summary>
        ''' <value>The fullpath of textfile.</value>
        ''' <remarks>
        ''' <para>Should be used for errorlogging too.</para>
        ''' </remarks>
        ''' <history>
        ''' 25.06.2019 - Created new
        ''' </history>
        Public ReadOnly Property FilenameImported() As String
            Get
                Return Me.sFilenameImported
            End Get
        End Property
    End Class
End Class
