Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.IO
Module WritePostbOCROld
    ''' <summary>
    ''' Running totals shared by WriteTransaction and WriteFileEnd. They are reset after each totals
    ''' record, so totals carried over from an existing file only feed the first exported input
    ''' file.
    ''' </summary>
    Private nSumAmount As Double
    Private nNoOfTransactions As Double
    ''' <summary>
    ''' Exports matching payments to sFilenameOut and returns True. If the existing file has no
    ''' totals record near its end, it shows a message and returns False without writing anything.
    ''' </summary>
    Public Function WritePostbOCROldFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim b As Scripting.TextStream
        Dim sLine As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bWritePayment As Boolean
        Dim bExportoBabel As Boolean
        Dim bWriteThisPayment As Boolean
        Dim iBackup As Double
        Dim sTempFilename As String
        Dim iRecordID As Short
        Dim bOverwrite As Boolean
        Dim p As Scripting.TextStream
        Dim b2 As Scripting.TextStream
        Dim bFileExists As Boolean

        Dim dDate As Date
        Dim sIaccount As String

        Try

            bFileExists = False

            ' init variables used
            nSumAmount = 0
            nNoOfTransactions = 0

            oFs = New Scripting.FileSystemObject

            ' If exportfile exists, then read all lines until lin that starts with 3. Skip that line
            ' if not, all starts with Char(0)
            ' Read in exportfile - remember to skip the last 3-record
            ' Then continue with writing as today (append)

            If oFs.FileExists(sFilenameOut) Then
                bFileExists = True

                bOverwrite = False
                iBackup = 0
                b = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading, False)
                ' The temp file goes in the output folder, so sFilenameOut must contain a
                ' backslash. Without one, InStrRev returns 0 and Left gets a length of -1.
                sTempFilename = Left(sFilenameOut, InStrRev(sFilenameOut, "\") - 1) & "\" & "BBFile.tmp"

                ' Find nr of last line

                Do Until b.AtEndOfStream
                    ' Counts the lines so the second pass knows where the file ends.
                    iBackup = iBackup + 1
                    b.SkipLine()
                Loop

                b.Close()
                b = Nothing

                ' A TextStream cannot rewind, so the file is opened again to position before the
                ' second-to-last line.
                b = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading, False)

                Do Until b.Line >= iBackup - 1
                    b.SkipLine()
                Loop
                ' After this loop, we shold have removed lines but the ones we read here;

                For iRecordID = 1 To 0 Step -1
                    If b.AtEndOfStream Then Exit For
                    sLine = b.ReadLine()
                    ' legge inn test på LenB
                    If Len(sLine) > 8 Then
                        ' A line counts as a totals record only if it is longer than 8 characters
                        ' and starts with "3".
                        If Left(sLine, 1) = "3" Then ' 1= new 3-rec
                            iBackup = iBackup - iRecordID
                            bOverwrite = True
                            Exit For
                        End If
                    End If
                Next iRecordID
                b.Close()
                b = Nothing
                If Not bOverwrite Then
                    VB.MsgBox("The existing file is not an OCR-file")
                    Exit Function
                End If

                ' The original is copied aside and recreated, holding only the lines before the
                ' old totals record.
                oFs.CopyFile(sFilenameOut, sTempFilename, True)
                oFs.DeleteFile(sFilenameOut)

                b2 = oFs.OpenTextFile(sTempFilename, Scripting.IOMode.ForReading, False)
                p = oFs.CreateTextFile(sFilenameOut, True, False)

                Do Until b2.Line > iBackup - 1
                    sLine = b2.ReadLine()
                    p.WriteLine(sLine)
                Loop

                ' Read last line form oldfile and get content of numbers for total noof transactions, and total amount for batch
                ' new in version 1.4.3
                sLine = b2.ReadLine()
                ' Seeds the running totals from the old totals record, so the new totals record
                ' also counts the kept detail lines.
                nNoOfTransactions = Val(Mid(sLine, 46, 6))
                nSumAmount = Val(Mid(sLine, 34, 12))

                b2.Close()
                'UPGRADE_NOTE: Object b2 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                b2 = Nothing
                p.Close()
                'UPGRADE_NOTE: Object p may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                p = Nothing

                ' Slett temp-fil:
                oFs.DeleteFile(sTempFilename)

            End If
            'end if på eksisterende fil

            b = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles
                ' First pass only decides whether this input file has any matching payment. A
                ' totals record is written only for files that do.
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportoBabel = True
                            Else
                                ' if multifiles we have to check more
                                ' A file is given it's unique filename when the first payment in the file is found
                                ' Then we can check if this payment shall be included into this file
                                ' THis is done by check if the current payments has same properties as the
                                ' first payments (which was the reason for creating this filename);
                                ' these properties are stored in the function fn_MakeFilenameOut and saved to REF_Bank2
                                ' at the time of creation

                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportoBabel = True
                                    End If
                                End If
                            End If

                        End If
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabel Then
                        Exit For
                    End If
                Next oBatch

                If bExportoBabel Then
                    For Each oBatch In oBabelFile.Batches
                        ' Batches with no matching payment are skipped whole.
                        bWritePayment = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bWritePayment = True
                                Else
                                    ' if multifiles we have to check more
                                    ' A file is given it's unique filename when the first payment in the file is found
                                    ' Then we can check if this payment shall be included into this file
                                    ' THis is done by check if the current payments has same properties as the
                                    ' first payments (which was the reason for creating this filename);
                                    ' these properties are stored in the function fn_MakeFilenameOut and saved to REF_Bank2
                                    ' at the time of creation

                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bWritePayment = True
                                        End If
                                    End If
                                End If
                            End If
                            If bWritePayment Then
                                Exit For
                            End If
                        Next oPayment
                        ' Write all payments in batch
                        If bWritePayment Then
                            For Each oPayment In oBatch.Payments
                                bWriteThisPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bWriteThisPayment = True
                                    Else
                                        ' if multifiles we have to check more
                                        ' A file is given it's unique filename when the first payment in the file is found
                                        ' Then we can check if this payment shall be included into this file
                                        ' THis is done by check if the current payments has same properties as the
                                        ' first payments (which was the reason for creating this filename);
                                        ' these properties are stored in the function fn_MakeFilenameOut and saved to REF_Bank2
                                        ' at the time of creation

                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bWriteThisPayment = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bWriteThisPayment Then

                                    ' The date and account of the last written payment are kept
                                    ' for the totals record.
                                    dDate = StringToDate((oPayment.DATE_Payment))
                                    sIaccount = oPayment.I_Account
                                    sLine = WriteTransaction(oBatch, oPayment)
                                    b.WriteLine(sLine)
                                    ' Only payments actually written are flagged as exported.
                                    oPayment.Exported = True

                                End If
                            Next oPayment
                        End If
                    Next oBatch

                    ' write control information
                    sLine = WriteFileEnd(dDate, sIaccount)
                    b.WriteLine(sLine)

                    ' zero arrays and variables
                    nSumAmount = 0
                    nNoOfTransactions = 0


                End If 'If bExportoBabel
            Next oBabelFile

        Catch ex As Exception

            ' oPayment is whichever payment the loops reached last, which is not always the
            ' failing one.
            Throw New Payment.PaymentException("Function: WritePostbOCROldFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not b Is Nothing Then
                b.Close()
                'UPGRADE_NOTE: Object b may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                b = Nothing
            End If
            If Not oFs Is Nothing Then
                'UPGRADE_NOTE: Object oFs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v80/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                oFs = Nothing
            End If
        End Try

        Return True

    End Function
    Public Function WriteTransaction(ByRef oBatch As Batch, ByRef oPayment As Payment) As String

        Dim sLine As String
        ' Each call adds to the module totals, so every detail line must be written before
        ' WriteFileEnd.
        nSumAmount = nSumAmount + oPayment.MON_TransferredAmount
        nNoOfTransactions = nNoOfTransactions + 1

        sLine = "2"


        ' Date, length 6, format DDMMÅÅ
        If StringToDate((oPayment.DATE_Payment)) > Date.FromOADate(Now.ToOADate - 1000) Then
            sLine = sLine & VB6.Format(StringToDate((oPayment.DATE_Payment)), "ddmmyy")
        Else
            sLine = sLine & VB6.Format(Now, "ddmmyy")
        End If
        ' The account comes from the payment being written.
        sLine = sLine & PadRight(Mid(oPayment.I_Account, 1, 11), 11, " ")  'First 11 of IaccountNo

        If Len(Trim(oPayment.Invoices(1).Unique_Id)) > 16 Then
            sLine = sLine & PadLeft((oPayment.Invoices(1).Unique_Id), 16, "0")
        Else
            sLine = sLine & PadLeft((oPayment.Invoices(1).Unique_Id), 16, "0")
        End If
        ' PadLeft trims the leading space Str puts before a non-negative amount, so the zero-filled
        ' field holds digits only. With every field at full width the line is 51 characters:
        ' 1+6+11+16+11+6.
        sLine = sLine & PadLeft(Str(oPayment.MON_TransferredAmount), 11, "0") & "000000"
        Return sLine

    End Function
    ''' <summary>
    ''' Builds the totals record from the module totals gathered by WriteTransaction.
    ''' </summary>
    Public Function WriteFileEnd(ByRef dDate As Date, ByRef sIAccountNo As String) As String

        Dim sLine As String
        sLine = "3"
        If dDate > Date.FromOADate(Now.ToOADate - 1000) Then
            sLine = sLine & VB6.Format(dDate, "ddmmyy")
        Else
            sLine = sLine & VB6.Format(Now, "ddmmyy")
        End If
        ' Positions so far: "3" at 1, date at 2-7, account at 8-18, and the 15 spaces fill 19-33.
        sLine = sLine & PadRight(Mid(sIAccountNo, 1, 11), 11, " ") 'First 11 of IaccountNo
        sLine = sLine & Space(15)
        ' CStr adds no leading space, and PadLeft trims the one Str puts before the count below.
        sLine = sLine & PadLeft((CStr(nSumAmount)), 12, "0") ' 34-45: Sum amount
        sLine = sLine & PadLeft(Str(nNoOfTransactions), 6, "0") ' 46-51: Sum noof records

        Return sLine

    End Function

End Module
