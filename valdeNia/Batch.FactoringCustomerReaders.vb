' Reads customer and factoring import files into the batch by creating Payment objects that
' consume lines from the shared line buffer. Each reader loops on sImportLineBuffer and stops when
' it holds "ERROR" or is empty. Otherwise it hands the current line to a new Payment's Import and
' takes back the returned line as the next one to inspect. The two customer readers differ only in
' delimiter and in which fields must be filled; lines that fail the test are skipped by reading
' the next record through ReadRecords. The factoring reader creates a payment on every pass and
' then calls AddInvoiceAmountOnBatch. Each reader returns the buffer left over for its caller.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports valdeNia.BabelFiles

Partial Public Class Batch

    Private Function Read_0004889_ValmevelCustomer() As String
        '********************************************************
        'Read kundefil

        Dim oPayment As Payment
        Dim bFileStart As Boolean
        Dim bPaymentExists As Boolean
        Dim bNegative As Boolean
        Dim bNewPayment As Boolean
        Dim sDelimiter As String
        ' Fields are split on a single space, and double quotes (Chr(34)) are passed to xDelim as
        ' the quote character.
        sDelimiter = Space(1)

        bPaymentExists = False
        Do While True

            bNewPayment = False
            ' The loop needs the caller to have loaded the first line into sImportLineBuffer; an
            ' empty buffer or "ERROR" ends the reading at once.
            If sImportLineBuffer = "ERROR" Or sImportLineBuffer = vbNullString Then
                Exit Do
            End If

            sFormatType = "SG Finans Kundefil"
            bNewPayment = False
            ' A line counts as a customer record only when fields 1, 2 and 6 are all non-empty;
            ' for example, a line whose sixth field is blank is skipped rather than imported.
            If Not EmptyString(xDelim(sImportLineBuffer, sDelimiter, 1, Chr(34))) And _
                Not EmptyString(xDelim(sImportLineBuffer, sDelimiter, 2, Chr(34))) And Not EmptyString(xDelim(sImportLineBuffer, sDelimiter, 6, Chr(34))) Then

                bFileStart = True
                bNewPayment = False
            Else
                bFileStart = False
                bNewPayment = True
                ' When a skipped line is also the last one in the stream, the buffer is cleared so
                ' the caller sees nothing left to read.
                If oFile.AtEndOfStream Then
                    sImportLineBuffer = vbNullString
                    Exit Do
                End If
            End If
            If bNewPayment Then
                ' The line returned here is tested again on the next pass of the loop.
                sImportLineBuffer = ReadRecords.Read_0004889_ValmevelCustomerRecord(oFile, "?")
            End If

            If bFileStart Then
                oPayment = oPayments.Add()
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = Me.iImportFormat
                ' Import returns the line it stopped on, so the loop continues from where that
                ' payment ended.
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bPaymentExists = True
            End If
            ' An empty buffer after an import or a skip means there is nothing more to process.
            If EmptyString(sImportLineBuffer) Then
                Exit Do
            End If

        Loop
        Read_0004889_ValmevelCustomer = sImportLineBuffer

    End Function
    Private Function Read_0004193_PeldeRoCustomer() As String
        '********************************************************
        'Read kundefil

        Dim oPayment As Payment
        Dim bFileStart As Boolean
        Dim bPaymentExists As Boolean
        Dim bNegative As Boolean
        Dim bNewPayment As Boolean
        Dim sDelimiter As String
        ' Same flow as the space-delimited reader, but fields are split on semicolons and the
        ' required fields are 1, 3 and 6.
        sDelimiter = ";"

        bPaymentExists = False
        Do While True

            bNewPayment = False
            If sImportLineBuffer = "ERROR" Or sImportLineBuffer = vbNullString Then
                Exit Do
            End If

            sFormatType = "SG Finans Kundefil"
            bNewPayment = False
            If Not EmptyString(xDelim(sImportLineBuffer, sDelimiter, 1, Chr(34))) And _
                Not EmptyString(xDelim(sImportLineBuffer, sDelimiter, 3, Chr(34))) And Not EmptyString(xDelim(sImportLineBuffer, sDelimiter, 6, Chr(34))) Then

                bFileStart = True
                bNewPayment = False
            Else
                bFileStart = False
                bNewPayment = True
                If oFile.AtEndOfStream Then
                    sImportLineBuffer = vbNullString
                    Exit Do
                End If
            End If
            If bNewPayment Then
                sImportLineBuffer = ReadRecords.Read_0004193_PeldeRoCustomerRecord(oFile, "?")
            End If

            If bFileStart Then
                oPayment = oPayments.Add()
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = Me.iImportFormat
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bPaymentExists = True
            End If
            If EmptyString(sImportLineBuffer) Then
                Exit Do
            End If

        Loop
        Read_0004193_PeldeRoCustomer = sImportLineBuffer

    End Function
    Private Function Read_0001327_PelleVexFactoring() As String
        '********************************************************
        'Read SG Finans fil for factoring

        Dim oPayment As Payment
        Dim bFileStart As Boolean
        Dim bNewPayment As Boolean
        Dim bPaymentExists As Boolean

        bPaymentExists = False
        Do While True

            bNewPayment = False
            ' Unlike the customer readers, this loop has no record test and no null check here.
            ' Every pass creates a payment, and only "ERROR" or an empty returned buffer stops the
            ' loop.
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            bNewPayment = False
            bFileStart = True
            If bFileStart Then

                oPayment = oPayments.Add()
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = Me.iImportFormat
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bPaymentExists = True
            End If

            If EmptyString(sImportLineBuffer) Then
                Exit Do
            End If

        Loop
        ' Called once, after all payments of this batch have been imported.
        AddInvoiceAmountOnBatch()

        Read_0001327_PelleVexFactoring = sImportLineBuffer

    End Function

End Class
