' Parses one fixed-width payment record into the current Payment, using one of two layouts, and
' the second layout also varies with oCargo.Special (P2000, P2000_NY or anything else). Each
' function starts with the record already held in sImportLineBuffer. It adds a new Invoice to
' oInvoices and chooses fields by the record type in characters 3 to 6. It writes those fields
' into the shared payment fields, may check the account against the profile, then reads the next
' record into sImportLineBuffer and returns it. Option Compare Text makes every string comparison
' below case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment
	
    ''' <summary>
    ''' Accepts record types LE01/LE04 (pay type "SU") and LE02/LE03 (pay type "GL"); any other type
    ''' throws. Every exception is rethrown with this function's name added to the front of the
    ''' message.
    ''' </summary>
    Private Function ReadValrobexJDE_Basware() As String
        Try
            Dim oInvoice As Invoice
            Dim bReadLine As Boolean

            ' The body always ends in Exit Do or a throw, so it runs exactly once for each call.
            Do While True
                bReadLine = False
                Dim bCheckAccount As Boolean = False

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile

                ' Because of Option Compare Text, "le01" in the file matches here just as "LE01"
                ' does.
                If Mid(sImportLineBuffer, 3, 4) = "LE01" Or Mid(sImportLineBuffer, 3, 4) = "LE04" Then
                    sPayType = "SU"
                    sE_Account = Mid(sImportLineBuffer, 7, 11)
                    sI_Client = Mid(sImportLineBuffer, 29, 2)
                    ' The date is read as DD?MM?YY from character 33 and rebuilt as year, month,
                    ' day. For example, "15.03.24" becomes "20240315" before it is converted.
                    dDate_Payment = vb_Utils.StringToDate("20" & Mid(sImportLineBuffer, 39, 2) & Mid(sImportLineBuffer, 36, 2) & Mid(sImportLineBuffer, 33, 2))
                    dERA_Date = vb_Utils.StringToDate("20" & Mid(sImportLineBuffer, 47, 2) & Mid(sImportLineBuffer, 44, 2) & Mid(sImportLineBuffer, 41, 2))
                    oInvoice.InvoiceNo = Mid(sImportLineBuffer, 49, 25)
                    ' Takes an 11-character amount field with its leading zeros stripped. For
                    ' example, "00000012345" gives 12345. The transferred amount and the invoice
                    ' amount are both set to this value.
                    nMON_InvoiceAmount = Val(vb_Utils.RemoveLeadingCharacters(Mid(sImportLineBuffer, 82, 11), "0"))
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    sREF_Bank1 = Mid(sImportLineBuffer, 111, 50)
                    sMON_InvoiceCurrency = Mid(sImportLineBuffer, 161, 3)
                    ' Mid returns "" only when the record ends before character 161. A currency
                    ' field padded with blanks stays blank and does not default to NOK.
                    If sMON_InvoiceCurrency = "" Then
                        sMON_InvoiceCurrency = "NOK"
                    End If
                    sREF_Own = Mid(sImportLineBuffer, 164, 17)
                    sVoucherNo = Mid(sImportLineBuffer, 181, 8)
                    dDATE_Value = vb_Utils.StringToDate("20" & Mid(sImportLineBuffer, 195, 2) & Mid(sImportLineBuffer, 192, 2) & Mid(sImportLineBuffer, 189, 2))
                    sREF_EndToEnd = Mid(sImportLineBuffer, 197, 25)

                ElseIf Mid(sImportLineBuffer, 3, 4) = "LE02" Or Mid(sImportLineBuffer, 3, 4) = "LE03" Then
                    sPayType = "GL"
                    sI_Client = Mid(sImportLineBuffer, 29, 2)
                    oInvoice.InvoiceNo = Mid(sImportLineBuffer, 49, 25)
                    sE_Account = Mid(sImportLineBuffer, 74, 8)
                    nMON_InvoiceAmount = Val(vb_Utils.RemoveLeadingCharacters(Mid(sImportLineBuffer, 82, 11), "0"))
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    sE_AccountPrefix = Mid(sImportLineBuffer, 93, 8)
                    sREF_Own = Mid(sImportLineBuffer, 101, 10)
                    sREF_EndToEnd = Mid(sImportLineBuffer, 111, 50)
                    sVoucherNo = Mid(sImportLineBuffer, 181, 8)
                    sVoucherType = Mid(sImportLineBuffer, 222, 1)
                    sE_AccountSuffix = Mid(sImportLineBuffer, 224, 7)

                    ' Only a full 8-character account is split 5+3. For example, "12345678"
                    ' becomes "12345+678".
                    If Len(Trim(sE_Account)) = 8 Then
                        sE_Account = Left(sE_Account, 5) & "+" & Mid(sE_Account, 6, 3)
                    End If
                    ' Adds the prefix, or the client code when the prefix is empty. With client
                    ' "01" and no prefix, "12345+678" becomes "01+12345+678".
                    If vb_Utils.EmptyString(sE_AccountPrefix) Then
                        sE_Account = sI_Client & "+" & sE_Account
                    Else
                        sE_Account = sE_AccountPrefix & "+" & sE_Account
                    End If
                    If vb_Utils.EmptyString(sREF_Own) Then
                        sREF_Own = oInvoice.InvoiceNo
                    End If
                    ' The end-to-end reference is read as 50 characters but kept only to 30.
                    sREF_EndToEnd = Left(sREF_EndToEnd, 30)

                Else
                    ' The Catch below wraps this exception again, so the final message holds the
                    ' function name twice.
                    Throw New Exception("Function: ReadValrobexJDE_Basware_Payment" & vbCrLf & "Feil recordtype" & vbCrLf & sImportLineBuffer)
                End If

                bReadLine = True
                bCheckAccount = True

                ' Both flags are set True just above, so the account check and the read of the
                ' next record always run once the record type is accepted.
                If bCheckAccount Then
                    sI_Account = "1"
                    If bProfileInUse Then
                        ' The account is always passed as "1" together with the own reference. The
                        ' result is stored in iFilenameOut_ID only when a profile is in use;
                        ' otherwise that field keeps its previous value.
                        iFilenameOut_ID = resource.CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                    End If
                End If

                If bReadLine Then
                    ' Loads the next record, which is then returned. Each call therefore moves
                    ' forward by one record.
                    sImportLineBuffer = ReadRecords.Read_ValrobexJDE_Basware_Record(oFile)
                End If

                Exit Do
            Loop

            Return sImportLineBuffer

        Catch ex As Exception
            Throw New Exception("Function: ReadValrobexJDE_Basware_Payment" & vbCrLf & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accepts ML01 (pay type "AB", with name and address), LE01/LE04 and LE02/LE03. For P2000 and
    ''' P2000_NY the positions, amount scaling, sign and reader all change. There is no Try block
    ''' here, so exceptions pass to the caller unwrapped.
    ''' </summary>
    Private Function ReadValrobexJDE_FileNet() As String
        Dim oInvoice As Invoice
        Dim bReadLine As Boolean

        Do While True
            bReadLine = False
            Dim bCheckAccount As Boolean = False
            Dim sTmp As String

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            ' Set from the first two characters before the type is checked, so even a record that
            ' then throws changes this field.
            sUnique_ERPID = Left(sImportLineBuffer, 2)

            If Mid(sImportLineBuffer, 3, 4) = "ML01" Then
                sPayType = "AB"
                ' P2000 profiles read an 11-character account at character 7; all other profiles
                ' read 20 characters at character 204.
                If oCargo.Special = "P2000" Or oCargo.Special = "P2000_NY" Then
                    sE_Account = Mid(sImportLineBuffer, 7, 11)
                Else
                    sE_Account = Mid(sImportLineBuffer, 204, 20)
                End If
                sE_Name = Mid(sImportLineBuffer, 34, 30)
                sE_Adr1 = Mid(sImportLineBuffer, 64, 30)
                sE_Adr2 = Mid(sImportLineBuffer, 94, 30)
                sE_Adr3 = Mid(sImportLineBuffer, 124, 29)
                ' Only the zip code is trimmed; the other name and address fields keep their
                ' padding.
                sE_Zip = Trim(Mid(sImportLineBuffer, 153, 5))
                sE_City = Mid(sImportLineBuffer, 158, 24)
                sE_OrgNo = Mid(sImportLineBuffer, 182, 14)

                ' Only P2000_NY reads the suffix and notification type, and only P2000_NY applies
                ' the character substitution below.
                If oCargo.Special = "P2000_NY" Then
                    sE_AccountSuffix = Mid(sImportLineBuffer, 196, 5)
                    sNOTI_NotificationType = Mid(sImportLineBuffer, 201, 1)

                    ' The same two substitution chains are applied to the name, the three address
                    ' lines and the city. Any change to one chain must be copied to all five
                    ' fields.
                    sTmp = sE_Name
                    sTmp = Replace(Replace(Replace(Replace(Replace(sTmp, "‘", "æ"), "›", "ø"), "†", "å"), ChrW(157), "Ø"), ChrW(143), "Å")
                    sTmp = Replace(Replace(Replace(Replace(Replace(Replace(Replace(sTmp, "„", "ä"), "Ž", "Ä"), "™", "Ö"), Chr(148), "ö"), Chr(144), "É"), Chr(130), "é"), Chr(152), "")
                    sE_Name = sTmp

                    sTmp = sE_Adr1
                    sTmp = Replace(Replace(Replace(Replace(Replace(sTmp, "‘", "æ"), "›", "ø"), "†", "å"), ChrW(157), "Ø"), ChrW(143), "Å")
                    sTmp = Replace(Replace(Replace(Replace(Replace(Replace(Replace(sTmp, "„", "ä"), "Ž", "Ä"), "™", "Ö"), Chr(148), "ö"), Chr(144), "É"), Chr(130), "é"), Chr(152), "")
                    sE_Adr1 = sTmp

                    sTmp = sE_Adr2
                    sTmp = Replace(Replace(Replace(Replace(Replace(sTmp, "‘", "æ"), "›", "ø"), "†", "å"), ChrW(157), "Ø"), ChrW(143), "Å")
                    sTmp = Replace(Replace(Replace(Replace(Replace(Replace(Replace(sTmp, "„", "ä"), "Ž", "Ä"), "™", "Ö"), Chr(148), "ö"), Chr(144), "É"), Chr(130), "é"), Chr(152), "")
                    sE_Adr2 = sTmp

                    sTmp = sE_Adr3
                    sTmp = Replace(Replace(Replace(Replace(Replace(sTmp, "‘", "æ"), "›", "ø"), "†", "å"), ChrW(157), "Ø"), ChrW(143), "Å")
                    sTmp = Replace(Replace(Replace(Replace(Replace(Replace(Replace(sTmp, "„", "ä"), "Ž", "Ä"), "™", "Ö"), Chr(148), "ö"), Chr(144), "É"), Chr(130), "é"), Chr(152), "")
                    sE_Adr3 = sTmp

                    sTmp = sE_City
                    sTmp = Replace(Replace(Replace(Replace(Replace(sTmp, "‘", "æ"), "›", "ø"), "†", "å"), ChrW(157), "Ø"), ChrW(143), "Å")
                    sTmp = Replace(Replace(Replace(Replace(Replace(Replace(Replace(sTmp, "„", "ä"), "Ž", "Ä"), "™", "Ö"), Chr(148), "ö"), Chr(144), "É"), Chr(130), "é"), Chr(152), "")
                    sE_City = sTmp
                End If

            ElseIf Mid(sImportLineBuffer, 3, 4) = "LE01" Or Mid(sImportLineBuffer, 3, 4) = "LE04" Then
                sPayType = "SU"
                If oCargo.Special = "P2000" Or oCargo.Special = "P2000_NY" Then
                    sE_Account = Mid(sImportLineBuffer, 7, 11)
                Else
                    sE_Account = Mid(sImportLineBuffer, 204, 20)
                End If
                sI_Client = Mid(sImportLineBuffer, 29, 2)
                dDate_Payment = vb_Utils.StringToDate("20" & Mid(sImportLineBuffer, 39, 2) & Mid(sImportLineBuffer, 36, 2) & Mid(sImportLineBuffer, 33, 2))
                dERA_Date = vb_Utils.StringToDate("20" & Mid(sImportLineBuffer, 47, 2) & Mid(sImportLineBuffer, 44, 2) & Mid(sImportLineBuffer, 41, 2))
                ' The invoice number is 10 characters here, compared with 25 in the other layout.
                oInvoice.InvoiceNo = Mid(sImportLineBuffer, 49, 10)
                ' P2000_NY scales the amount by 100. For example, "00000000125" gives 12500, while
                ' other profiles give 125.
                If oCargo.Special = "P2000_NY" Then
                    nMON_InvoiceAmount = Val(vb_Utils.RemoveLeadingCharacters(Mid(sImportLineBuffer, 67, 11), "0")) * 100
                Else
                    nMON_InvoiceAmount = Val(vb_Utils.RemoveLeadingCharacters(Mid(sImportLineBuffer, 67, 11), "0"))
                End If
                ' For P2000 profiles, type LE04 is stored negative: 12500 becomes -12500. Under
                ' other profiles LE04 stays positive.
                If Mid(sImportLineBuffer, 3, 4) = "LE04" And (oCargo.Special = "P2000" Or oCargo.Special = "P2000_NY") Then
                    nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                End If
                nMON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                ' When characters 96 to 98 are "KID", the text after them becomes the invoice's
                ' Unique_Id and the end-to-end reference is cleared. Otherwise characters 96 to
                ' 145 become the end-to-end reference.
                If Mid(sImportLineBuffer, 96, 3) = "KID" Then
                    sREF_EndToEnd = ""
                    oInvoice.Unique_Id = Trim(Mid(sImportLineBuffer, 99, 47))
                Else
                    sREF_EndToEnd = Trim(Mid(sImportLineBuffer, 96, 50))
                End If
                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 146, 3)
                If sMON_InvoiceCurrency = "" Then
                    sMON_InvoiceCurrency = "NOK"
                End If
                ' For P2000 profiles, client "47" forces the currency to SEK whatever the record
                ' contains.
                If sI_Client = "47" And (oCargo.Special = "P2000" Or oCargo.Special = "P2000_NY") Then
                    sMON_InvoiceCurrency = "SEK"
                End If
                ' Repeats the KID test so that the Unique_Id taken at character 99 is not
                ' overwritten by the one at character 149.
                If Mid(sImportLineBuffer, 96, 3) <> "KID" Then
                    oInvoice.Unique_Id = Trim(Mid(sImportLineBuffer, 149, 25))
                End If

            ElseIf Mid(sImportLineBuffer, 3, 4) = "LE02" Or Mid(sImportLineBuffer, 3, 4) = "LE03" Then
                sPayType = "GL"
                ' Only P2000 profiles read the client code, and they read the invoice number at 86
                ' instead of 49. Other profiles keep whatever sI_Client already holds, and that
                ' value becomes the account prefix below when no prefix is given.
                If oCargo.Special = "P2000" Or oCargo.Special = "P2000_NY" Then
                    sI_Client = Mid(sImportLineBuffer, 29, 2)
                    oInvoice.InvoiceNo = Mid(sImportLineBuffer, 86, 10)
                Else
                    oInvoice.InvoiceNo = Mid(sImportLineBuffer, 49, 10)
                End If
                sE_Account = Mid(sImportLineBuffer, 59, 8)
                If oCargo.Special = "P2000_NY" Then
                    nMON_InvoiceAmount = Val(vb_Utils.RemoveLeadingCharacters(Mid(sImportLineBuffer, 67, 11), "0")) * 100
                Else
                    nMON_InvoiceAmount = Val(vb_Utils.RemoveLeadingCharacters(Mid(sImportLineBuffer, 67, 11), "0"))
                End If
                If Mid(sImportLineBuffer, 3, 4) = "LE03" And (oCargo.Special = "P2000" Or oCargo.Special = "P2000_NY") Then
                    nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                End If
                nMON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                sE_AccountPrefix = Mid(sImportLineBuffer, 78, 8)
                sREF_EndToEnd = Trim(Mid(sImportLineBuffer, 96, 50))
                oInvoice.Unique_Id = Trim(Mid(sImportLineBuffer, 149, 25))

                If Len(Trim(sE_Account)) = 8 Then
                    ' A zero subaccount is dropped: "12345000" becomes "12345", while "12345678"
                    ' becomes "12345+678".
                    If Mid(sE_Account, 6, 3) = "000" Then
                        sE_Account = Left(sE_Account, 5)
                    Else
                        sE_Account = Left(sE_Account, 5) & "+" & Mid(sE_Account, 6, 3)
                    End If
                End If
                If vb_Utils.EmptyString(sE_AccountPrefix) Then
                    sE_Account = sI_Client & "+" & sE_Account
                Else
                    sE_Account = sE_AccountPrefix & "+" & sE_Account
                End If
                ' sREF_Own is not read from the record in this function, so this fallback depends
                ' on the value the field already holds.
                If vb_Utils.EmptyString(sREF_Own) Then
                    sREF_Own = oInvoice.InvoiceNo
                End If
                sREF_EndToEnd = Left(sREF_EndToEnd, 30)

            Else
                Throw New Exception("Function: ReadValrobexJDE_FileNet_Payment" & vbCrLf & "Feil recordtype" & vbCrLf & sImportLineBuffer)
            End If

            bReadLine = True
            bCheckAccount = True

            If bCheckAccount Then
                sI_Account = "1"
                If bProfileInUse Then
                    ' The result is stored in iFilenameOut_ID only when a profile is in use.
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bReadLine Then
                ' P2000 profiles read the next line with the generic reader; other profiles use
                ' the layout-specific reader. The line that is read is returned to the caller.
                If oCargo.Special = "P2000" Or oCargo.Special = "P2000_NY" Then
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                Else
                    sImportLineBuffer = ReadRecords.Read_ValrobexJDE_FileNet_Record(oFile)
                End If
            End If

            Exit Do
        Loop

        Return sImportLineBuffer
    End Function

End Class
