' Appends a BG Autogiro text file built from the payments in a BabelFiles collection.
' WriteBGAutogiroFile picks the payments that belong to this output format. It writes one opening
' record through WriteBGAutogiroFileStart when the file is new, then one payment record for each
' unexported invoice through WriteAutogiroInbetalningspost. The module-level bFileStartWritten
' carries the "opening record already present" state and is derived from whether the output file
' exists. Payments and invoices are flagged as exported as they are written, so a repeated call
' with the same data writes no new records.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Module WriteBGAutogiro
	
    Dim sLine As String
    Dim sSpecial As String = ""
    Dim oBatch As Batch
    ''' <summary>
    ''' Set at the start of each WriteBGAutogiroFile call and switched to True once the opening
    ''' record is written, so a file gets one header even when several BabelFile objects are
    ''' exported into it.
    ''' </summary>
    Dim bFileStartWritten As Boolean
	
	''' <summary>
	''' Returns True whenever it completes, and any failure is rethrown as a PaymentException, so
	''' callers never receive False. When bMultiFiles is set, a payment must also match sI_Account
	''' and carry sOwnRef after the "&amp;?" marker in REF_Own.
	''' </summary>
	Public Function WriteBGAutogiroFile(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sAdditionalID As String, ByVal sSpecial As String) As Boolean
		Dim oBabelFile As BabelFile
		Dim oBatch As Batch
		Dim oPayment As Payment
		Dim oInvoice As Invoice
		Dim oFreeText As Freetext
		Dim iNoOfLines As Double
		Dim sStatusCode As String
		Dim iCounter As Double
		Dim nSum As Double
		Dim sSenderID As String
		Dim sReference As String
		Dim bExportBatch As Boolean
		Dim bExportPayment As Boolean
		Dim bExportInvoice As Boolean
		Dim sOldREF_Bank1 As String
		Dim sOldREF_Bank2 As String
		Dim bSamePayers As Boolean
		Dim sMandatoryText As String
		Dim sEDIUNB As String
		Dim oFs As New Scripting.FileSystemObject
		Dim sTmp As String
		Dim sOwnref_Online As String
		Dim sOurref_Online As String
		Dim bAllCreditsWritten As Boolean
		
        Dim oFile As Scripting.TextStream
        Dim sFormatName As String = ""
		Dim sPayFormatName As String = ""
		Dim sInvFormatName As String = ""
		Dim sMySQL As String = ""
		
		Try

            sFormatName = "--------------------"

            ' Dir returns the file name only when the file exists. An existing file is taken to
            ' already hold its opening record, so this run appends payment records directly.
            If Len(Dir(sFilenameOut)) > 0 Then
                bFileStartWritten = True
            Else
                bFileStartWritten = False
            End If

            ' Opened for appending and created if missing, as ASCII text (TristateFalse).
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)


            ' Start loop here if Multiafiles;
            ' ------------------------------
            For Each oBabelFile In oBabelFiles

                ' Despite its name, this flag only means that this BabelFile has at least one
                ' payment to export. The scan below stops at the first such payment.
                bAllCreditsWritten = False
                ' Check if we have anything to export
                ' If not, then exit
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If oPayment.Cancel = False And oPayment.Exported = False Then
                                If Not bMultiFiles Then
                                    bAllCreditsWritten = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        ' The own reference is the text after "&?". For REF_Own
                                        ' "ABC&?X12" (length 8), InStr gives 4 and Right takes 8 -
                                        ' 4 - 1 = 3 characters, "X12". The same rule is repeated
                                        ' in the two loops below and must stay identical in all
                                        ' three places.
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sTmp = vbNullString
                                        End If
                                        If sTmp = sOwnRef Then
                                            bAllCreditsWritten = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Leaving both loops early keeps oPayment on the matching payment, and its
                        ' I_Account is then used for the opening record.
                        If bAllCreditsWritten Then Exit For
                    Next ' oPayment
                    If bAllCreditsWritten Then Exit For

                Next ' oBatch

                If bAllCreditsWritten Then

                    ' The header is written only for a new file, and only before the first
                    ' BabelFile that has something to export.
                    If Not bFileStartWritten Then
                        sLine = WriteBGAutogiroFileStart(oBabelFile, sAdditionalID, oPayment.I_Account)
                        oFile.WriteLine(sLine)
                        bFileStartWritten = True
                    End If


                    iCounter = 0
                    For Each oBatch In oBabelFile.Batches

                        ' A batch is selected as soon as one of its payments qualifies. Its
                        ' payments are then filtered again one by one.
                        bExportBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Cancel = False And oPayment.Exported = False Then
                                    If Not bMultiFiles Then
                                        bExportBatch = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sTmp = vbNullString
                                            End If
                                            If sTmp = sOwnRef Then
                                                bExportBatch = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bExportBatch Then Exit For
                        Next oPayment

                        If bExportBatch Then
                            ' Write payments
                            ' --------------
                            iCounter = iCounter + 1
                            nSum = 0
                            For Each oPayment In oBatch.Payments
                                ' Reset for each payment so that one match does not carry over to
                                ' the next payment.
                                bExportPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If oPayment.Cancel = False And oPayment.Exported = False Then
                                        If Not bMultiFiles Then
                                            bExportPayment = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sTmp = vbNullString
                                                End If
                                                If sTmp = sOwnRef Then
                                                    bExportPayment = True
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' A payment for this format that is cancelled or already
                                        ' exported is flagged Exported, which drops it from every
                                        ' later selection.
                                        oPayment.Exported = True ' avmarkere

                                    End If
                                End If
                                If bExportPayment Then

                                    nSum = nSum + 1

                                    ' Invoices;
                                    For Each oInvoice In oPayment.Invoices
                                        sTmp = ""
                                        ' Each unexported invoice becomes one 82 record. After
                                        ' that, every invoice of the payment is flagged exported,
                                        ' including any that were skipped here.
                                        If Not oInvoice.Exported Then
                                            sLine = WriteAutogiroInbetalningspost(oPayment, oInvoice, sSpecial)
                                            oFile.WriteLine(sLine)
                                        End If
                                        oInvoice.Exported = True
                                    Next oInvoice
                                    ' Marking the payment stops it from being written again on a
                                    ' later call, and also stops it from making a batch or
                                    ' BabelFile look exportable.
                                    oPayment.Exported = True
                                End If

                            Next oPayment
                        End If


                    Next oBatch

                End If


                ' -----------------------
                ' end of payment


            Next oBabelFile


        Catch ex As Exception

            ' oPayment is whichever payment the loops last reached, so the exception points at the
            ' record that was being processed when the failure occurred.
            Throw New Payment.PaymentException("Function: WriteBGAutogiroFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Closing in Finally keeps every line already written on disk even when an exception
            ' is thrown.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If


            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        Return True

    End Function
    ''' <summary>
    ''' Builds the 01 opening record: 2 + 8 date + 8 + 44 spaces + 6 customer digits + 10 account
    ''' digits + 2 spaces, which gives 80 characters, or 70 when no account is found.
    ''' </summary>
    Public Function WriteBGAutogiroFileStart(ByVal oBabelFile As BabelFile, ByVal sAdditionalNo As String, ByVal sStartAccount As String) As String
        Dim sLine As String = "01"
        'Date

        sLine = sLine & Format(Date.Today, "yyyyMMdd")

        'AUTOGIRO

        sLine = sLine & "AUTOGIRO"
        sLine = sLine & Space(44)

        ' A non-empty sAdditionalNo overrides the enterprise number of the first batch. Batches is
        ' indexed from 1.
        If EmptyString(sAdditionalNo) Then
            sLine = sLine & PadLeft(oBabelFile.Batches.Item(1).I_EnterpriseNo, 6, "0")
        Else
            sLine = sLine & PadLeft(sAdditionalNo, 6, "0")
        End If

        ' The account comes from the first exported payment when the writer supplies it, otherwise
        ' from the first payment of the first batch. With neither, those 10 positions are left out
        ' and the record is shorter.
        If Not EmptyString(sStartAccount) Then
            sLine = sLine & PadLeft(sStartAccount, 10, "0")
        ElseIf oBabelFile.Batches.Count > 0 Then
            If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
                sLine = sLine & PadLeft(oBabelFile.Batches.Item(1).Payments.Item(1).I_Account, 10, "0")
            End If
        End If
        sLine = sLine & Space(2)

        Return sLine

    End Function
    ''' <summary>
    ''' Builds one 82 record: "82", DATE_Payment, "0", four spaces, a 16-character reference, a
    ''' 12-character amount, a 10-character account, a second 16-character reference, and 11 spaces.
    ''' With an 8-character date the total is 2+8+1+3+1+16+12+10+16+11 = 80.
    ''' </summary>
    Public Function WriteAutogiroInbetalningspost(ByVal oPayment As Payment, ByVal oInvoice As Invoice, sSpecial As String) As String

        Dim sLine As String
        Dim sMmeaning As String = ""
        Dim sErrorString As String = ""

        'Tilleggsposttype
        sLine = "82"

        ' The date is appended exactly as stored, so its length decides every position that
        ' follows it.
        sLine = sLine & oPayment.DATE_Payment


        'Postart (0=vanlig post, 1=OCR-post
        sLine = sLine & "0"

        'X(3) -Space
        sLine = sLine & Space(3)

        'X  -Avijustering
        sLine = sLine & " "

        'X(16) - K.I.D
        If Not EmptyString(oInvoice.Unique_Id) Then
            ' For WELRARIO_AUTOGIRO, the first reference field holds the first 8 characters of
            ' InvoiceNo, zero-padded to 16. The second reference field still uses Unique_Id.
            If sSpecial = "WELRARIO_AUTOGIRO" Then
                ' 18.07.2018
                ' Removed Sub Invoice no
                sLine = sLine & PadLeft(Left(oInvoice.InvoiceNo, 8), 16, "0")
            Else
                sLine = sLine & PadLeft(oInvoice.Unique_Id, 16, "0")
            End If
        Else
            ' The fallback uses the whole REF_Own, including any "&?" suffix used for selection in
            ' multi-file mode.
            sLine = sLine & PadLeft(oPayment.REF_Own, 16, "0")
        End If

        'Belop
        sLine = sLine & PadLeft(Str(Math.Abs(oInvoice.MON_InvoiceAmount)), 12, "0")

        'I_Account - Avtalenummer
        sLine = sLine & PadLeft(oPayment.I_Account, 10, "0")

        ' The second reference falls back to REF_Own under the same rule as the first, so both
        ' fields agree except in the WELRARIO_AUTOGIRO case.
        If Not EmptyString(oInvoice.Unique_Id) Then
            sLine = sLine & PadLeft(oInvoice.Unique_Id, 16, "0")
        Else
            sLine = sLine & PadLeft(oPayment.REF_Own, 16, "0")
        End If

        'X(11) - Spaces
        sLine = sLine & Space(11)

        ' The amount is written through Math.Abs, so a negative invoice amount produces the same
        ' digits as a positive one.
        Return sLine

    End Function


End Module
