' Writes payments from a set of BabelFiles into a bank file of quoted, comma-separated IB records.
' Each section has a start record, one or more records per payment and a closing record that holds
' the record count and the amount total. WriteBankdata_DK_45 walks files, batches and payments,
' picks a writer for each payment by its own-account flag, pay code and pay type, and writes the
' text each writer returns. The writers, WriteBankdata_Start and WriteBankdata_Slut share two
' module counters, so Start must run before a section's records and Slut must run after them. A
' module flag, read at the start of the main function, decides how every writer fills its
' reference field.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles
Imports valdeNia.BabelFile
Imports valdeNia.Payment
Imports valdeNia.Cls_STATEBANK
Imports valdeNia.DAL
Imports valdeNia.Invoice
Imports valdeNia.vbLogging.Logger

Module WriteBankDataDK_45
	
	''' <summary>
	''' Running total of the amounts added by each payment or invoice writer since the last
	''' WriteBankdata_Start; WriteBankdata_Slut prints it in the closing record.
	''' </summary>
	Dim nFileSumAmount As Double
	''' <summary>
	''' Count of main records written since the last WriteBankdata_Start. The 0002 and advice lines
	''' are not counted. Being a Short, it holds at most 32767.
	''' </summary>
	Dim nFileNoRecords As Short
    ''' <summary>
    ''' Set once per WriteBankdata_DK_45 call from bb_utils. The public writers read it too, so a
    ''' writer called on its own uses whatever value the last main call left.
    ''' </summary>
    Dim bThisIsGalbemexIntegrator As Boolean
    ''' <summary>
    ''' Returns True when the loops finish; any error is rethrown as a PaymentException. With
    ''' bMultiFiles False, a payment is selected only when VB_FilenameOut_ID equals iFormat_ID. With
    ''' bMultiFiles True it must also match sI_Account and sOwnRef, and under Option Compare Text
    ''' those string tests ignore case.
    ''' </summary>
    Function WriteBankdata_DK_45(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilename As Object, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim bx As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bExportoBabelFile As Boolean
        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim sFreetext As String
        Dim bFileStartWritten As Boolean
        Dim nKIDCounter As Short
        Dim sOldAccount As String

        ' Counts the payments written to the current output file; it is used only to decide when
        ' to start a new file.
        Dim iPostCounter As Integer
        ' First holds the outgoing file setup index, then is reused as the number put into split
        ' file names.
        Dim iFileCounter As Short
        Dim bSplitAfter450 As Boolean
        ' Name of the file actually being written. It differs from sFilename only when splitting,
        ' and it is passed into the exception so the file in use is known.
        Dim sFilenameJustForUs As String

        ' Must be read before any writer runs, since the reference field of every writer depends
        ' on it.
        bThisIsGalbemexIntegrator = bb_utils.IsThisVismaIntegrator()

        Try

            oFs = New Scripting.FileSystemObject
            'First, check if any payments should be exported
            bExportoBabelFile = False
            bFileStartWritten = False

            iPostCounter = 0
            ' For Galbemex or Integrator the file is never split, since bSplitAfter450 stays
            ' False.
            If bThisIsGalbemexIntegrator Then
                sFilenameJustForUs = sFilename
            Else
                ' New 26.06.2014 - split file after 1000
                iFileCounter = oBabelFiles.Item(1).VB_Profile.FileSetups(oBabelFiles.Item(1).VB_FileSetupID).FileSetupOut
                If oBabelFiles.Item(1).VB_Profile.FileSetups(iFileCounter).SplitAfter450 Then
                    ' Numbering starts at 1, so when splitting is on even the first file gets a
                    ' numbered name.
                    iFileCounter = 1
                    bSplitAfter450 = True
                    ' Inserts the counter before each dot of the file name, keeping the same
                    ' folder. With counter 1, pay.txt becomes pay1.txt.
                    sFilenameJustForUs = Path.Combine(Path.GetDirectoryName(sFilename), Replace(Path.GetFileName(sFilename), ".", Trim$(Str(iFileCounter)) & "."))
                Else
                    sFilenameJustForUs = sFilename
                End If
            End If

            ' Opens the file for appending and creates it if missing, so an existing file of the
            ' same name keeps its content and the new records are written after it.
            oFile = oFs.OpenTextFile(sFilenameJustForUs, Scripting.IOMode.ForAppending, True)

            ' Three passes use the same selection test: first per BabelFile to see whether it has
            ' any payment to export, then per batch, then per payment. Files and batches without a
            ' matching payment add nothing, not even a start record.
            For Each oBabelFile In oBabelFiles
                bExportoBabelFile = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                ' Old way
                                bExportoBabelFile = True
                            Else
                                ' 30.01.2020 added second test
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportoBabelFile = True
                                    End If
                                End If
                            End If
                        End If
                        ' Scanning stops at the first match, since one selected payment is enough
                        ' to export the whole BabelFile.
                        If bExportoBabelFile Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabelFile Then
                        Exit For
                    End If
                Next oBatch


                If bExportoBabelFile Then

                    ' Each exported BabelFile gets its own start record because the flag is reset
                    ' after its closing record below. The start also zeroes the shared counters.
                    If Not bFileStartWritten Then
                        sLine = WriteBankdata_Start()
                        oFile.WriteLine(sLine)
                        bFileStartWritten = True
                    End If

                    For Each oBatch In oBabelFile.Batches
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    ' Old way
                                    bExportoBatch = True
                                Else
                                    ' 30.01.2020 added second test
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBatch = True
                                        End If
                                    End If
                                End If
                            End If
                            If bExportoBatch Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportoBatch Then

                            For Each oPayment In oBatch.Payments
                                bExportoPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        ' Old way
                                        bExportoPayment = True
                                    Else
                                        ' 30.01.2020 added second test
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoPayment = True
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoPayment Then
                                    ' Counts selected payments, not written lines, so a pay code
                                    ' 301 payment with several invoice records still counts once.
                                    iPostCounter = iPostCounter + 1
                                    ' When splitting is on, the 1000th payment closes the current
                                    ' file with its own trailer and starts a new numbered file,
                                    ' and the triggering payment becomes payment 1 there. With
                                    ' 2500 payments the files hold 999, 999 and 502 payments.
                                    ' Without splitting the counter just grows.
                                    If iPostCounter > 999 Then
                                        If bSplitAfter450 Then

                                            ' The trailer uses the totals gathered since the last
                                            ' start, so it must be written before
                                            ' WriteBankdata_Start below zeroes them.
                                            sLine = WriteBankdata_Slut()
                                            oFile.WriteLine(sLine)
                                            oFile.Close()
                                            iFileCounter = iFileCounter + 1
                                            iPostCounter = 1
                                            sFilenameJustForUs = Path.Combine(Path.GetDirectoryName(sFilename), Replace(Path.GetFileName(sFilename), ".", Trim$(Str(iFileCounter)) & "."))
                                            oFile = oFs.OpenTextFile(sFilenameJustForUs, Scripting.IOMode.ForAppending, True)
                                            bFileStartWritten = False
                                            If Not bFileStartWritten Then
                                                sLine = WriteBankdata_Start()
                                                oFile.WriteLine(sLine)
                                                bFileStartWritten = True
                                            End If
                                        End If
                                    End If

                                    ' Builds the text used for pay code 301 and PayType I. For
                                    ' each unexported invoice, each freetext line is added after a
                                    ' space. A line is cut to 35 characters when the five
                                    ' characters from position 36 are empty per
                                    ' vb_Utils.EmptyString, so a 40-character line ending in five
                                    ' spaces adds only its first 35.
                                    sFreetext = ""
                                    For Each oInvoice In oPayment.Invoices
                                        If Not oInvoice.Exported Then
                                            For Each oFreetext In oInvoice.Freetexts
                                                If vb_Utils.EmptyString(Mid$(oFreetext.Text, 36, 5)) Then
                                                    sFreetext = sFreetext & " " & Left(oFreetext.Text, 35)
                                                Else
                                                    sFreetext = sFreetext & " " & oFreetext.Text
                                                End If
                                            Next oFreetext
                                        End If
                                    Next oInvoice

                                    ' Removes the leading space added before the first line.
                                    sFreetext = Trim(sFreetext)

                                    If oPayment.ToOwnAccount Then

                                        sLine = WriteBankdata_OwnAccount(oPayment)

                                        oFile.WriteLine(sLine)
                                        oPayment.Exported = True

                                    Else
                                        ' Writes one record per unexported invoice, each with that
                                        ' invoice's amount. Only the payment is marked exported
                                        ' afterwards, not its invoices.
                                        If oPayment.PayCode = "301" Then
                                            For Each oInvoice In oPayment.Invoices
                                                If Not oInvoice.Exported Then

                                                    sLine = WriteBankdata_Indbetalingskort(oPayment, oInvoice, sFreetext)
                                                    oFile.WriteLine(sLine)

                                                End If
                                            Next oInvoice
                                            oPayment.Exported = True
                                        Else
                                            If oPayment.PayType <> "I" Then
                                                ' Replaces the space-joined text with a plain
                                                ' concatenation that has no 35-character cut.
                                                ' WriteBankdata_Indland builds the same text itself,
                                                ' so the advice lines below continue exactly where
                                                ' its nine fields stop.
                                                sFreetext = BuildDomesticFreetext(oPayment)
                                                sLine = WriteBankdata_Indland(oPayment, sFreetext)
                                                oFile.WriteLine(sLine)
                                                oPayment.Exported = True
                                                ' The main record holds the first 315 characters.
                                                ' Characters 316 to 1085 go into an 0003 advice line
                                                ' and 1086 to 1855 into an 0004 line. A
                                                ' 1200-character text gives the main record, a full
                                                ' 0003 line and an 0004 line with 115 characters.
                                                ' Text past 1855 is not written.
                                                If Len(Trim$(sFreetext)) > 315 Then
                                                    sLine = WriteBankdata_Adviseringslinier(Mid$(sFreetext, 316, 770), "0003")
                                                    oFile.WriteLine(sLine)
                                                    If Len(sFreetext) > 1085 Then
                                                        sLine = WriteBankdata_Adviseringslinier(Mid$(sFreetext, 1086, 770), "0004")
                                                        oFile.WriteLine(sLine)
                                                    End If
                                                End If
                                            Else
                                                ' This writer returns two records joined by a line
                                                ' break, so one WriteLine puts both lines in the
                                                ' file.
                                                sLine = WriteBankdata_Udland(oPayment, sFreetext)
                                                oFile.WriteLine(sLine)
                                                oPayment.Exported = True
                                            End If
                                        End If
                                    End If
                                End If
                            Next oPayment

                        End If
                    Next oBatch

                    ' Each exported BabelFile ends with its own trailer in the same output file.
                    ' Resetting the flag makes the next exported BabelFile write a new start
                    ' record.
                    sLine = WriteBankdata_Slut()
                    oFile.WriteLine(sLine)
                    bFileStartWritten = False

                End If

            Next oBabelFile

            WriteBankdata_DK_45 = True

        Catch ex As Exception

            ' Passes oPayment as it stood when the error arose, together with the current file
            ' name, so the exception points at the payment and split file involved.
            Throw New valdeNia.Payment.PaymentException("Function: WriteBankdata_DK_45" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameJustForUs)

        Finally

            ' Closes whichever file is current, including a split file opened later in the loop,
            ' on success and on error alike.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

    End Function
    ''' <summary>
    ''' Builds the start record and zeroes the shared amount and record counters, which opens a new
    ''' counting section. The date is today's in YYYYMMDD form, not a payment date.
    ''' </summary>
    Private Function WriteBankdata_Start() As String
        Dim sLine As String

        nFileSumAmount = 0
        nFileNoRecords = 0
        '01
        sLine = """IB000000000000"","
        sLine = sLine & """" & VB6.Format(Date.Today, "YYYYMMDD") & ""","
        sLine = sLine & """" & Space(90) & ""","
        sLine = sLine & """" & Space(255) & ""","
        sLine = sLine & """" & Space(255) & ""","
        sLine = sLine & """" & Space(255) & """"

        WriteBankdata_Start = sLine

    End Function
    ''' <summary>
    ''' Writes a transfer to one of the payer's own accounts, using the payment's MON_InvoiceAmount.
    ''' The first 4 characters of E_Account fill one field and characters 5 to 14 the next, without
    ''' padding, so an account shorter than 5 characters leaves the second field empty.
    ''' </summary>
    Private Function WriteBankdata_OwnAccount(ByRef oPayment As Payment) As String
        Dim sLine As String


        ' Every writer adds its own amount and one record to the shared totals that
        ' WriteBankdata_Slut prints.
        nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
        nFileNoRecords = nFileNoRecords + 1

        '01
        sLine = """IB030201000002"","
        '02
        sLine = sLine & """0001"","
        '03
        sLine = sLine & """" & oPayment.DATE_Payment & ""","
        '04
        sLine = sLine & """" & vb_Utils.PadLeft(Str(oPayment.MON_InvoiceAmount), 13, "0") & "+"","
        ' An empty currency is written back into the payment as DKK, so the change stays on the
        ' payment object after export.
        If Len(oPayment.MON_InvoiceCurrency) = 0 Then
            oPayment.MON_InvoiceCurrency = "DKK"
        End If
        sLine = sLine & """" & vb_Utils.PadLeft(oPayment.MON_InvoiceCurrency, 3, " ") & ""","
        '05
        sLine = sLine & """2"","
        '06
        sLine = sLine & """0" & vb_Utils.PadRight(oPayment.I_Account, 14, " ") & ""","
        '07
        sLine = sLine & """" & Left$(oPayment.E_Account, 4) & ""","
        '08
        sLine = sLine & """" & Mid$(oPayment.E_Account, 5, 10) & ""","
        '09
        If bThisIsGalbemexIntegrator Then
            ' For Galbemex or Integrator the reference is the first invoice's InvoiceNo, then its
            ' Unique_Id, then REF_Own; without invoices REF_Own is used. Everyone else always gets
            ' REF_Own. The other writers follow the same order but fall back to the freetext
            ' instead of REF_Own.
            If oPayment.Invoices.Count > 0 Then
                ' With the flag set, a first invoice whose InvoiceNo is empty but whose Unique_Id
                ' is AB12 gives AB12 padded to 35. If both are empty, REF_Own is used.
                If Not vb_Utils.EmptyString(oPayment.Invoices(1).InvoiceNo) Then
                    sLine = sLine & """" & vb_Utils.PadRight(oPayment.Invoices(1).InvoiceNo, 35, " ") & ""","
                ElseIf Not vb_Utils.EmptyString(oPayment.Invoices(1).Unique_Id) Then
                    sLine = sLine & """" & vb_Utils.PadRight(oPayment.Invoices(1).Unique_Id, 35, " ") & ""","
                Else
                    sLine = sLine & """" & vb_Utils.PadRight(oPayment.REF_Own, 35, " ") & ""","
                End If
            Else
                sLine = sLine & """" & vb_Utils.PadRight(oPayment.REF_Own, 35, " ") & ""","
            End If
        Else
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.REF_Own, 35, " ") & ""","
        End If
        '10 Advis
        sLine = sLine & """" & Space(20) & ""","
        '11
        sLine = sLine & """" & Space(255) & ""","
        '12
        sLine = sLine & """" & Space(255) & ""","
        '13
        sLine = sLine & """" & Space(215) & """"


        WriteBankdata_OwnAccount = sLine

    End Function

    ''' <summary>
    ''' Writes the record used for payments that are not own-account, not pay code 301 and not
    ''' PayType I. The amount is the sum of the unexported invoices' MON_InvoiceAmount, not the
    ''' payment's own amount, and that sum goes into the shared totals. The returned text may hold a
    ''' second 0002 line after a line break.
    ''' </summary>
    Public Function WriteBankdata_Indland(ByVal oPayment As Payment, ByVal sFreetext As String) As String
        Dim sLine As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim iCounter As Integer
        Dim dTotalAmount As Double
        ' The passed-in text is not used. It is cleared and rebuilt from the unexported invoices'
        ' freetexts, joined with no separator and with no 35-character cut, the same text the
        ' caller builds with BuildDomesticFreetext for the advice lines.
        sFreetext = ""
        '01
        sLine = """IB030202000005"","
        '02
        sLine = sLine & """0001"","
        '03
        sLine = sLine & """" & oPayment.DATE_Payment & ""","

        dTotalAmount = 0
        ' 04. Collect freetext from added invoices
        For Each oInvoice In oPayment.Invoices
            If Not oInvoice.Exported Then
                dTotalAmount = dTotalAmount + oInvoice.MON_InvoiceAmount
                For Each oFreetext In oInvoice.Freetexts
                    '4-9 : Fritekst
                    '4:
                    sFreetext = sFreetext & oFreetext.Text
                Next oFreetext
            End If
        Next oInvoice
        ' Only invoices not yet exported add to the amount, so with none the record carries zero.
        nFileSumAmount = nFileSumAmount + dTotalAmount
        nFileNoRecords = nFileNoRecords + 1

        sLine = sLine & """" & vb_Utils.PadLeft(Str(dTotalAmount), 13, "0") & "+"","
        If Len(oPayment.MON_InvoiceCurrency) = 0 Then
            oPayment.MON_InvoiceCurrency = "DKK"
        End If


        sLine = sLine & """" & vb_Utils.PadLeft(oPayment.MON_InvoiceCurrency, 3, " ") & ""","
        '05
        sLine = sLine & """2"","
        '06
        sLine = sLine & """0" & vb_Utils.PadRight(oPayment.I_Account, 14, " ") & ""","
        '07 Modtagerart
        If Len(Trim(oPayment.E_Account)) = 0 Then
            ' Field 07 is 1 when E_Account is blank after trimming, otherwise 2.
            sLine = sLine & """1"","
        Else
            sLine = sLine & """2"","
        End If

        '08
        sLine = sLine & """" & vb_Utils.PadRight(Left(oPayment.E_Account, 4), 4, " ") & ""","
        ' The account is split at the same places as in the own-account writer, but here both
        ' parts are padded to 4 and 10.
        sLine = sLine & """" & vb_Utils.PadRight(Mid(oPayment.E_Account, 5, 10), 10, " ") & ""","
        ' 09
        '9-10 : Modtagerkonto
        '9:konto/regnr   (4x)  Øvrige konti udfyldes kun med kontonummer

        If oPayment.Cheque > 2 Then
            ' The code in field 09 comes from the first case that matches. Cheque above 2 gives 2;
            ' pay code 404 or Priority gives 3; no account but a name and first address gives 2;
            ' anything else gives 0. Only the 0 case fills the 35-character text that follows, and
            ' the others leave it blank.
            sLine = sLine & """2"","
            sLine = sLine & """" & vb_Utils.PadRight("", 35, " ") & ""","
            '141029
        ElseIf oPayment.PayCode = "404" Or oPayment.Priority Then
            sLine = sLine & """3"","
            sLine = sLine & """" & vb_Utils.PadRight("", 35, " ") & ""","
        Else
            If Len(oPayment.E_Account) = 0 And Len(oPayment.E_Name) > 0 And Len(oPayment.E_Adr1) > 0 Then
                ' Post Danmark OCR
                sLine = sLine & """2"","
                sLine = sLine & """" & vb_Utils.PadRight("", 35, " ") & ""","
            Else
                sLine = sLine & """0"","
                ' For code 0 the text is Text_E_Statement when it is not blank, otherwise the
                ' first 35 characters of the rebuilt freetext.
                If Len(Trim(oPayment.Text_E_Statement)) > 0 Then
                    sLine = sLine & """" & vb_Utils.PadRight(oPayment.Text_E_Statement, 35, " ") & ""","
                Else
                    sLine = sLine & """" & vb_Utils.PadRight(Left$(sFreetext, 35), 35, " ") & ""","
                End If
            End If
        End If

        '10 Modtagerkonto - Navn
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Name, 32, " ") & ""","
        '11
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Adr1, 32, " ") & ""","
        '12
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Adr2, 32, " ") & ""","
        '13
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Zip, 4, " ") & ""","
        '14
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_City, 32, " ") & ""","
        '15
        If bThisIsGalbemexIntegrator Then
            ' With the flag set and invoices present, the last fallback is the rebuilt freetext
            ' rather than REF_Own. Without invoices, REF_Own is used.
            If oPayment.Invoices.Count > 0 Then
                If Not vb_Utils.EmptyString(oPayment.Invoices(1).InvoiceNo) Then
                    sLine = sLine & """" & vb_Utils.PadRight(oPayment.Invoices(1).InvoiceNo, 35, " ") & ""","
                ElseIf Not vb_Utils.EmptyString(oPayment.Invoices(1).Unique_Id) Then
                    sLine = sLine & """" & vb_Utils.PadRight(oPayment.Invoices(1).Unique_Id, 35, " ") & ""","
                Else
                    sLine = sLine & """" & vb_Utils.PadRight(sFreetext, 35, " ") & ""","
                End If
            Else
                sLine = sLine & """" & vb_Utils.PadRight(oPayment.REF_Own, 35, " ") & ""","
            End If
        Else
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.REF_Own, 35, " ") & ""","
        End If

        ' Advisering til modtager
        sFreetext = vb_Utils.PadRight(sFreetext, 315, " ")
        ' The text is padded to 315 first so all nine fields are exactly 35 characters. Text past
        ' 315 is left for the advice lines the caller writes.
        For iCounter = 1 To 9
            sLine = sLine & """" & Mid(sFreetext, (iCounter - 1) * 35 + 1, 35) & ""","
        Next iCounter
        ' 16,  Kaldenavn
        sLine = sLine & """" & Space(1) & ""","
        ' 17 Filler
        sLine = sLine & """" & Space(215) & """"

        ' The 0002 line is appended only when one of the two bank references or Text_I_Statement
        ' is not blank. It carries the payer's name and address and is not counted in the shared
        ' record count.
        If Len(Trim(oPayment.REF_Bank1)) > 0 Or Len(Trim(oPayment.REF_Bank2)) > 0 Or Len(Trim(oPayment.Text_I_Statement)) > 0 Then
            ' Advisering linier
            sLine = sLine & vbNewLine

            '01
            sLine = sLine & """IB030202000005"","
            '02
            sLine = sLine & """0002"","
            '03
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.I_Name, 35, " ") & ""","
            '04
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.I_Adr1, 35, " ") & ""","
            '05
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.I_Adr2, 35, " ") & ""","
            '06
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.I_Adr3, 35, " ") & ""","
            '07
            sLine = sLine & """" & Space(35) & ""","
            '08
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.REF_Bank1, 35, " ") & ""","
            '09
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.REF_Bank2, 35, " ") & ""","
            '10
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.Text_I_Statement, 35, " ") & ""","
            '11
            sLine = sLine & """" & Space(48) & ""","
            '12
            sLine = sLine & """" & Space(255) & ""","
            '13
            sLine = sLine & """" & Space(255) & """"

        End If

        WriteBankdata_Indland = sLine

    End Function

    ''' <summary>
    ''' Joins the freetext lines of unexported invoices in order, with no separator and no cut. The
    ''' caller's advice-line slicing therefore uses the same character positions as the nine fields
    ''' in WriteBankdata_Indland.
    ''' </summary>
    Private Function BuildDomesticFreetext(ByVal oPayment As Payment) As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sText As String = ""
        For Each oInvoice In oPayment.Invoices
            If Not oInvoice.Exported Then
                For Each oFreetext In oInvoice.Freetexts
                    sText = sText & oFreetext.Text
                Next oFreetext
            End If
        Next oInvoice
        Return sText
    End Function

    ''' <summary>
    ''' Writes a two-line foreign payment. The first line carries the amount, currencies, receiver
    ''' and statistics data, and the second carries bank, account and charge details. The payment's
    ''' MON_InvoiceAmount goes into the shared totals, and only one record is counted.
    ''' </summary>
    Public Function WriteBankdata_Udland(ByRef oPayment As Payment, ByVal sFreetext As String) As String

        Dim sLine As String
        Dim iCounter As Short
        Dim sStatebankCode As String = ""
        Dim sStatebankText As String = ""
        ' The statistics code and text come only from the first invoice. With no invoices both
        ' stay empty, so their fields are blank.
        If oPayment.Invoices.Count > 0 Then
            sStatebankCode = oPayment.Invoices.Item(1).STATEBANK_Code
            sStatebankText = oPayment.Invoices.Item(1).STATEBANK_Text
        End If

        nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
        nFileNoRecords = nFileNoRecords + 1

        sLine = """IB030204000003"","
        '02
        sLine = sLine & """0001"","
        '03
        sLine = sLine & """" & oPayment.DATE_Payment & ""","
        '04
        sLine = sLine & """" & vb_Utils.PadLeft(Str(oPayment.MON_InvoiceAmount), 13, "0") & "+"","
        '05
        sLine = sLine & """2"","
        '06
        sLine = sLine & """0" & vb_Utils.PadRight(oPayment.I_Account, 14, " ") & ""","

        sLine = sLine & """" & vb_Utils.PadLeft(oPayment.MON_InvoiceCurrency, 3, " ") & ""","
        ' The invoice currency is followed by the transfer currency, each left-padded to 3.
        sLine = sLine & """" & vb_Utils.PadLeft(oPayment.MON_TransferCurrency, 3, " ") & ""","
        '09 Modtagerart
        If Len(Trim(oPayment.E_Account)) = 0 Then
            ' The receiver type comes from the first match: blank account gives 21, own account
            ' 22, Priority 26, anything else 25.
            sLine = sLine & """21"","
        ElseIf oPayment.ToOwnAccount Then
            sLine = sLine & """22"","
        ElseIf oPayment.Priority Then
            sLine = sLine & """26"","
        Else
            sLine = sLine & """25"","
        End If
        '11
        sFreetext = vb_Utils.PadRight(sFreetext, 140, " ")
        ' Pads the caller's space-joined freetext to 140 and cuts it into four 35-character
        ' fields. Anything past 140 is dropped.
        For iCounter = 1 To 4
            sLine = sLine & """" & Mid(sFreetext, (iCounter - 1) * 35 + 1, 35) & ""","
        Next iCounter

        '14 Modtagernavn
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Name, 35, " ") & ""","
        '15
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Adr1, 35, " ") & ""","
        '16
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Adr2, 35, " ") & ""","
        ' E_Adr3 is written only when there is no receiver account; otherwise the field is an
        ' empty quoted value.
        If Len(Trim(oPayment.E_Account)) = 0 Then
            '17
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Adr3, 35, " ") & ""","
        Else
            sLine = sLine & """" & """" & ","
        End If
        '18 Bankens identifikationskode
        sLine = sLine & """" & vb_Utils.PadRight(Left(sStatebankCode, 4), 4, " ") & ""","
        '19 Bankens filial, rutes ikke videre til Nationalbanken


        sLine = sLine & """" & Space(6) & ""","
        '20 Bankens landekode
        sLine = sLine & """" & vb_Utils.PadRight(Left(oPayment.E_CountryCode, 2), 2, " ") & ""","
        '21 Statistikoplysning efter nationalbankens bestemmelser
        sLine = sLine & """" & vb_Utils.PadRight(Left(sStatebankText, 75), 75, " ") & ""","


        ' The statistics text fills up to three 75-character fields, so a 160-character text gives
        ' 75, 75 and 10 characters, the last padded to 75. Text past 225 is dropped.
        If Len(sStatebankText) > 75 Then
            sLine = sLine & """" & vb_Utils.PadRight(Mid(sStatebankText, 76, 75), 75, " ") & ""","
        Else
            sLine = sLine & """" & Space(75) & ""","
        End If
        If Len(sStatebankText) > 150 Then
            sLine = sLine & """" & vb_Utils.PadRight(Mid(sStatebankText, 151, 75), 75, " ") & ""","
        Else
            sLine = sLine & """" & Space(75) & ""","
        End If
        '22
        sLine = sLine & """" & Space(24) & ""","
        '23
        sLine = sLine & """" & Space(215) & """"

        ' New line
        sLine = sLine & vbNewLine

        '01 Transaktionskode
        sLine = sLine & """IB030204000003"","
        '02 Postnummer
        sLine = sLine & """0002"","
        '03 Indstilling for Danske omkostninger
        If oPayment.MON_ChargeMeDomestic Then
            ' The domestic and abroad charge flags both map True to 0 and False to 1.
            sLine = sLine & """0"","
        Else
            sLine = sLine & """1"","
        End If
        '04 Konto-betalingsindikator
        If Len(Trim(oPayment.E_Account)) = 0 Then
            ' The indicator is 2 when there is no receiver account, otherwise a single space.
            sLine = sLine & """2"","
        Else
            sLine = sLine & """ "","
        End If
        '05 Modtagerens BIC
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.BANK_SWIFTCode, 11, " ") & ""","
        '06 Modtagerens banks navn
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.BANK_Name, 35, " ") & ""","
        '07 Modtagerens banks adresse 1
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.BANK_Adr1, 35, " ") & ""","
        '08 Modtagerens banks adresse 2
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.BANK_Adr2, 35, " ") & ""","
        '09 Modtagerens banks adresse 3
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.BANK_Adr3, 35, " ") & ""","
        '10 Modtagerens banks filialnr
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.BANK_BranchNo, 33, " ") & ""","
        '11 Modtagerens kontonummer
        If IsNumeric(Left(oPayment.E_Account, 2)) Then
            '141028
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Account, 34, " ") & ""","
            ' When the account starts with two digits, it goes into the 34-character field and the
            ' next field is blank. Otherwise the first field is blank and the account goes into
            ' the 35-character field. So 12345678 uses the first field, and an account starting
            ' with letters uses the second.
            sLine = sLine & """" & Space(35) & ""","
        Else
            sLine = sLine & """" & Space(34) & ""","
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Account, 35, " ") & ""","
        End If
        '12 Konto-Omkostningsindikator
        If oPayment.MON_ChargeMeAbroad Then
            sLine = sLine & """0"","
        Else
            sLine = sLine & """1"","
        End If
        '13 Antal målvalutadage
        sLine = sLine & """" & Space(15) & ""","
        '14 Reference til kunden
        sLine = sLine & """" & Space(35) & ""","
        sLine = sLine & """" & Space(35) & ""","
        sLine = sLine & """" & Space(35) & ""","
        '15 Reference til banken
        If bThisIsGalbemexIntegrator Then
            ' Uses the same reference order as the domestic writer, with the caller's freetext as
            ' the last fallback when the first invoice has neither InvoiceNo nor Unique_Id.
            If oPayment.Invoices.Count > 0 Then
                If Not vb_Utils.EmptyString(oPayment.Invoices(1).InvoiceNo) Then
                    sLine = sLine & """" & vb_Utils.PadRight(oPayment.Invoices(1).InvoiceNo, 35, " ") & ""","
                ElseIf Not vb_Utils.EmptyString(oPayment.Invoices(1).Unique_Id) Then
                    sLine = sLine & """" & vb_Utils.PadRight(oPayment.Invoices(1).Unique_Id, 35, " ") & ""","
                Else
                    sLine = sLine & """" & vb_Utils.PadRight(sFreetext, 35, " ") & ""","
                End If
            Else
                sLine = sLine & """" & vb_Utils.PadRight(oPayment.REF_Own, 35, " ") & ""","
            End If
        Else
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.REF_Own, 35, " ") & ""","
        End If
        '16 Beløb som ønskes konverteret i beløbsindikator 4
        sLine = sLine & """" & Space(15) & ""","
        '17 Valuta
        sLine = sLine & """" & Space(13) & ""","
        '18
        sLine = sLine & """" & Space(1) & ""","
        '19
        sLine = sLine & """" & Space(7) & ""","
        '20 Beløb som ønskes konverteret i beløbsindikator 5
        sLine = sLine & """" & Space(15) & ""","
        '21 Valuta
        sLine = sLine & """" & Space(13) & ""","
        '22
        sLine = sLine & """" & Space(1) & ""","
        '23
        sLine = sLine & """" & Space(7) & ""","
        '24 Beløb som ønskes konverteret i beløbsindikator 6
        sLine = sLine & """" & Space(15) & ""","
        '25 Valuta
        sLine = sLine & """" & Space(13) & ""","
        '26
        sLine = sLine & """" & Space(1) & ""","
        '27
        sLine = sLine & """" & Space(7) & ""","
        '28 Beløb som ønskes konverteret i beløbsindikator 7
        sLine = sLine & """" & Space(15) & ""","
        '29 Valuta
        sLine = sLine & """" & Space(13) & ""","
        '30
        sLine = sLine & """" & Space(1) & ""","
        '31
        sLine = sLine & """" & Space(7) & ""","
        '32 Beløb som ønskes konverteret i beløbsindikator 8
        sLine = sLine & """" & Space(15) & ""","
        '33 Valuta
        sLine = sLine & """" & Space(13) & ""","
        '34
        sLine = sLine & """" & Space(1) & ""","
        '35
        sLine = sLine & """" & Space(7) & ""","
        '36 Filler
        sLine = sLine & """" & Space(169) & """"

        WriteBankdata_Udland = sLine

    End Function
    ''' <summary>
    ''' Writes one record for a single invoice of a pay code 301 payment; the amount and the shared
    ''' totals use that invoice's MON_InvoiceAmount. The invoice's Unique_Id supplies the card type
    ''' in its first two characters and the description in the rest.
    ''' </summary>
    Public Function WriteBankdata_Indbetalingskort(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sFreetext As String) As String
        Dim sLine As String
        Dim iCounter As Integer

        nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
        nFileNoRecords = nFileNoRecords + 1

        '01 Transaktionskode
        sLine = """IB030207000002"","
        '02 Postnummer
        sLine = sLine & """0001"","
        '03 Bogføringsdato
        sLine = sLine & """" & oPayment.DATE_Payment & ""","
        '04 Beløbsindikator
        sLine = sLine & """" & vb_Utils.PadLeft(Str(oInvoice.MON_InvoiceAmount), 13, "0") & "+"","

        sLine = sLine & """2"","
        '06 Tekst på afsenderkontoudskrift
        sLine = sLine & """0" & vb_Utils.PadRight(oPayment.I_Account, 14, " ") & ""","
        '07 Kortarttagn
        sLine = sLine & """" & Left(oInvoice.Unique_Id, 2) & ""","
        '08 KortArtBeskrivelse
        If Left(oInvoice.Unique_Id, 2) = "01" Then
            ' Type 01 leaves the description blank. Other types take Unique_Id from character 3
            ' on, padded to 19, so a Unique_Id of 71123 gives type 71 and description 123.
            sLine = sLine & """" & Space(19) & ""","
        Else
            sLine = sLine & """" & vb_Utils.PadRight(Mid(oInvoice.Unique_Id, 3), 19, " ") & ""","
        End If
        '09 Modregningskontonr.
        If Left(oInvoice.Unique_Id, 2) = "01" Or Left(oInvoice.Unique_Id, 2) = "04" Or Left(oInvoice.Unique_Id, 2) = "15" Then
            ' Types 01, 04 and 15 put E_Account in the 10-character field and leave the
            ' 8-character field blank. Other types do the reverse and left-pad E_Account with 0 to
            ' 8, so 1234 becomes 00001234.
            sLine = sLine & """" & Space(4) & ""","
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Account, 10, " ") & ""","
            sLine = sLine & """" & Space(8) & ""","
        Else
            sLine = sLine & """" & Space(4) & ""","
            sLine = sLine & """" & Space(10) & ""","
            sLine = sLine & """" & vb_Utils.PadLeft(oPayment.E_Account, 8, "0") & ""","
        End If

        ' 10 Modtagerkonto - Navn
        sLine = sLine & """" & vb_Utils.PadRight(oPayment.E_Name, 32, " ") & ""","
        ' 11 Kaldenavn
        sLine = sLine & """" & Space(32) & ""","
        '12 Modtagers reference
        If bThisIsGalbemexIntegrator Then
            ' The reference is taken from the payment's first invoice, not from the invoice being
            ' written, so every record of a payment gets the same reference.
            If oPayment.Invoices.Count > 0 Then
                If Not vb_Utils.EmptyString(oPayment.Invoices(1).InvoiceNo) Then
                    sLine = sLine & """" & vb_Utils.PadRight(oPayment.Invoices(1).InvoiceNo, 35, " ") & ""","
                ElseIf Not vb_Utils.EmptyString(oPayment.Invoices(1).Unique_Id) Then
                    sLine = sLine & """" & vb_Utils.PadRight(oPayment.Invoices(1).Unique_Id, 35, " ") & ""","
                Else
                    sLine = sLine & """" & vb_Utils.PadRight(sFreetext, 35, " ") & ""","
                End If

            Else
                sLine = sLine & """" & vb_Utils.PadRight(oPayment.REF_Own, 35, " ") & ""","
            End If
        Else
            sLine = sLine & """" & vb_Utils.PadRight(oPayment.REF_Own, 35, " ") & ""","
        End If

        ' 13,14,15,16,17 Supplerende advisering
        sLine = sLine & """" & Space(35) & ""","
        sLine = sLine & """" & Space(35) & ""","
        sLine = sLine & """" & Space(35) & ""","
        sLine = sLine & """" & Space(35) & ""","
        sLine = sLine & """" & Space(35) & ""","

        ' Advisering til modtager
        sFreetext = vb_Utils.PadRight(sFreetext, 210, " ")
        ' Fills six 35-character fields from the caller's text padded to 210, and later text is
        ' dropped. The same payment-wide text is repeated on every invoice record of the payment.
        For iCounter = 1 To 6
            sLine = sLine & """" & Mid(sFreetext, (iCounter - 1) * 35 + 1, 35) & ""","
        Next iCounter

        ' 19,  Filler
        sLine = sLine & """" & Space(16) & ""","
        ' 20 Filler
        sLine = sLine & """" & Space(215) & """"


        WriteBankdata_Indbetalingskort = sLine


    End Function

    ''' <summary>
    ''' Writes one advice continuation line, where sIndex is the record number the caller passes,
    ''' 0003 or 0004. The text is padded to 770 and split into 22 fields of 35 characters. These
    ''' lines are not counted in the shared totals.
    ''' </summary>
    Public Function WriteBankdata_Adviseringslinier(ByVal sFreetext As String, ByRef sIndex As String) As String
        Dim sLine As String
        Dim iCounter As Short

        '01
        sFreetext = vb_Utils.PadRight(sFreetext, 770, " ")
        sLine = """IB030202000005"","
        '02
        sLine = sLine & """" & sIndex & ""","
        '03
        For iCounter = 1 To 22
            sLine = sLine & """" & Mid(sFreetext, (iCounter - 1) * 35 + 1, 35) & ""","
        Next iCounter
        '06 Filler
        sLine = sLine & """" & Space(32) & """"

        WriteBankdata_Adviseringslinier = sLine

    End Function


    ''' <summary>
    ''' Builds the closing record from the shared counters, so it reflects everything the writers
    ''' added since the last WriteBankdata_Start. The count is left-padded with zeros to 6 and the
    ''' amount to 13.
    ''' </summary>
    Public Function WriteBankdata_Slut() As String
        Dim sLine As String

        '01
        sLine = """IB999999999999"","
        '02
        sLine = sLine & """" & VB6.Format(Date.Today, "YYYYMMDD") & ""","
        '03
        sLine = sLine & """" & vb_Utils.PadLeft(Str(nFileNoRecords), 6, "0") & ""","
        sLine = sLine & """" & vb_Utils.PadLeft(Str(nFileSumAmount), 13, "0") & "+"","
        '05
        sLine = sLine & """" & Space(64) & ""","
        '06
        sLine = sLine & """" & Space(255) & ""","
        '07
        sLine = sLine & """" & Space(255) & ""","
        '08
        sLine = sLine & """" & Space(255) & """"

        WriteBankdata_Slut = sLine

    End Function

End Module
