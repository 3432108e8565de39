' Appends one line per selected, matched payment to the output text file, using
' WriteWinOrgTransaction to build each line. A payment is selected when its VB_FilenameOut_ID
' equals iFormat_ID and, when bMultiFiles is set, its I_Account and REF_Own also equal sI_Account
' and sOwnRef. The same test runs three times: once to decide whether a BabelFile has any selected
' payment, once per batch, and once per payment. One time stamp string, computed before the loops,
' is passed to every line. Option Compare Text makes the string equality tests and InStr
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO

Partial Module WriteSpecial
	
	Public Function WriteWinOrg(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
		' Write Win Org file
        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim oFile As Scripting.TextStream = Nothing
		Dim sLine As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
		Dim oPayment As Payment = Nothing
        Dim bExportoBabel, bExportoBatch As Boolean
		Dim bExportThisBatch As Boolean
		Dim bx As Boolean
		Dim bIncludeBatch As Boolean

		Dim dBamount As Double
		Dim sEName As String
		Dim dPayDate As Date
		Dim sTxt As String
		Dim sTxt2 As String
		Dim sAdr1, sAdr2, sAdr3, sZip As String
		Dim sBankAccount As String
		Dim bContinue As Boolean
        Dim i As Double
        Dim bThisOneOK As Boolean
		Dim bReturnValue As Boolean
		Dim sMonth As String

		Try

			bReturnValue = False

			' The parts are joined without zero padding, so the length varies: for example 5 March
			' at 09:07:03 gives "3" & "5" & "9" & "7" & "3" = "35973".
			sMonth = CStr(Month(Now)) & CStr(Day(Now)) & CStr(Hour(Now)) & CStr(Minute(Now)) & CStr(Second(Now))

			oFs = New Scripting.FileSystemObject
			' Opening for appending with create set to True makes a missing file, and otherwise
			' adds after its existing content, so repeated calls on one file build up lines.
			oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)


			' Loop through each BabelFile
			For Each oBabelFile In oBabelFiles
				' Reset for each BabelFile so that one file's result does not carry into the next.
				bExportoBabel = False
				' Loop through Batches to see if any are to be exported
				' Export if found at least one payment within one batch
				For Each oBatch In oBabelFile.Batches
					' Loop through Payments to see if any are to be exported
					For Each oPayment In oBatch.Payments
						' Without bMultiFiles, the format ID alone selects the payment; with it,
						' the account and own reference must match as well.
						If oPayment.VB_FilenameOut_ID = iFormat_ID Then
							If Not bMultiFiles Then
								bExportoBabel = True
							Else
								If oPayment.I_Account = sI_Account Then
									If oPayment.REF_Own = sOwnRef Then
										bExportoBabel = True
									End If
								End If
							End If
						End If

						' Leaves the scan at the first selected payment, since one is enough to
						' export the BabelFile.
						If bExportoBabel Then Exit For
					Next oPayment

					If bExportoBabel Then Exit For
				Next oBatch
                If bExportoBabel Then

                    For Each oBatch In oBabelFile.Batches

                        ' Same selection test per batch, so batches with no selected payment are
                        ' skipped entirely.
                        bExportoBatch = False

                        ' Loop through payments
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportoBatch = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBatch = True
                                        End If
                                    End If
                                End If
                            End If

                            If bExportoBatch Then Exit For
                        Next oPayment

                        If bExportoBatch Then

                            ' Loop through payments
                            For Each oPayment In oBatch.Payments

                                ' Reset for each payment, so the decision is made per payment and
                                ' not per batch.
                                bIncludeBatch = False

                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    ' Extra test on accountno and own ref when multifiles
                                    If Not bMultiFiles Then
                                        bIncludeBatch = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bIncludeBatch = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bIncludeBatch Then
                                    ' Only payments whose invoice at index 1 is matched produce a
                                    ' line, but every selected payment is still marked Exported
                                    ' below.
                                    If oPayment.Invoices(1).MATCH_Matched Then
                                        dPayDate = vb_Utils.StringToDate(oPayment.DATE_Payment)
                                        sEName = oPayment.E_Name
                                        sAdr1 = ""
                                        sAdr2 = ""
                                        sAdr3 = ""

                                        ' Moves the address line holding "C/O" to the first
                                        ' position, keeping the other two in their original order.
                                        ' All three C/O checks come before any OSTBOKS check, so a
                                        ' C/O in E_Adr3 wins over OSTBOKS in E_Adr1. For example,
                                        ' E_Adr1 "Storgata 1" and E_Adr2 "c/o Hansen" give sAdr1
                                        ' "c/o Hansen" and sAdr2 "Storgata 1".
                                        If InStr(UCase(oPayment.E_Adr1), "C/O") > 0 Then
                                            sAdr1 = oPayment.E_Adr1
                                            sAdr2 = oPayment.E_Adr2
                                            sAdr3 = oPayment.E_Adr3
                                        ElseIf InStr(UCase(oPayment.E_Adr2), "C/O") > 0 Then
                                            sAdr1 = oPayment.E_Adr2
                                            sAdr2 = oPayment.E_Adr1
                                            sAdr3 = oPayment.E_Adr3
                                        ElseIf InStr(UCase(oPayment.E_Adr3), "C/O") > 0 Then
                                            sAdr1 = oPayment.E_Adr3
                                            sAdr2 = oPayment.E_Adr1
                                            sAdr3 = oPayment.E_Adr2
                                        ElseIf InStr(UCase(oPayment.E_Adr1), "OSTBOKS") > 0 Then
                                            sAdr1 = oPayment.E_Adr1
                                            sAdr2 = oPayment.E_Adr2
                                            sAdr3 = oPayment.E_Adr3
                                        ElseIf InStr(UCase(oPayment.E_Adr2), "OSTBOKS") > 0 Then
                                            sAdr1 = oPayment.E_Adr2
                                            sAdr2 = oPayment.E_Adr1
                                            sAdr3 = oPayment.E_Adr3
                                        ElseIf InStr(UCase(oPayment.E_Adr3), "OSTBOKS") > 0 Then
                                            sAdr1 = oPayment.E_Adr3
                                            sAdr2 = oPayment.E_Adr1
                                            sAdr3 = oPayment.E_Adr2
                                        Else
                                            sAdr1 = oPayment.E_Adr1
                                            sAdr2 = oPayment.E_Adr2
                                            sAdr3 = oPayment.E_Adr3
                                        End If

                                        sZip = oPayment.E_Zip
                                        dBamount = oPayment.MON_TransferredAmount
                                        sBankAccount = oPayment.E_Account
                                        ' Because sI_Account is passed ByRef, this assignment also
                                        ' changes the caller's variable. Under bMultiFiles the
                                        ' value already matched by text comparison.
                                        sI_Account = oPayment.I_Account
                                        sTxt = oPayment.REF_Bank1
                                        sTxt2 = oPayment.REF_Bank2

                                        sLine = WriteWinOrgTransaction(sEName, sAdr1, sAdr2, sAdr3, sZip, sBankAccount, sI_Account, dBamount, dPayDate, sMonth, sTxt, sTxt2, oPayment)

                                        ' An empty result from WriteWinOrgTransaction writes
                                        ' nothing, so no blank lines reach the file.
                                        If Len(sLine) > 0 Then
                                            oFile.WriteLine(sLine)
                                        End If

                                    End If
                                    ' Marking happens for every selected payment, matched or not.
                                    oPayment.Exported = True
                                End If

                            Next oPayment

                        End If  ' If bExportoBatch Then

                    Next oBatch

                End If  ' If bExportoBabel Then

            Next oBabelFile

        Catch ex As System.Exception
            ' oPayment holds the last payment reached in any loop, or Nothing if the failure came
            ' before the first loop. It is passed along with the file name for context.
            Throw New valdeNia.Payment.PaymentException("Function: WriteWinOrg" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            ' Closing in Finally releases the file whether the loops finished or threw.
            If oFile Is Nothing Then
            Else
                oFile.Close()
                oFile = Nothing
            End If
            oFs = Nothing

        End Try

        ' The function returns True whenever no exception was raised, even when nothing was
        ' written.
        Return True

	End Function
	
End Module
