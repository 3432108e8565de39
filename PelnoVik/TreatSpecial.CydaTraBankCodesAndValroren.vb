' Cleans up payment bank data in every file, batch and payment of a BabelFiles set, then reformats
' invoice free text. A bank name starting with "//" may carry a country-specific numeric clearing
' code, which moves into the branch number. A branch number starting with "//" is then decoded by
' its two-letter tag. Single-line invoice texts in a "DOC.:" layout are rewritten for each
' payment. TreatCydaTra re-raises any error under its own name, and TreatValroren_DK returns True
' and changes nothing.
Imports vbLog.Logging

Partial Module TreatSpecial


    Public Function TreatCydaTra(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim i As Integer
        Dim bFirstLine As Boolean

        On Error GoTo ERR_Renamed

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Only names with the "//" prefix are parsed; any other name is left as it is.
                    If Mid$(oPayment.BANK_Name, 1, 2) = "//" Then
                        Select Case oPayment.BANK_CountryCode
                            Case "GB", "IE"
                                ' The six characters after "//" must be numeric, so "//123456BANK"
                                ' gives sort code "123456" and the name "BANK". If the check
                                ' fails, the whole value stays untouched.
                                If IsNumeric(Mid$(oPayment.BANK_Name, 3, 6)) Then
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                    oPayment.BANK_BranchNo = Mid$(oPayment.BANK_Name, 3, 6)
                                    oPayment.BANK_Name = Mid$(oPayment.BANK_Name, 9)
                                End If
                            Case "US"
                                ' Needs nine numeric characters at positions 3–11, and the name
                                ' then starts at position 12.
                                If IsNumeric(Mid$(oPayment.BANK_Name, 3, 9)) Then
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.FedWire
                                    oPayment.BANK_BranchNo = Mid$(oPayment.BANK_Name, 3, 9)
                                    oPayment.BANK_Name = Mid$(oPayment.BANK_Name, 12)
                                End If
                            Case "DE"
                                ' Needs eight numeric characters at positions 3–10, and the name
                                ' then starts at position 11.
                                If IsNumeric(Mid$(oPayment.BANK_Name, 3, 8)) Then
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.NationalBANK
                                    oPayment.BANK_BranchNo = Mid$(oPayment.BANK_Name, 3, 8)
                                    oPayment.BANK_Name = Mid$(oPayment.BANK_Name, 11)
                                End If
                            Case "FR"
                                ' For French banks the leading code is not kept as a branch
                                ' number. It is dropped from the name, which also removes the "//"
                                ' prefix.
                                oPayment.BANK_Name = Trim$(Mid$(oPayment.BANK_Name, 3))
                                ' Strips leading characters one at a time while they pass the
                                ' digit check, stopping at the first one that does not. The bound
                                ' is the trimmed length, so an all-digit name ends up empty.
                                For i = 1 To Len(oPayment.BANK_Name)
                                    If vbIsNumeric(Left$(oPayment.BANK_Name, 1), "0123456789") Then
                                        oPayment.BANK_Name = Mid$(oPayment.BANK_Name, 2)
                                    Else
                                        Exit For
                                    End If
                                Next i

                            Case Else
                                ' do nothing
                        End Select
                    End If

                    ' Runs after the name step, so a branch number set there, being numeric, no
                    ' longer starts with "//". For example, "//FW021000021" becomes a FedWire
                    ' branch "021000021".
                    If Left$(oPayment.BANK_BranchNo, 2) = "//" Then
                        Select Case Mid$(oPayment.BANK_BranchNo, 3, 2)
                            Case "FW"
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.FedWire
                                oPayment.BANK_BranchNo = Mid$(oPayment.BANK_BranchNo, 5)
                            Case "SC"
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                oPayment.BANK_BranchNo = Mid$(oPayment.BANK_BranchNo, 5)
                            Case "BL"
                                oPayment.BANK_BranchNo = Mid$(oPayment.BANK_BranchNo, 5)
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.NationalBANK
                            Case "CH"
                                oPayment.BANK_BranchNo = Mid$(oPayment.BANK_BranchNo, 5)
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.CHIPS
                            Case "AT"
                                oPayment.BANK_BranchNo = Mid$(oPayment.BANK_BranchNo, 5)
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Aba_No
                            Case Else
                                ' An unknown tag clears the branch number but leaves the branch
                                ' type as it was.
                                oPayment.BANK_BranchNo = ""

                        End Select

                    End If

                    ' Resets for each payment, so only the first matching line across that
                    ' payment's invoices gets the "DOC.: " prefix. Later matching lines get "- ".
                    bFirstLine = True
                    For Each oInvoice In oPayment.Invoices
                        ' Only invoices with exactly one free-text line are reformatted.
                        If oInvoice.Freetexts.Count = 1 Then
                            For Each oFreeText In oInvoice.Freetexts
                                If Left$(oFreeText.Text, 5) = "DOC.:" Then
                                    ' Expects "." at position 8 and " / " at positions 14–16. The
                                    ' text after position 16 is kept, so "DOC.: 1.23456 / INV1 ;"
                                    ' becomes "DOC.: INV1 ;" and then "DOC.: INV1".
                                    If Mid$(oFreeText.Text, 8, 1) = "." Then
                                        If Mid$(oFreeText.Text, 14, 3) = " / " Then
                                            If bFirstLine Then
                                                bFirstLine = False
                                                oFreeText.Text = "DOC.: " & RTrim$(Mid$(oFreeText.Text, 17))
                                            Else
                                                oFreeText.Text = "- " & RTrim$(Mid$(oFreeText.Text, 17))
                                            End If
                                            If Right$(oFreeText.Text, 2) = " ;" Then
                                                ' last line ends with ;
                                                oFreeText.Text = Left$(oFreeText.Text, Len(oFreeText.Text) - 2)
                                            End If
                                        End If
                                    End If
                                End If
                            Next oFreeText
                        End If
                    Next oInvoice
                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatCydaTra = True

        On Error GoTo 0
        Exit Function

' Sets the result to False but then re-raises the error with this function as its source, so
' callers see an exception rather than False.
ERR_Renamed:
        TreatCydaTra = False
        Err.Raise(Err.Number, "TreatCydaTra", Err.Description)

    End Function
    ''' <summary>
    ''' Returns True and does not touch the files, batches or payments.
    ''' </summary>
    Public Function TreatValroren_DK(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        TreatValroren_DK = True

    End Function

End Module
