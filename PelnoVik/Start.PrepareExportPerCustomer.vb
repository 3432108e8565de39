' These functions each take the export settings for one run and reshape them to fit a particular
' export, using the imported BabelFiles tree. The settings arrive as a two-dimensional string
' array: each column is one export, and each row is a field. Row 1 is the export format, row 2 the
' merge flag, row 3 the export filename, row 4 an account, row 9 the client number and row 19 a
' queue flag. Each function returns a reshaped array, usually by copying column 0 into new columns
' and then overriding a few rows. Some functions also write values back onto payments or files,
' such as VB_ClientNo, Exported, VoucherType or EDI_MessageNo, so later export steps can match
' payments to the column that will carry them.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.IO
Imports valdeNia
Partial Module Start

    ''' <summary>
    ''' Splits one export into one column per distinct I_Account and tags each payment with that
    ''' column's three-digit sequence number. Numbering continues above the highest numeric
    ''' extension already present in the export folder, so files from earlier runs are not reused.
    ''' </summary>
    Function PrepareExportALRETIXRetur(ByRef oProfile As Profile, ByRef oBabelFiles As BabelFiles, ByRef aFromPrepareExport(,) As String) As String(,)
        Dim bFound As Boolean
        Dim sClientArray() As String
        Dim sClientNo As String
        Dim iClient As Integer
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim iClientAccount As Integer
        Dim iClientBase As Integer
        Dim sOrgFilename As String
        Dim sDir As String
        Dim sDirFile As String
        Dim sExtension As String

        Dim i As Integer, y As Integer, x As Integer
        ' Have to adjust the filename for clientno:
        sOrgFilename = aFromPrepareExport(3, 0)
        ' Cuts the path at its last dot, and the remaining text is used as the prefix of the Dir
        ' pattern. Dir then lists the existing files whose names begin with it.
        sDir = Left$(sOrgFilename, InStrRev(sOrgFilename, ".", -1, vbBinaryCompare) - 1)
        ' loop through folder and find max sequenceno
        sDirFile = Dir(sDir & "*.*")
        i = 0
        iClientBase = 0
        Do While sDirFile <> vbNullString
            ' The extension is everything after the first dot of the found name, so "RET.007"
            ' gives "007", and Val turns that into 7.
            sExtension = Mid(sDirFile, InStr(sDirFile, ".", CompareMethod.Binary) + 1)
            If IsNumeric(sExtension) Then
                ' A non-numeric extension leaves i at its previous value, which has already been
                ' compared, so it cannot raise the maximum.
                i = Val(sExtension)
            End If
            If i > iClientBase Then
                iClientBase = i
            End If
            sDirFile = Dir()
        Loop
        ' Starts one above the highest number found. With files numbered 3 and 7 the base is 8,
        ' and with no numbered files it is 1.
        iClientBase = iClientBase + 1

        ' Traverse oBabelFiles, oBatches and oPayments, and
        '  for each new (cac IBAN number that appears, implise
        '  new SeqNoTotal and new name of Exportfile
        sClientNo = "xmxmxmxmxmxmxmxmxmxmxmxmxmx"
        For Each oFile In oBabelFiles
            For Each oBatch In oFile.Batches
                For Each oPayment In oBatch.Payments
                    ' The lookup runs only when the account differs from the previous payment's
                    ' account. Consecutive payments on the same account keep the iClientAccount
                    ' already computed.
                    If oPayment.I_Account <> sClientNo Then
                        sClientNo = oPayment.I_Account
                        bFound = False
                        If Not Array_IsEmpty(sClientArray) Then
                            For iClient = 0 To UBound(sClientArray)
                                If sClientArray(iClient) = oPayment.I_Account Then
                                    bFound = True
                                    ' When an account is seen again, iClientAccount is set to its
                                    ' array index plus iClientBase.
                                    iClientAccount = iClient + iClientBase
                                    Exit For
                                End If
                            Next iClient
                        End If
                        ' New accounts are appended in first-seen order. With base 8, payments on
                        ' accounts A, B, A get client numbers 008, 009, 008.
                        If Not bFound Then
                            If Array_IsEmpty(sClientArray) Then
                                ReDim sClientArray(0)
                                sClientArray(0) = oPayment.I_Account
                                iClientAccount = iClientBase
                            Else
                                ReDim Preserve sClientArray(UBound(sClientArray) + 1)
                                sClientArray(UBound(sClientArray)) = oPayment.I_Account
                                iClientAccount = UBound(sClientArray) + iClientBase
                            End If
                        End If
                    End If
                    ' Str puts a leading space before a positive number and Trim removes it,
                    ' before the value is padded with zeros to three characters.
                    oPayment.VB_ClientNo = PadLeft(Trim$(Str(iClientAccount)), 3, "0")
                Next oPayment
            Next oBatch
        Next oFile
        ' ReDim Preserve can change only the last dimension, so the field rows stay and the
        ' columns become one per distinct account. Because the parameter is ByRef, the caller's
        ' array variable is replaced as well.
        ReDim Preserve aFromPrepareExport(UBound(aFromPrepareExport, 1), UBound(sClientArray))
        If Not Array_IsEmpty(aFromPrepareExport) Then
            ' Column x gets sequence x + iClientBase, so column index and payment VB_ClientNo
            ' agree. Rows other than 3, 4 and 9 are copied from column 0, which is never altered
            ' in those rows, so every column shares those settings.
            For x = 0 To UBound(aFromPrepareExport, 2)
                For i = 0 To UBound(aFromPrepareExport, 1)
                    If i = 3 Then
                        'replace §§§ with nnn in the exportfilename
                        aFromPrepareExport(i, x) = Replace(sOrgFilename, "§§§", PadLeft(Trim$(Str(x + iClientBase)), 3, "0"))
                    ElseIf i = 4 Then
                        aFromPrepareExport(i, x) = sClientArray(x)
                    ElseIf i = 9 Then
                        ' Row 9 holds the column index plus iClientBase, e.g. "010" for
                        ' column 2 with iClientBase 8.
                        aFromPrepareExport(i, x) = PadLeft(Trim$(Str(x + iClientBase)), 3, "0")
                    Else
                        aFromPrepareExport(i, x) = aFromPrepareExport(i, 0)
                    End If
                Next i
            Next x
        End If

        PrepareExportALRETIXRetur = aFromPrepareExport


    End Function


    ''' <summary>
    ''' Rotates the first three columns so that input columns A, B, C come out as C, A, B. The input
    ''' needs at least three columns. Output columns from index 3 on are created but left unset, and
    ''' the profile and payments are not read.
    ''' </summary>
    Function PrepareExportFirst_Sec(ByVal oProfile As Object, ByVal oBabelFiles As BabelFiles, ByVal aFromPrepareExport(,) As String) As String(,)
        Dim aTempArray(,) As String
        Dim i As Integer, x As Integer
        Dim iFilesetup As Integer = -1
        Dim y As Integer
        Dim sCompany_ID As String
        Dim oFilesetup As FileSetup

        If Not Array_IsEmpty(aFromPrepareExport) Then
            y = UBound(aFromPrepareExport, 1)
            ' ReDim Preserve on a still-unallocated array simply allocates it with the input's
            ' shape.
            ReDim Preserve aTempArray(y, UBound(aFromPrepareExport, 2))
            'Swap fom and toaccount
            For i = 0 To y
                aTempArray(i, 0) = aFromPrepareExport(i, 2)
            Next
            For i = 0 To y
                aTempArray(i, 1) = aFromPrepareExport(i, 0)
            Next
            For i = 0 To y
                aTempArray(i, 2) = aFromPrepareExport(i, 1)
            Next
        Else
            aTempArray = aFromPrepareExport
        End If

        PrepareExportFirst_Sec = aTempArray

    End Function

    ''' <summary>
    ''' When the first batch marks the run as client "21", every export column is tripled into
    ''' versions for clients 21, 30 and 145. All three versions are flagged for merging and get
    ''' their own filename. Otherwise the array is returned unchanged.
    ''' </summary>
    Function PrepareExportGardavex_AF(ByVal oProfile As Object, ByVal oBabelFiles As BabelFiles, ByVal aFromPrepareExport(,) As String) As String(,)
        Dim aTempArray(,) As String
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim lCounter As Integer
        Dim lLastUsedColumn As Integer
        Dim lNoOfRows As Integer
        Dim bAF As Boolean
        Dim lNoOfColumns As Integer
        Dim i As Integer


        On Error GoTo ErrPrepareExportGardavex_AF

        'Find what profile
        bAF = False
        lLastUsedColumn = -1
        ' Only the first batch of the first file is examined, because both outer loops Exit For
        ' after one pass. bAF ends up reflecting that batch's last payment, and with no payments
        ' it stays False.
        For Each oBabel In oBabelFiles
            For Each oBatch In oBabel.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.VB_ClientNo <> "21" Then
                        bAF = False
                    Else
                        bAF = True
                    End If
                Next oPayment
                Exit For
            Next oBatch
            Exit For
        Next oBabel

        If bAF Then
            'To be able to make different arrays this is the only way we can do it
            If Not Array_IsEmpty(aFromPrepareExport) Then
                lNoOfRows = UBound(aFromPrepareExport, 1)
                lNoOfColumns = UBound(aFromPrepareExport, 2)

                ' Each input column keeps its index and gains two columns appended at the end.
                ' With input columns 0 and 1, the first pass writes columns 0, 2 and 3 and the
                ' second pass writes 1, 4 and 5, giving six columns.
                For lCounter = 0 To lNoOfColumns

                    If lLastUsedColumn = -1 Then
                        lLastUsedColumn = lNoOfColumns + 2
                    Else
                        lLastUsedColumn = lLastUsedColumn + 2
                    End If

                    ' The array grows by two columns per pass. Preserve keeps the columns filled
                    ' so far, because only the last dimension changes.
                    ReDim Preserve aTempArray(lNoOfRows, lLastUsedColumn)

                    For i = 0 To lNoOfRows
                        ' Row 2 is set to "True" in all three columns of the group, so the three
                        ' exports are merged.
                        If i = 2 Then
                            'Merge2Files is TRUE
                            aTempArray(i, lCounter) = "True"
                            aTempArray(i, lLastUsedColumn - 1) = "True"
                            aTempArray(i, lLastUsedColumn) = "True"
                        ElseIf i = 3 Then
                            'CreationFilename
                            aTempArray(i, lLastUsedColumn - 1) = AddTextToFilename(aFromPrepareExport(i, lCounter), "30", False, True)
                            aTempArray(i, lLastUsedColumn) = AddTextToFilename(aFromPrepareExport(i, lCounter), "145", False, True)
                            aTempArray(i, lCounter) = AddTextToFilename(aFromPrepareExport(i, lCounter), "21", False, True)
                        ElseIf i = 9 Then
                            'ClientNo
                            aTempArray(i, lLastUsedColumn - 1) = "30"
                            aTempArray(i, lLastUsedColumn) = "145"
                            aTempArray(i, lCounter) = "21"
                        Else
                            aTempArray(i, lLastUsedColumn - 1) = aFromPrepareExport(i, lCounter)
                            aTempArray(i, lLastUsedColumn) = aFromPrepareExport(i, lCounter)
                            aTempArray(i, lCounter) = aFromPrepareExport(i, lCounter)
                        End If
                    Next i
                Next lCounter
            End If
        Else
            aTempArray = aFromPrepareExport
        End If

        PrepareExportGardavex_AF = aTempArray

        On Error GoTo 0

        Exit Function

ErrPrepareExportGardavex_AF:


        ' Re-raises the caught error unchanged, except that its source becomes this function's
        ' name.
        Err.Raise(Err.Number, "PrepareExportGardavex_AF", Err.Description)

    End Function

    ''' <summary>
    ''' Finds the first column whose format row is 60 and appends one extra export. The extra export
    ''' uses format 903, a filename with "KID" added, and all other fields copied from the matching
    ''' column.
    ''' </summary>
    Function PrepareExportSEBScreen(ByRef oProfile As Profile, ByRef oBabelFiles As BabelFiles, ByRef aFromPrepareExport(,) As String) As String(,)
        Dim aNewArray(,) As String
        Dim iColumn, iRow, iPos1, iPos2, iNewColumn As Short
        Dim sFilename, sNewName As String
        Dim lCounter As Short

        iNewColumn = -1
        ' Works on a copy, so when no column matches, the returned array has the same contents as
        ' the input.
        aNewArray = VB6.CopyArray(aFromPrepareExport)

        If Not Array_IsEmpty(aFromPrepareExport) Then
            iRow = UBound(aFromPrepareExport, 1)
            For iColumn = 0 To UBound(aFromPrepareExport, 2)
                ' Only the first match is handled, because the loop exits at the end of this
                ' block. As a result, at most one column is added.
                If Val(aFromPrepareExport(1, iColumn)) = 60 Then
                    'We are at Replace fields
                    sFilename = aFromPrepareExport(3, iColumn)
                    'Add XXXYYYZZZ before .PAY and .M10
                    iPos1 = InStrRev(sFilename, "\", -1, CompareMethod.Text)
                    iPos2 = InStrRev(Mid(sFilename, iPos1 + 1), ".", -1, CompareMethod.Text)
                    If iPos2 > 0 Then
                        sNewName = Left(sFilename, iPos1 + iPos2 - 1) & "XXXYYYZZZ" & Mid(sFilename, iPos1 + iPos2)
                    Else
                        sNewName = Left(sFilename, iPos1 - 1) & "XXXYYYZZZ" & Mid(sFilename, iPos1)
                    End If
                    ' The new column is placed one past the input's last column.
                    iNewColumn = UBound(aFromPrepareExport, 2) + 1
                    ReDim Preserve aNewArray(iRow, iNewColumn)
                    For lCounter = 0 To iRow
                        If lCounter = 1 Then
                            ' Exportformat for the replacefields, must be 903
                            aNewArray(lCounter, iNewColumn) = Str(CType(903, valdeNia.BabelFiles.FileType))
                        ElseIf lCounter = 3 Then
                            ' Exportfilename
                            sFilename = aFromPrepareExport(lCounter, iColumn)
                            ' Inserts "KID" before the last four characters, which normally hold a
                            ' dot and a three-letter extension. For example, "C:\out\pay.M10"
                            ' becomes "C:\out\payKID.M10". The name must be at least four
                            ' characters long.
                            aNewArray(lCounter, iNewColumn) = Left(sFilename, Len(sFilename) - 4) & "KID" & Right(sFilename, 4)
                        Else
                            aNewArray(lCounter, iNewColumn) = aFromPrepareExport(lCounter, iColumn)
                        End If
                    Next lCounter
                    Exit For
                End If
            Next iColumn
        End If
        PrepareExportSEBScreen = aNewArray

    End Function
    ''' <summary>
    ''' When column 0 has format 33, nine further exports are added that copy column 0. Each copy
    ''' gets a numbered filename suffix from _2 to _10 and a row 19 value of "False".
    ''' </summary>
    Function PrepareExportSEB_Telepay(ByRef oProfile As Profile, ByRef oBabelFiles As BabelFiles, ByRef aFromPrepareExport(,) As String) As String(,)
        Dim aNewArray(,) As String
        Dim lTotalInvoices, lInvoice As Integer
        Dim i As Integer, lColumn, lStartColumn As Short
        Dim iRows As Short
        Dim sFilename As String
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim iInvoicesPerFile As Short

        lTotalInvoices = 0
        For Each oFile In oBabelFiles
            For Each oBatch In oFile.Batches
                For Each oPayment In oBatch.Payments
                    For Each oInvoice In oPayment.Invoices
                        lTotalInvoices = lTotalInvoices + 1
                    Next oInvoice
                Next oPayment
            Next oBatch
        Next oFile
        iInvoicesPerFile = 10
        lStartColumn = -1

        ' store
        aNewArray = VB6.CopyArray(aFromPrepareExport)
        ' test if we have arrayvalues at all
        If Not Array_IsEmpty(aFromPrepareExport) Then

            iRows = UBound(aFromPrepareExport, 1)
            lColumn = 0
            ' Only column 0 is tested. Other columns are never used as a template.
            If Val(aFromPrepareExport(1, lColumn)) = 33 Then

                For lInvoice = 2 To iInvoicesPerFile

                    ' add new Exportfilename, with _2 til _10 added
                    sFilename = aFromPrepareExport(3, lColumn) & "_" & Trim$(Str(lInvoice))
                    ' New columns follow the existing ones. With a single input column, lInvoice 2
                    ' to 10 fills columns 1 to 9.
                    lStartColumn = UBound(aFromPrepareExport, 2) + lInvoice - 1
                    ReDim Preserve aNewArray(iRows, lStartColumn)

                    For i = 0 To iRows
                        If i = 3 Then
                            aNewArray(i, lStartColumn) = sFilename
                        ElseIf i = 19 Then 'RemoveFromPelnoVikQue
                            ' Column 0 keeps its own row 19 value, and only the nine copies are
                            ' set to "False".
                            aNewArray(i, lStartColumn) = "False"
                        Else
                            aNewArray(i, lStartColumn) = aFromPrepareExport(i, lColumn)
                        End If
                    Next i

                Next lInvoice

            End If

        End If

        PrepareExportSEB_Telepay = aNewArray

    End Function

    ''' <summary>
    ''' Sorts payments by country code: "US" payments go to marker "TBIGEN" with VoucherType "TBI",
    ''' and all others go to "TelepayPlus" with "TP+". The function then builds one export column
    ''' per marker in first-seen order, and each column gets its own format code and a filename
    ''' carrying the marker.
    ''' </summary>
    Function PrepareExportZenneTraUS(ByVal oProfile As Object, ByVal oBabelFiles As BabelFiles, ByVal aFromPrepareExport(,) As String) As String(,)
        Dim sCompanyNo, sCompanyNoArray() As String
        Dim sClientno As String
        Dim iClient As Integer
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim sOrgFilename As String
        Dim bFound As Boolean
        Dim oFileSetup As FileSetup

        Dim i As Integer
        Dim x As Integer
        Dim sPrefix, sQualifier, sSuffix As String

        ' Have to adjust the filename for clientno:
        sOrgFilename = aFromPrepareExport(3, 0)

        For Each oFile In oBabelFiles
            For Each oBatch In oFile.Batches
                For Each oPayment In oBatch.Payments
                    sCompanyNo = oPayment.BANK_AccountCountryCode
                    bFound = False

                    ' Check if this full name is allready set up
                    If Array_IsEmpty(sCompanyNoArray) Then
                        bFound = False
                        oPayment.Exported = True
                        If sCompanyNo = "US" Then
                            oPayment.VoucherType = "TBI"
                        Else
                            oPayment.VoucherType = "TP+"
                        End If
                    Else
                        ' Each pass sets Exported and VoucherType from the country code. As a
                        ' result, every payment ends with Exported True and a type chosen by
                        ' country, whether or not its marker is already listed.
                        For iClient = 0 To UBound(sCompanyNoArray)
                            If sCompanyNo = "US" Then
                                oPayment.Exported = True
                                'TBIGEN, TelepayPlus, Telepay2
                                oPayment.VoucherType = "TBI"
                                If sCompanyNoArray(iClient) = "TBIGEN" Then
                                    bFound = True
                                    Exit For
                                End If
                            Else
                                oPayment.Exported = True
                                'TBIGEN, TelepayPlus, Telepay2
                                oPayment.VoucherType = "TP+"
                                If sCompanyNoArray(iClient) = "TelepayPlus" Then
                                    bFound = True
                                    Exit For
                                End If
                            End If
                        Next iClient
                    End If

                    ' At most two markers can be added, because a marker that is already listed is
                    ' found above.
                    If Not bFound Then
                        If Array_IsEmpty(sCompanyNoArray) Then
                            ReDim sCompanyNoArray(0)
                            If sCompanyNo = "US" Then
                                sCompanyNoArray(0) = "TBIGEN"
                            Else
                                sCompanyNoArray(0) = "TelepayPlus"
                            End If
                        Else
                            ReDim Preserve sCompanyNoArray(UBound(sCompanyNoArray) + 1)
                            If sCompanyNo = "US" Then
                                sCompanyNoArray(UBound(sCompanyNoArray)) = "TBIGEN"
                            Else
                                sCompanyNoArray(UBound(sCompanyNoArray)) = "TelepayPlus"
                            End If
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oFile
        ' One column per marker. With ByVal, this ReDim gives the function a new array, and the
        ' caller's variable keeps its original array.
        ReDim Preserve aFromPrepareExport(UBound(aFromPrepareExport, 1), UBound(sCompanyNoArray))
        If Not Array_IsEmpty(aFromPrepareExport) Then
            sOrgFilename = aFromPrepareExport(3, 0)
            For x = 0 To UBound(aFromPrepareExport, 2)
                For i = 0 To UBound(aFromPrepareExport, 1)
                    If i = 3 Then
                        If sCompanyNoArray(x) = "TBIGEN" Then
                            ' Inserts the text before the first dot. For example, "pay.dat"
                            ' becomes "payGEN.dat" or "payTelepayPlus.dat". The template name must
                            ' contain a dot.
                            aFromPrepareExport(i, x) = Left(sOrgFilename, InStr(sOrgFilename, ".") - 1) & "GEN." & Mid(sOrgFilename, InStr(sOrgFilename, ".") + 1)
                        Else
                            aFromPrepareExport(i, x) = Left(sOrgFilename, InStr(sOrgFilename, ".") - 1) & sCompanyNoArray(x) & "." & Mid(sOrgFilename, InStr(sOrgFilename, ".") + 1)
                        End If
                    ElseIf i = 1 Then
                        If sCompanyNoArray(x) = "TBIGEN" Then
                            ' With Option Strict Off, the enum value is stored as its numeric
                            ' text.
                            aFromPrepareExport(i, x) = CType(1501, BabelFiles.FileType)
                        ElseIf sCompanyNoArray(x) = "TelepayPlus" Then
                            aFromPrepareExport(i, x) = CType(71, BabelFiles.FileType)
                        End If
                    Else
                        ' All rows other than 1 and 3 repeat column 0, so both exports share the
                        ' remaining settings.
                        aFromPrepareExport(i, x) = aFromPrepareExport(i, 0)
                    End If
                Next i
            Next x
        End If

        PrepareExportZenneTraUS = aFromPrepareExport

    End Function

    ''' <summary>
    ''' Produces one export column per imported file. Each column's filename has the token
    ''' "BANKFILEID" replaced by that file's identifier.
    ''' </summary>
    Function PrepareExportDalnerix(ByVal oProfile As Object, ByVal oBabelFiles As BabelFiles, ByVal aFromPrepareExport(,) As String) As String(,)
        Dim i As Integer, sTmp As String
        Dim oFile As BabelFile
        Dim sTmpFilename, sOrgFilename As String
        Dim iCounter As Integer = -1

        sOrgFilename = aFromPrepareExport(3, 0)

        For Each oFile In oBabelFiles
            ' The first file reuses column 0, and each later file adds a column that copies column
            ' 0 apart from the filename.
            iCounter = iCounter + 1
            If iCounter > 0 Then
                ReDim Preserve aFromPrepareExport(UBound(aFromPrepareExport, 1), iCounter)
            End If
            ' Filename must be unique;
            sTmpFilename = ""
            'New code for EDI
            If oFile.ImportFormat = CType(501, BabelFiles.FileType) Then
                ' Files imported with format 501 are identified by their EDI message number, and
                ' all others by File_id.
                sTmpFilename = oFile.EDI_MessageNo
            Else
                sTmpFilename = oFile.File_id
            End If
            ' The whole template is upper-cased before the replace, so the token is found in any
            ' letter case. For example, "c:\out\bankfileid.xml" with File_id "123" becomes
            ' "C:\OUT\123.XML".
            sTmp = Replace(UCase(sOrgFilename), "BANKFILEID", sTmpFilename)
            If iCounter = 0 Then
                ' Until the first ReDim Preserve, the ByVal parameter still refers to the caller's
                ' array, so this write also changes the caller's column 0 filename.
                aFromPrepareExport(3, 0) = sTmp
            Else
                For i = 0 To UBound(aFromPrepareExport, 1)
                    If i = 3 Then
                        aFromPrepareExport(i, iCounter) = sTmp
                    Else
                        aFromPrepareExport(i, iCounter) = aFromPrepareExport(i, 0)
                    End If
                Next i
            End If
        Next oFile


        PrepareExportDalnerix = aFromPrepareExport
    End Function
    ''' <summary>
    ''' Produces one export column per imported file. Each name is built from the template by
    ''' inserting a prefix taken from the incoming filename, and the file's EDI_MessageNo is set to
    ''' the same name.
    ''' </summary>
    Function PrepareExportDorrorel_ISO20022(ByVal oProfile As Object, ByVal oBabelFiles As BabelFiles, ByVal aFromPrepareExport(,) As String) As String(,)
        Dim i As Integer, sTmp As String
        Dim oFile As BabelFile
        Dim sTmpFilename, sOrgFilename As String
        Dim iCounter As Integer = -1
        Dim sPrefix As String
        sOrgFilename = aFromPrepareExport(3, 0)

        For Each oFile In oBabelFiles
            iCounter = iCounter + 1
            If iCounter > 0 Then
                ReDim Preserve aFromPrepareExport(UBound(aFromPrepareExport, 1), iCounter)
            End If
            'Each file must be identified after import aswell, so we will change the oFile.EDI_MessageNo
            ' and add "_XXXX"
            sTmpFilename = ""
            sTmpFilename = oFile.FilenameIn
            ' The prefix is pieces 2, 3 and 4 of FilenameIn as returned by xDelim with "_" as the
            ' delimiter, joined by underscores, with a trailing underscore.
            sPrefix = xDelim(sTmpFilename, "_", 2, "", "", "") & "_" & xDelim(sTmpFilename, "_", 3, "", "", "") & "_" & xDelim(sTmpFilename, "_", 4, "", "", "") & "_"

            ' The prefix goes after the first underscore, or after the first dot when there is no
            ' underscore past position 0. With prefix "A_B_C_", "pain_out.xml" becomes
            ' "pain_A_B_C_out.xml" and "pain.xml" becomes "pain.A_B_C_xml".
            If sOrgFilename.IndexOf("_") > 0 Then
                sTmp = Replace(sOrgFilename, "_", "_" & sPrefix, , 1)
            Else
                sTmp = Replace(sOrgFilename, ".", "." & sPrefix, , 1)
            End If
            ' Change the MessageNo so that we can find it again when we receive ACk from the bank
            oFile.EDI_MessageNo = sTmp

            ' Column 0 takes the first file's name, and each later column copies column 0 except
            ' row 3.
            If iCounter = 0 Then
                aFromPrepareExport(3, 0) = sTmp
            Else
                For i = 0 To UBound(aFromPrepareExport, 1)
                    If i = 3 Then
                        aFromPrepareExport(i, iCounter) = sTmp
                    Else
                        aFromPrepareExport(i, iCounter) = aFromPrepareExport(i, 0)
                    End If
                Next i
            End If
        Next oFile

        PrepareExportDorrorel_ISO20022 = aFromPrepareExport
    End Function
    Function PrepareExportBriretroEntrepeneur_ISO20022(ByVal oProfile As Object, ByVal oBabelFiles As BabelFiles, ByVal aFromPrepareExport(,) As String) As String(,)
        Dim i As Integer, iCounter As Integer, sTmp As String
        Dim oFile As BabelFile
        Dim sTmpFilename, sOrgFilename As String
        iCounter = -1

        For Each oFile In oBabelFiles

            For iCounter = 0 To aFromPrepareExport.GetUpperBound(1)
                sOrgFilename = aFromPrepareExport(3, iCounter)
                If InStr(sOrgFilename, "TBII") > 0 Then
                End If

            Next
        Next oFile
        PrepareExportBriretroEntrepeneur_ISO20022 = aFromPrepareExport
    End Function
    ''' <summary>
    ''' Swaps the first two columns. The new column 0, taken from input column 1, is then flagged
    ''' for merging and given client number "200". The input needs at least two columns and ten
    ''' rows, and output columns from index 2 on are created but left unset.
    ''' </summary>
    Function PrepareExportTelnoFen(ByVal oProfile As Profile, ByVal oBabelFiles As BabelFiles, ByVal aFromPrepareExport(,) As String) As String(,)
        Dim aTempArray(,) As String
        Dim i As Integer, x As Integer
        Dim iFilesetup As Integer = -1
        Dim y As Integer
        Dim sCompany_ID As String
        Dim oFilesetup As FileSetup


        If Not Array_IsEmpty(aFromPrepareExport) Then
            y = UBound(aFromPrepareExport, 1)
            ReDim Preserve aTempArray(y, UBound(aFromPrepareExport, 2))
            'Swap fom and toaccount
            For i = 0 To y
                aTempArray(i, 0) = aFromPrepareExport(i, 1)
            Next
            For i = 0 To y
                aTempArray(i, 1) = aFromPrepareExport(i, 0)
            Next
            ' Only the first column is changed here, and the swapped-in column 1 keeps its
            ' original merge flag and client number.
            aTempArray(2, 0) = "True" 'Merge file
            aTempArray(9, 0) = "200" 'Client_no
        Else
            aTempArray = aFromPrepareExport
        End If

        PrepareExportTelnoFen = aTempArray


    End Function


End Module
