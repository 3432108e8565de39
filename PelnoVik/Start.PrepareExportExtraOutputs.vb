Option Strict Off
Option Explicit On

Imports System.Xml.XPath


Imports Vs = Microsoft.VisualBasic.Strings
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module Start

#Region "Export / prepareexport, set special fields / format. Run before other export				" '*** BEGIN PrepareExportQuaneRia ***
    ''' <summary>
    ''' Builds one export entry for each account of each client under the file setup named in field
    ''' 0 of each entry, but only for accounts that turn up as I_Account on a payment. Fields are in
    ''' dimension 1 and entries in dimension 2, because ReDim Preserve can only grow the last
    ''' dimension.
    ''' </summary>
    Function PrepareExportQuaneRia(ByRef oProfile As valdeNia.Profile, ByRef oBabelFiles As valdeNia.BabelFiles, ByRef aFromPrepareExport(,) As String) As String(,)
        Dim aTmpArray(,) As String
        Dim iArrayNumber As Short
        Dim iCounter As Short = -1
        Dim iClientCounter As Short
        Dim oFilesetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim oAccount As valdeNia.Account
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim sAccount As String
        Dim bAccountAdded As Boolean

        Dim iNewArrayNumber As Short
        Dim sLeftFilename As String
        Dim sRightFileName As String
        Dim sConvertedAccount As String
        Dim sClientNo As String

        If Not vb_Utils.Array_IsEmpty(aFromPrepareExport) Then
            iNewArrayNumber = UBound(aFromPrepareExport, 1)

            For iArrayNumber = 0 To UBound(aFromPrepareExport, 2)

                ' The file name in field 3 is split at its last dot, so "Out.txt" gives "Out" and
                ' ".txt". A name with no dot makes the length -1, and Left raises an error.
                sLeftFilename = Left(aFromPrepareExport(3, iArrayNumber), InStrRev(aFromPrepareExport(3, iArrayNumber), ".", -1, CompareMethod.Text) - 1)
                ' The right part keeps the dot, so the account can go between the two parts with
                ' no dot added.
                sRightFileName = Right(aFromPrepareExport(3, iArrayNumber), Len(aFromPrepareExport(3, iArrayNumber)) - InStrRev(aFromPrepareExport(3, iArrayNumber), ".", -1, CompareMethod.Text) + 1)

                For Each oFilesetup In oProfile.FileSetups
                    ' Find the actual Filesetup
                    'UPGRADE_WARNING: Couldn't resolve default property of object aFromPrepareExport(0, iArrayNumber). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If oFilesetup.FileSetup_ID = Trim(aFromPrepareExport(0, iArrayNumber)) Then

                        For Each oClient In oFilesetup.Clients

                            sClientNo = "" ' set for each client, 
                            For Each oAccount In oClient.Accounts

                                ' A converted account takes priority over the raw account. The
                                ' chosen value is used both for the payment match and for the file
                                ' name.
                                If vb_Utils.EmptyString(oAccount.ConvertedAccount) Then
                                    sAccount = oAccount.Account.Trim
                                Else
                                    sAccount = oAccount.ConvertedAccount.Trim
                                End If
                                sConvertedAccount = sAccount
                                bAccountAdded = False
                                sClientNo = Trim(oClient.ClientNo)

                                'Check if there are any payments for the account
                                For Each oBabelFile In oBabelFiles
                                    For Each oBatch In oBabelFile.Batches
                                        For Each oPayment In oBatch.Payments
                                            ' sAccount is trimmed but I_Account is compared as it
                                            ' stands, and the match is exact and case-sensitive.
                                            If sAccount = oPayment.I_Account Then
                                                bAccountAdded = True
                                            End If
                                            Exit For
                                        Next oPayment
                                        If bAccountAdded Then
                                            Exit For
                                        End If
                                    Next oBatch
                                    If bAccountAdded Then
                                        Exit For
                                    End If
                                Next oBabelFile

                                ' An account with no matching payment gets no entry and no file.
                                ' The same account under two clients gives two entries.
                                If bAccountAdded Then
                                    iCounter = iCounter + 1
                                    ' New entries have as many fields as the input. iCounter runs
                                    ' across all input entries, so accounts from later entries
                                    ' follow on after earlier ones.
                                    ReDim Preserve aTmpArray(iNewArrayNumber, iCounter)
                                    For iClientCounter = 0 To iNewArrayNumber
                                        ' Field 2 is set to "True", field 3 to the file name with
                                        ' the account added, field 4 to the account and field 9 to
                                        ' the client number. Every other field is copied from the
                                        ' source entry. Example: "Out.txt" with account 12345
                                        ' gives "Out_12345.txt".
                                        If iClientCounter > 1 And iClientCounter < 5 Then
                                            If iClientCounter = 2 Then
                                                'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(iClientCounter, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                                aTmpArray(iClientCounter, iCounter) = "True" 'This is the active field
                                            ElseIf iClientCounter = 3 Then
                                                'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(iClientCounter, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                                aTmpArray(iClientCounter, iCounter) = sLeftFilename & "_" & sConvertedAccount & sRightFileName
                                            Else
                                                'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(iClientCounter, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                                aTmpArray(iClientCounter, iCounter) = sAccount
                                            End If
                                        ElseIf iClientCounter = 9 Then ' Clientno
                                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(iClientCounter, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                            aTmpArray(iClientCounter, iCounter) = sClientNo
                                        Else
                                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(iClientCounter, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                            aTmpArray(iClientCounter, iCounter) = aFromPrepareExport(iClientCounter, iArrayNumber)
                                        End If
                                    Next iClientCounter
                                End If
                            Next oAccount
                        Next oClient
                    End If
                Next oFilesetup

            Next iArrayNumber
        Else
            ' Empty input is passed back as a copy, unchanged.
            aTmpArray = CType(VB6.CopyArray(aFromPrepareExport), String(,))
        End If

        ' When there is input, the result holds only the new per-account entries. The source
        ' entries are not part of it.
        PrepareExportQuaneRia = CType(VB6.CopyArray(aTmpArray), String(,))

    End Function
    ''' <summary>
    ''' Keeps every entry and adds one copy of the first entry whose format code is 1086. The copy
    ''' has format Standard_Domestic_NACIB4 and "KID" in its file name.
    ''' </summary>
    Function PrepareExportTALROVO(ByRef oProfile As valdeNia.Profile, ByRef oBabelFiles As valdeNia.BabelFiles, ByRef aFromPrepareExport(,) As String) As String(,)
        Dim aTmpArray(,) As String
        Dim iArrayNumber As Short
        Dim i As Short
        Dim iCounter As Short = -1
        Dim iNewArrayNumber As Short
        Dim sTmp As String

        ' The copy means the source entries stay in place and the new entry goes after them.
        aTmpArray = CType(VB6.CopyArray(aFromPrepareExport), String(,))

        If Not vb_Utils.Array_IsEmpty(aFromPrepareExport) Then
            iNewArrayNumber = UBound(aFromPrepareExport, 1)

            For iArrayNumber = 0 To UBound(aFromPrepareExport, 2)
                'UPGRADE_WARNING: Couldn't resolve default property of object aFromPrepareExport(1, iArrayNumber). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Val(aFromPrepareExport(1, iArrayNumber)) = 1086 Then 'Innbetalingstaksten 
                    ' This can always use the slot just past the input, because the Exit For below
                    ' allows at most one added entry.
                    iCounter = UBound(aFromPrepareExport, 2) + 1
                    ReDim Preserve aTmpArray(iNewArrayNumber, iCounter)
                    For i = 0 To iNewArrayNumber
                        If i = 1 Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = Str(valdeNia.BabelFiles.FileType.Standard_Domestic_NACIB4) 'Vid 903
                        ElseIf i = 3 Then
                            ' "KID" goes in front of the last four characters, so "OCR.txt"
                            ' becomes "OCRKID.txt". The name must be at least four characters
                            ' long, or Left gets a negative length.
                            sTmp = aFromPrepareExport(i, iArrayNumber)
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = VB.left(sTmp, Len(sTmp) - 4) & "KID" & VB.Right(sTmp, 4)
                        Else
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = aFromPrepareExport(i, iArrayNumber)
                        End If
                    Next
                    ' Only the first entry with code 1086 gets a copy, even if more follow.
                    Exit For
                End If
            Next
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        PrepareExportTALROVO = aTmpArray

    End Function
    ''' <summary>
    ''' Keeps every entry and adds one copy of the first entry with format code 95. The copy has
    ''' format Camt054WPG and "BG" in place of "CAMT054D" in its file name.
    ''' </summary>
    Function PrepareExportDranonexCamt054D(ByRef oProfile As valdeNia.Profile, ByRef oBabelFiles As valdeNia.BabelFiles, ByRef aFromPrepareExport(,) As String) As String(,)
        Dim aTmpArray(,) As String
        Dim iArrayNumber As Short
        Dim i As Short
        Dim iCounter As Short = -1
        Dim iNewArrayNumber As Short
        Dim sTmp As String

        aTmpArray = CType(VB6.CopyArray(aFromPrepareExport), String(,))

        If Not vb_Utils.Array_IsEmpty(aFromPrepareExport) Then
            iNewArrayNumber = UBound(aFromPrepareExport, 1)

            For iArrayNumber = 0 To UBound(aFromPrepareExport, 2)
                'UPGRADE_WARNING: Couldn't resolve default property of object aFromPrepareExport(1, iArrayNumber). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Val(aFromPrepareExport(1, iArrayNumber)) = 95 Then ' CAMT054D
                    iCounter = UBound(aFromPrepareExport, 2) + 1
                    ReDim Preserve aTmpArray(iNewArrayNumber, iCounter)
                    For i = 0 To iNewArrayNumber
                        If i = 1 Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = Str(valdeNia.BabelFiles.FileType.Camt054WPG) 'Vid 10
                        ElseIf i = 3 Then
                            ' The whole name is put in upper case before the replace, so
                            ' "out_camt054d.xml" becomes "OUT_BG.XML". If the name has no
                            ' CAMT054D, the copy keeps the source name in upper case.
                            sTmp = aFromPrepareExport(i, iArrayNumber)
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = Replace(sTmp.ToUpper, "CAMT054D", "BG")
                        Else
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = aFromPrepareExport(i, iArrayNumber)
                        End If
                    Next
                    ' Only the first matching entry gets a copy.
                    Exit For
                End If
            Next
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        PrepareExportDranonexCamt054D = aTmpArray

    End Function
    ''' <summary>
    ''' Keeps every entry and adds one copy of the first entry with format code 501. The copy has
    ''' format BGMax and "BGI" in place of "CREMUL" in its file name.
    ''' </summary>
    Function PrepareExportDranonexCamt054C(ByRef oProfile As valdeNia.Profile, ByRef oBabelFiles As valdeNia.BabelFiles, ByRef aFromPrepareExport(,) As String) As String(,)
        Dim aTmpArray(,) As String
        Dim iArrayNumber As Short
        Dim i As Short
        Dim iCounter As Short = -1
        Dim iNewArrayNumber As Short
        Dim sTmp As String

        aTmpArray = CType(VB6.CopyArray(aFromPrepareExport), String(,))

        If Not vb_Utils.Array_IsEmpty(aFromPrepareExport) Then
            iNewArrayNumber = UBound(aFromPrepareExport, 1)

            For iArrayNumber = 0 To UBound(aFromPrepareExport, 2)
                'UPGRADE_WARNING: Couldn't resolve default property of object aFromPrepareExport(1, iArrayNumber). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Val(aFromPrepareExport(1, iArrayNumber)) = 501 Then 'CREMUL
                    iCounter = UBound(aFromPrepareExport, 2) + 1
                    ReDim Preserve aTmpArray(iNewArrayNumber, iCounter)
                    For i = 0 To iNewArrayNumber
                        If i = 1 Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = Str(valdeNia.BabelFiles.FileType.BGMax) 'Vid 74
                        ElseIf i = 3 Then
                            ' There is no change of case here, so Replace only finds "CREMUL" in
                            ' upper case. A name without it is copied unchanged.
                            sTmp = aFromPrepareExport(i, iArrayNumber)
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = Replace(sTmp, "CREMUL", "BGI")
                        Else
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = aFromPrepareExport(i, iArrayNumber)
                        End If
                    Next
                    Exit For
                End If
            Next
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        PrepareExportDranonexCamt054C = aTmpArray
    End Function
    ''' <summary>
    ''' Keeps every entry and adds one copy of the first entry with format code 1086. The copy has
    ''' format Standard_Domestic_NACIB4 and "KID" before the last four characters of its file name,
    ''' so "OCR.txt" becomes "OCRKID.txt".
    ''' </summary>
    Function PrepareExportGartatroFX(ByRef oProfile As valdeNia.Profile, ByRef oBabelFiles As valdeNia.BabelFiles, ByRef aFromPrepareExport(,) As String) As String(,)
        Dim aTmpArray(,) As String
        Dim iArrayNumber As Short
        Dim i As Short
        Dim iCounter As Short = -1
        Dim iNewArrayNumber As Short
        Dim sTmp As String
        Dim bSetNOand43DaysTo75 As Boolean = False
        Dim bSetRepaymentAndInvoiceFee50 As Boolean = False

        aTmpArray = CType(VB6.CopyArray(aFromPrepareExport), String(,))

        If Not vb_Utils.Array_IsEmpty(aFromPrepareExport) Then
            iNewArrayNumber = UBound(aFromPrepareExport, 1)

            For iArrayNumber = 0 To UBound(aFromPrepareExport, 2)
                'UPGRADE_WARNING: Couldn't resolve default property of object aFromPrepareExport(1, iArrayNumber). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Val(aFromPrepareExport(1, iArrayNumber)) = 1086 Then 'Innbetalingstaksten 
                    iCounter = UBound(aFromPrepareExport, 2) + 1
                    ReDim Preserve aTmpArray(iNewArrayNumber, iCounter)
                    For i = 0 To iNewArrayNumber
                        If i = 1 Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = Str(valdeNia.BabelFiles.FileType.Standard_Domestic_NACIB4) 'Vid 903
                        ElseIf i = 3 Then
                            ' The name must be at least four characters long, or Left gets a
                            ' negative length.
                            sTmp = aFromPrepareExport(i, iArrayNumber)
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = VB.left(sTmp, Len(sTmp) - 4) & "KID" & VB.Right(sTmp, 4)
                        Else
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = aFromPrepareExport(i, iArrayNumber)
                        End If
                    Next
                    Exit For
                End If
            Next
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        PrepareExportGartatroFX = aTmpArray

    End Function
    ''' <summary>
    ''' For the first entry with format code 501, adds a copy with format Reskontro_Tall_ZENMETRO_BI.
    ''' Both the source and the copy are set active, the source is marked "NEW" and the copy "OLD".
    ''' </summary>
    Function PrepareExportNorviraBI(ByRef oProfile As valdeNia.Profile, ByRef oBabelFiles As valdeNia.BabelFiles, ByRef aFromPrepareExport(,) As String) As String(,)
        Dim aTmpArray(,) As String
        Dim iArrayNumber As Short
        Dim i As Short
        Dim iCounter As Short = -1
        Dim oFileSetup As valdeNia.FileSetup
        Dim iNewArrayNumber As Short

        aTmpArray = CType(VB6.CopyArray(aFromPrepareExport), String(,))

        If Not vb_Utils.Array_IsEmpty(aFromPrepareExport) Then
            iNewArrayNumber = UBound(aFromPrepareExport, 1)

            For iArrayNumber = 0 To UBound(aFromPrepareExport, 2)
                'UPGRADE_WARNING: Couldn't resolve default property of object aFromPrepareExport(1, iArrayNumber). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Val(aFromPrepareExport(1, iArrayNumber)) = 501 Then 'Cremul
                    iCounter = UBound(aFromPrepareExport, 2) + 1
                    ReDim Preserve aTmpArray(iNewArrayNumber, iCounter)
                    For i = 0 To iNewArrayNumber
                        If i = 0 Then
                            ' Field 0 must be numeric, because CDbl turns it into the FileSetups
                            ' key. This runs when i is 0, so oFileSetup is already set when field
                            ' 3 reads it.
                            oFileSetup = oBabelFiles.VB_Profile.FileSetups(CDbl(aFromPrepareExport(i, iArrayNumber)))
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = aFromPrepareExport(i, iArrayNumber)
                        ElseIf i = 1 Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = Str(valdeNia.BabelFiles.FileType.Reskontro_Tall_ZENMETRO_BI)
                        ElseIf i = 2 Then
                            'Export both to new and old
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iArrayNumber). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iArrayNumber) = "True"
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = "True" 'We will eksport both to new and old.
                        ElseIf i = 3 Then 'Filenameout
                            ' The copy's file name comes from FileNameOut2 of that file setup, not
                            ' from the source entry's file name.
                            aTmpArray(i, iCounter) = vb_Utils.ReplaceDateTimeStamp(oFileSetup.FileNameOut2)
                        ElseIf i = 9 Then 'PayType
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iArrayNumber). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iArrayNumber) = "NEW" 'And this to new format
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = "OLD" 'We will eksport both to new and old.
                        ElseIf i = 18 Then 'Convert account
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = aFromPrepareExport(i, iArrayNumber)
                            ' The copy must take the source's field 18 first, because this line
                            ' overwrites the source value right after.
                            aTmpArray(18, iArrayNumber) = "47010"
                        Else
                            'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray(i, iCounter). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            aTmpArray(i, iCounter) = aFromPrepareExport(i, iArrayNumber)
                        End If
                    Next
                    Exit For
                End If
            Next
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object aTmpArray. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        PrepareExportNorviraBI = aTmpArray

    End Function
    ''' <summary>
    ''' For entries with format code 12, adds one entry for each client of the file setup named in
    ''' field 0 of the first entry. Each client entry gets its client number in the file name and in
    ''' field 9.
    ''' </summary>
    Function PrepareExportTorsatia(oProfile As valdeNia.Profile, oBabelFiles As valdeNia.BabelFiles, ByVal aFromPrepareExport(,) As String) As String(,)
        Dim aTmpArray(,) As String
        Dim iArrayNumber As Integer
        Dim i As Integer
        Dim iMyCounter As Integer
        Dim iConnected As Integer = -1
        Dim sFilenameOut3 As String
        Dim oFileSetup As valdeNia.FileSetup
        Dim oCl As valdeNia.Client
        Dim aBankList() As String
        Dim iBankCounter As Integer = -1
        Dim sCustomvalue As String
        Dim bFoundAtLeastOneBankAccount As Boolean = False
        Dim q As Integer

        bFoundAtLeastOneBankAccount = False
        iConnected = -1
        ' Kundefelt 
        aTmpArray = aFromPrepareExport
        ' aTmpArray and aFromPrepareExport are the same array until the first ReDim Preserve,
        ' which makes a new one.
        If Not vb_Utils.Array_IsEmpty(aFromPrepareExport) Then
            iArrayNumber = UBound(aFromPrepareExport)
            i = UBound(aFromPrepareExport, 2)

            For iMyCounter = 0 To i
                If Val(aFromPrepareExport(1, iMyCounter)) = 12 Then ' Kundefelt 
                    'For each period add the bankaccounts
                    ' Find the actual Filesetup
                    If iBankCounter = -1 Then
                        For Each oFileSetup In oProfile.FileSetups
                            ' Field 0 of the first entry, not of the current one, chooses the file
                            ' setup. The client list is built once, on the first match.
                            If oFileSetup.FileSetup_ID = Trim(aFromPrepareExport(0, 0)) Then
                                ' We must add one line for each unique clientno
                                ' All lines in aTmpArray will be exported from Export.VB
                                For Each oCl In oFileSetup.Clients
                                    ' One slot for each client, duplicates included. iBankCounter
                                    ' ends as the last index, so 2 clients give 1.
                                    iBankCounter = iBankCounter + 1
                                    ReDim Preserve aBankList(iBankCounter)
                                    aBankList(iBankCounter) = oCl.ClientNo.Trim
                                    bFoundAtLeastOneBankAccount = True
                                Next oCl
                                Exit For
                            End If
                        Next oFileSetup
                    End If

                    If iConnected = -1 Then
                        ' This is sized for the input plus one column per client. With 3 entries
                        ' (UBound 2) and 2 clients (iBankCounter 1) it gives 4, that is 5 columns.
                        iConnected = UBound(aFromPrepareExport, 2) + iBankCounter + 1 ' siste linje med data
                    Else
                    End If

                    ' The size is the same on every match, so Preserve keeps what earlier passes
                    ' wrote.
                    ReDim Preserve aTmpArray(iArrayNumber, iConnected)

                    For q = 0 To iArrayNumber
                        ' Each matched entry is copied iBankCounter + 1 columns to the right. With
                        ' 2 clients, entry 0 lands in column 2, which leaves columns 0 and 1 for
                        ' the client entries.
                        aTmpArray(q, iBankCounter + iMyCounter + 1) = aFromPrepareExport(q, iMyCounter)
                        If q = 0 Then 'Index pï¿½ bank
                            ' No action
                        ElseIf q = 1 Then
                            aTmpArray(q, iMyCounter) = Str(valdeNia.BabelFiles.FileType.Danske_Girobetalinger_PRO_02)
                        ElseIf q = 2 Then 'Format
                            aTmpArray(q, iMyCounter) = "True"
                        ElseIf q = 3 Then 'Filenameout
                            aTmpArray(q, iMyCounter) = vb_Utils.ReplaceDateTimeStamp(Trim(oProfile.Custom1Value))
                        End If
                    Next q
                End If

            Next iMyCounter
            If bFoundAtLeastOneBankAccount Then
                ' This is worked out once, outside the loop, so every client entry starts from the
                ' same string.
                sCustomvalue = vb_Utils.ReplaceDateTimeStamp(Trim(oProfile.Custom1Value))
                For iMyCounter = 0 To iBankCounter

                    For q = 0 To iArrayNumber
                        ' Each client entry starts as a copy of the last column and is then given
                        ' its own format, active flag, file name and client number.
                        aTmpArray(q, iMyCounter) = aTmpArray(q, iConnected)
                        If q = 0 Then 'Index pï¿½ bank

                        ElseIf q = 1 Then
                            aTmpArray(q, iMyCounter) = Str(valdeNia.BabelFiles.FileType.Danske_Girobetalinger_PRO_02)
                        ElseIf q = 2 Then 'Format
                            aTmpArray(q, iMyCounter) = "True"
                        ElseIf q = 3 Then 'Filenameout
                            sFilenameOut3 = sCustomvalue
                            ' "§§§§" in the name is replaced by the client number, so
                            ' "Out_§§§§.txt" for client 77 gives "Out_77.txt". A name without
                            ' "§§§§" gives the same name for every client.
                            sFilenameOut3 = sCustomvalue.Replace("§§§§", aBankList(iMyCounter))
                            aTmpArray(q, iMyCounter) = sFilenameOut3
                        ElseIf q = 9 Then 'Clientno - clientno
                            aTmpArray(q, iMyCounter) = aBankList(iMyCounter)
                        End If
                    Next q
                Next iMyCounter
            End If


        End If

        PrepareExportTorsatia = aTmpArray

    End Function
    ''' <summary>
    ''' For each entry with format code 12, adds a copy at the end. The source entry then gets
    ''' format Danske_Girobetalinger_PRO_02, is set active and gets the date-stamped Custom1Value as
    ''' its file name.
    ''' </summary>
    Function SLETTPrepareExportTorsatia(oProfile As valdeNia.Profile, oBabelFiles As valdeNia.BabelFiles, ByVal aFromPrepareExport(,) As String) As String(,)
        Dim aTmpArray(,) As String
        Dim iArrayNumber As Integer
        Dim i As Integer
        Dim iConnected As Integer = -1
        Dim sCustomvalue As String
        Dim oFileSetup As valdeNia.FileSetup
        Dim iMyCounter As Integer
        Dim q As Integer

        ' Kundefelt 
        aTmpArray = aFromPrepareExport
        If Not vb_Utils.Array_IsEmpty(aFromPrepareExport) Then
            iArrayNumber = UBound(aFromPrepareExport)
            i = UBound(aFromPrepareExport, 2)

            For iMyCounter = 0 To i
                If Val(aFromPrepareExport(1, iMyCounter)) = 12 Then ' Kundefelt 
                    If iConnected = -1 Then
                        ' The first match goes just past the input, and each later match goes one
                        ' further.
                        iConnected = UBound(aFromPrepareExport, 2) + 1 ' siste linje med data
                    Else
                        iConnected = iConnected + 1
                    End If

                    ReDim Preserve aTmpArray(iArrayNumber, iConnected)

                    For q = 0 To iArrayNumber
                        ' The copy is read from aFromPrepareExport. After the ReDim that array is
                        ' separate, so it still holds the unchanged source values.
                        aTmpArray(q, iConnected) = aFromPrepareExport(q, iMyCounter)
                        If q = 0 Then 'Index pï¿½ bank
                            ' No action
                        ElseIf q = 1 Then
                            aTmpArray(q, iMyCounter) = Str(valdeNia.BabelFiles.FileType.Danske_Girobetalinger_PRO_02)
                        ElseIf q = 2 Then 'Format
                            aTmpArray(q, iMyCounter) = "True"
                        ElseIf q = 3 Then 'Filenameout
                            aTmpArray(q, iMyCounter) = vb_Utils.ReplaceDateTimeStamp(Trim(oProfile.Custom1Value))
                        End If
                    Next q
                End If

            Next iMyCounter
        End If

        SLETTPrepareExportTorsatia = aTmpArray

    End Function
    ''' <summary>
    ''' For each entry with format code 12, adds an unchanged copy at the end. The source entry then
    ''' gets format Danske_Girobetalinger_PRO_02, is set active and gets a "Posting_" file name
    ''' built from FileNameOut3.
    ''' </summary>
    Function PrepareExportNORLALIX(oProfile As valdeNia.Profile, oBabelFiles As valdeNia.BabelFiles, ByVal aFromPrepareExport(,) As String) As String(,)
        Dim aTmpArray(,) As String
        Dim iArrayNumber As Integer
        Dim i As Integer
        Dim iConnected As Integer = -1
        Dim sTmp As String
        Dim sCustomvalue As String = ""
        Dim oFileSetup As valdeNia.FileSetup
        Dim nPointPosition As Integer
        Dim iMyCounter As Integer
        Dim q As Integer

        ' Kundefelt 
        aTmpArray = aFromPrepareExport
        If Not vb_Utils.Array_IsEmpty(aFromPrepareExport) Then
            iArrayNumber = UBound(aFromPrepareExport)
            i = UBound(aFromPrepareExport, 2)

            For iMyCounter = 0 To i
                If Val(aFromPrepareExport(1, iMyCounter)) = 12 Then ' Kundefelt 
                    If iConnected = -1 Then
                        iConnected = UBound(aFromPrepareExport, 2) + 1 ' siste linje med data
                    Else
                        iConnected = iConnected + 1
                    End If

                    ' After this ReDim, aTmpArray is a new array. Reading from aFromPrepareExport
                    ' then gives the source values even after this loop rewrites them in
                    ' aTmpArray.
                    ReDim Preserve aTmpArray(iArrayNumber, iConnected)

                    For q = 0 To iArrayNumber
                        ' The copy is filled from the source field by field, before the source
                        ' field is changed for the same q.
                        aTmpArray(q, iConnected) = aFromPrepareExport(q, iMyCounter)
                        If q = 0 Then 'Index pï¿½ bank
                            ' No action
                        ElseIf q = 1 Then
                            aTmpArray(q, iMyCounter) = Str(valdeNia.BabelFiles.FileType.Danske_Girobetalinger_PRO_02)
                        ElseIf q = 2 Then 'Format
                            aTmpArray(q, iMyCounter) = "True"
                        ElseIf q = 3 Then 'Filenameout
                            ' Field 0 of the first entry, not of the current one, chooses the file
                            ' setup. It must be numeric for CDbl.
                            oFileSetup = oBabelFiles.VB_Profile.FileSetups(CDbl(aFromPrepareExport(0, 0)))
                            sCustomvalue = oFileSetup.FileNameOut3.Trim
                            ' FileNameOut3 must hold a "%". Without one, IndexOf gives -1 and
                            ' Substring(0, -1) raises an error.
                            nPointPosition = sCustomvalue.ToUpper.IndexOf("%")
                            ' "Posting_" goes in front of the first "%", so "Out_%1.txt" becomes
                            ' "Out_Posting_%1.txt". The date-time stamp is replaced after that.
                            sCustomvalue = sCustomvalue.Substring(0, nPointPosition) + "Posting_" + sCustomvalue.Substring(nPointPosition)
                            sCustomvalue = vb_Utils.ReplaceDateTimeStamp(sCustomvalue)
                            aTmpArray(q, iMyCounter) = sCustomvalue
                        End If
                    Next q
                End If

            Next iMyCounter
        End If

        PrepareExportNORLALIX = aTmpArray

    End Function


#End Region
End Module
