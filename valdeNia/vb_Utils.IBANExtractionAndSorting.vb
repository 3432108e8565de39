Option Compare Text
Imports vbLog
Imports valdeNia.BabelFiles
Partial Module vb_Utils

    Public Function ExtractAccountFromIBAN(sAccount As String, Optional sCountryCode As String = "", Optional bShowErrorMessage As Boolean = True, Optional sErrorMessage As String = "") As String
        Dim sACCOUNT_CountryCode As String

        On Error GoTo GetstandardError
        ExtractAccountFromIBAN = sAccount

        If EmptyString(sCountryCode) Then
            sACCOUNT_CountryCode = Left(sAccount, 2)
        Else
            sACCOUNT_CountryCode = sCountryCode
        End If

        ' Option Compare Text makes these matches case-insensitive. Unlisted countries return
        ' sAccount unchanged.
        Select Case sACCOUNT_CountryCode
            Case "DE"
                ' MAP Account:
                ' Remove Bank Branch, and remove leading 0s
                ExtractAccountFromIBAN = RemoveLeadingCharacters(Mid(sAccount, 13), "0")
            Case "DK"
                ' MAP Account:
                ' Remove Bank Sort code
                If sAccount.Length > 4 Then
                    ExtractAccountFromIBAN = sAccount.Substring(4)
                End If
            Case "FI"
                ' MAP Account:
                ' Remove Bank Branch
                ExtractAccountFromIBAN = Mid(sAccount, 5)
            Case "GB"
                ' MAP Account:
                ' Remove Bank Sort code
                ExtractAccountFromIBAN = Right(sAccount, 8)
            Case "NL"
                ' MAP Account:
                ' Remove Bank Branch, and remove leading 0s
                ExtractAccountFromIBAN = RemoveLeadingCharacters(Mid(sAccount, 9), "0")
            Case "NO"
                ' MAP Account:
                ' Remove Bank Branch
                ExtractAccountFromIBAN = Mid(sAccount, 5)
        End Select

        On Error GoTo 0
        Exit Function

GetstandardError:
        If bShowErrorMessage Then
            Err.Raise(Err.Number, "ErrorExtractAccountFromIBAN", Err.Description)
        Else
            sErrorMessage = Err.Description
            ExtractAccountFromIBAN = False
        End If

    End Function
    Public Function ExtractInfoFromIBAN(oPayment As Payment, Optional bShowErrorMessage As Boolean = True, Optional sErrorMessage As String = "") As Boolean
        Dim sTmpIBAN As String
        Dim sBank_Cntry As String
        Dim sAccount As String

        On Error GoTo GetstandardError
        sTmpIBAN = oPayment.E_Account

        ' Some files have a leading /
        ' try to avoid
        If Left(sTmpIBAN, 1) = "/" Then
            ' Without this the country code would read as "/" plus one letter, and no case would
            ' match.
            sTmpIBAN = Mid(sTmpIBAN, 2)
        End If

        sBank_Cntry = Left(sTmpIBAN, 2)
        ' Find accounttype
        oPayment.BANK_CountryCode = sBank_Cntry

        Select Case sBank_Cntry

            ' Read Countryspecific specific info from IBAN
            Case "DE"
                ' MAP Account:
                ' Remove Bank Branch, and remove leading 0s
                oPayment.E_Account = ExtractAccountFromIBAN(sTmpIBAN, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)

                ' Find BranchCode from IBAN:
                oPayment.BANK_BranchNo = Mid(sTmpIBAN, 5, 8)
                oPayment.BANK_BranchType = BankBranchType.Bankleitzahl

            Case "DK"
                ' MAP Account:
                ' Remove Bank Sort code
                oPayment.E_Account = ExtractAccountFromIBAN(sTmpIBAN, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)

                ' Denmark don't have Bank BranchCode inside IBAN
                '
                ' 14.06.2023 - Denmark does not have Bank Sort Code inside IBAN

            Case "FI"
                ' MAP Account:
                ' Remove Bank Branch
                oPayment.E_Account = ExtractAccountFromIBAN(sTmpIBAN, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)

            Case "GB"
                ' MAP Account:
                ' Remove Bank Sort code
                oPayment.E_Account = ExtractAccountFromIBAN(sTmpIBAN, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)

                ' Find BranchCode from IBAN:
                oPayment.BANK_BranchNo = Mid(sTmpIBAN, 9, 6)
                oPayment.BANK_BranchType = BankBranchType.SortCode

            Case "NL"
                ' In the Netherlands use BIC instead of E_Bank
                ' If one has specified this feature by selecting branchtype = BIC or branchtype = none in Profile,
                ' it will be handled at export
                ' - Still strip 0 from account
                oPayment.BANK_BranchType = BankBranchType.SWIFT
                ' MAP Account:
                ' Remove Bank Branch, and remove leading 0s
                oPayment.E_Account = ExtractAccountFromIBAN(sTmpIBAN, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)

            Case "NO"
                ' In Norway use BIC instead of E_Bank
                ' If one has specified this feature by selecting branchtype = BIC or branchtype = none in Profile,
                ' it will be handled at export
                ' - and strip branchcode from account - done below
                oPayment.BANK_BranchType = BankBranchType.SWIFT

                ' MAP Account:
                ' Remove Bank Branch
                oPayment.E_Account = ExtractAccountFromIBAN(sTmpIBAN, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)

                ' Norway don't have Bank BranchCode inside IBAN

            Case "SE"
                ' MAP Account in Sweden Bankgiro
                ' Remove first 4 digits for bankcode:
                oPayment.E_Account = Trim(sTmpIBAN)
                ' Positions 5 to 8 hold the Swedish bank code.
                sAccount = Mid(oPayment.E_Account, 5, 4)

                If sAccount = "6000" Then
                    ' PlusGirot
                    oPayment.E_Account = sAccount & RemoveLeadingCharacters(Mid(oPayment.E_Account, 9), "0")
                    oPayment.E_AccountType = AccountType.SE_Bankaccount
                ElseIf sAccount = "8000" Then
                    ' Valvoro
                    oPayment.E_Account = RemoveLeadingCharacters(Mid(oPayment.E_Account, 9), "0")
                    If Len(oPayment.E_Account) <> 11 Then
                        ' Keeps the first four characters, drops the fifth, and removes leading
                        ' zeros from what follows.
                        oPayment.E_Account = Left(oPayment.E_Account, 4) & RemoveLeadingCharacters(Mid(oPayment.E_Account, 6), "0")
                    End If
                    oPayment.E_AccountType = AccountType.SE_Bankaccount
                Else
                    ' All Other swedish Banks
                    oPayment.E_Account = RemoveLeadingCharacters(Mid(oPayment.E_Account, 9), "0")
                    oPayment.E_AccountType = AccountType.SE_Bankaccount
                End If
                oPayment.E_Account = oPayment.E_Account.Trim()

        End Select
        ' Also reached when no case matches. In that case only BANK_CountryCode has been set.
        Return True

GetstandardError:
        If bShowErrorMessage Then
            Err.Raise(Err.Number, "ExtractInfoFromIBAN", Err.Description)
        Else
            sErrorMessage = Err.Description
            Return False
        End If

    End Function
    Public Sub RaiseInvalidObject()
        Err.Raise(vbObjectError + 10001, , LRS(10001))
    End Sub
    Public Sub RaiseUnknownErr()
        Err.Raise(vbObjectError + 10004, , LRS(10004))
    End Sub
    Public Sub QuickSortADO(ByRef vec As Object, ByRef loBound As Object, ByRef hiBound As Object, ByRef SortField As Object, ByRef SortDir As Object)

        ' recursive sort algorithm
        ' loBound, hiBound = bounds of current subarray
        ' SortField = fieldnumber (array can contain multiple dimensions
        ' SortDir = sortdirection (ASC,DESC)
        Dim pivot() As Object
        Dim loSwap As Object
        Dim hiSwap As Object
        Dim I As Object

        ' Callers must pass loBound <= hiBound. A single row is already sorted.
        If Not (hiBound - loBound = 0) Then

            ' Two or more elements.
            ReDim pivot(UBound(vec))
            ' SortDir is ByRef, so the caller's variable is uppercased. Any value other than "ASC"
            ' sorts descending.
            SortDir = UCase(SortDir)
            If hiBound - loBound = 1 Then

                ' Only two elements.
                If SortDir = "ASC" Then
                    If FormatCompare(vec(SortField, loBound), vec(SortField, hiBound)) > FormatCompare(vec(SortField, hiBound), vec(SortField, loBound)) Then
                        SwapRowsADO(vec, hiBound, loBound)
                    End If
                Else
                    If FormatCompare(vec(SortField, loBound), vec(SortField, hiBound)) < FormatCompare(vec(SortField, hiBound), vec(SortField, loBound)) Then
                        SwapRowsADO(vec, hiBound, loBound)
                    End If
                End If
            End If

            ' Process two or more elements.
            ' Save copy of lower-bound element.
            For I = 0 To UBound(vec)
                ' Int((loBound + hiBound) / 2) picks the middle row. For example, 0 and 5 give 2.
                ' That row is swapped into loBound and a copy is kept in pivot.
                pivot(I) = vec(I, Int((loBound + hiBound) / 2))
                vec(I, Int((loBound + hiBound) / 2)) = vec(I, loBound)
                vec(I, loBound) = pivot(I)
            Next I

            ' Element 1 is now extra empty.

            ' Initialize upward search.
            loSwap = loBound + 1
            ' Initialize downward search.
            hiSwap = hiBound

            ' Move items as needed - sort.
            Do
                If SortDir = "ASC" Then
                    ' The downward search below has no lower bound check. It stops at loBound
                    ' because the pivot row sits there and never compares greater (or, descending,
                    ' smaller) than itself.
                    Do While loSwap < hiSwap And FormatCompare(vec(SortField, loSwap), pivot(SortField)) <= FormatCompare(pivot(SortField), vec(SortField, loSwap))
                        ' Search for a high item to swap.
                        loSwap = loSwap + 1
                    Loop
                Else
                    Do While loSwap < hiSwap And FormatCompare(vec(SortField, loSwap), pivot(SortField)) >= FormatCompare(pivot(SortField), vec(SortField, loSwap))
                        ' Search for a higher item to swap.
                        loSwap = loSwap + 1
                    Loop
                End If

                If SortDir = "ASC" Then
                    Do While FormatCompare(vec(SortField, hiSwap), pivot(SortField)) > FormatCompare(pivot(SortField), vec(SortField, hiSwap))
                        ' Search for a low item to swap.
                        hiSwap = hiSwap - 1
                    Loop
                Else
                    Do While FormatCompare(vec(SortField, hiSwap), pivot(SortField)) < FormatCompare(pivot(SortField), vec(SortField, hiSwap))
                        ' Search for a lower item to swap.
                        hiSwap = hiSwap - 1
                    Loop
                End If

                If loSwap < hiSwap Then
                    'Swap two elmements in the array (using the new function)
                    SwapRowsADO(vec, loSwap, hiSwap)
                End If
            Loop While loSwap < hiSwap

            ' hiSwap now marks the last row not above the pivot, which is the pivot's final place.
            For I = 0 To UBound(vec)
                ' Move pivot item to where we stopped searching.
                vec(I, loBound) = vec(I, hiSwap)
                ' Put pivot item in empty slot.
                vec(I, hiSwap) = pivot(I)
            Next I

            ' Recursively call sort on smaller subarray.
            If loBound < hiSwap - 1 Then
                QuickSortADO(vec, loBound, hiSwap - 1, SortField, SortDir)
            End If

            ' Recursively call sort on larger subarray.
            If hiSwap + 1 < hiBound Then
                QuickSortADO(vec, hiSwap + 1, hiBound, SortField, SortDir)
            End If
        End If
    End Sub

    Public Sub SwapRowsADO(ByRef ary As Object, ByRef row1 As Object, ByRef row2 As Object)
        'Swaps the values of the two elements that are specified.
        'Lets us sort 2 or more different arrays with the same sort by sending them all in here
        Dim dummy As Object
        Dim I As Object

        ' Swaps every field, so all columns of the two rows stay together.
        For I = 0 To UBound(ary)
            dummy = ary(I, row1)
            ary(I, row1) = ary(I, row2)
            ary(I, row2) = dummy
        Next I

    End Sub

    ''' <summary>
    ''' Returns only sOne, as a Double when both values are numeric and as trimmed text otherwise.
    ''' Comparing FormatCompare(a,b) with FormatCompare(b,a) therefore compares numbers only when
    ''' both are numeric. For example, "10" and "9" sort as 10 &gt; 9, not as text where "10" &lt;
    ''' "9".
    ''' </summary>
    Public Function FormatCompare(ByRef sOne As Object, ByRef sTwo As Object) As Object

        If IsNumeric(Trim(sOne)) And IsNumeric(Trim(sTwo)) Then
            FormatCompare = CDbl(Trim(sOne))
        Else
            FormatCompare = Trim(sOne)
        End If

    End Function

    Public Function BrowseCallbackProcStr(ByVal hwnd As Integer, ByVal uMsg As Integer, ByVal lParam As Integer, ByVal lpData As Integer) As Integer

        Select Case uMsg
            Case 1
                'BFFM_INITIALIZED)
                ' Initialization has completed; this is where we can we
                ' can set the state of the dialog (i.e. set the initial
                ' directory).  lpData is set to the value passed in the
                ' BROWSEINFO structure.
                SendMessage(hwnd, BFFM_SETSELECTIONA, 1, lpData)
        End Select

    End Function

    Public Function BrowseCallbackProc(ByVal hwnd As Integer, ByVal uMsg As Integer, ByVal lParam As Integer, ByVal lpData As Integer) As Integer

        ' Callback for browsing folders through Shbrowseforfolder
        Select Case uMsg
            Case 1
                ' BFFM_INITIALIZED
                SendMessage(hwnd, BFFM_SETSELECTIONA, 0, lpData)
        End Select
    End Function

    Public Function FARPROC(ByRef pfn As Integer) As Integer
        FARPROC = pfn
    End Function

    Public Function BrowseForFilesOrFolders(ByRef sSelpath As String, ByRef frm As System.Windows.Forms.Form, Optional ByRef sTitle As String = "", Optional ByRef bPickFiles As Boolean = True) As String
        Dim oFolderBrowser As System.Windows.Forms.FolderBrowserDialog
        Dim oFileBrowse As System.Windows.Forms.OpenFileDialog
        Dim sFilter As String = ""

        If Not bPickFiles Then
            ' BrowseForFolder
            oFolderBrowser = New System.Windows.Forms.FolderBrowserDialog
            oFolderBrowser.SelectedPath = sSelpath
            oFolderBrowser.Description = sTitle
            If oFolderBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then
                BrowseForFilesOrFolders = oFolderBrowser.SelectedPath
            Else
                BrowseForFilesOrFolders = ""
            End If
        Else

            ' BrowseForFiles
            oFileBrowse = New System.Windows.Forms.OpenFileDialog

            'If the user specified a path and filename, we must remove filename from the path:
            If InStr(sSelpath, ".") > 0 AndAlso Not System.IO.Directory.Exists(sSelpath) Then
                sSelpath = System.IO.Path.GetDirectoryName(sSelpath)
            End If

            oFileBrowse.InitialDirectory = sSelpath
            oFileBrowse.Multiselect = False
            oFileBrowse.Title = sTitle
            oFileBrowse.Filter = sFilter & "|" & sFilter & "| All files (*.*)|*.*"
            oFileBrowse.FilterIndex = 1
            oFileBrowse.RestoreDirectory = True
            ' These two settings let the user type a file name that does not exist yet.
            oFileBrowse.CheckFileExists = False
            oFileBrowse.ValidateNames = False

            ' Cancel returns an empty string, not sSelpath.
            If oFileBrowse.ShowDialog() = Windows.Forms.DialogResult.OK Then
                BrowseForFilesOrFolders = oFileBrowse.FileName
            Else
                BrowseForFilesOrFolders = ""
            End If

        End If

    End Function
    ''' <summary>
    ''' Turns what BrowseForFilesOrFolders returned into the file name to use. A result with no
    ''' dot, or an existing folder, is taken as a folder: sOldName (the old file name with its
    ''' leading backslash, or "") is appended, and a doubled backslash after the first character
    ''' is collapsed, so "C:\new\" with "\pay.txt" gives "C:\new\pay.txt" while a UNC path keeps
    ''' its leading "\\". Any other result is a full file name and is returned as it is. The
    ''' search and the Replace compare binary, whatever the Option Compare of this file.
    ''' </summary>
    Public Function FolderPickToFilename(ByVal sPicked As String, ByVal sOldName As String) As String
        If InStr(sPicked, ".", CompareMethod.Binary) = 0 OrElse System.IO.Directory.Exists(sPicked) Then
            FolderPickToFilename = Microsoft.VisualBasic.Left(sPicked, 1) & Replace(Mid(sPicked & sOldName, 2), "\\", "\", 1, -1, CompareMethod.Binary)
        Else
            FolderPickToFilename = sPicked
        End If
    End Function
    Private Function GetPIDLFromPath(ByRef sPath As String) As Integer

        If IsWinNT() Then
            GetPIDLFromPath = SHSimpleIDListFromPath(StrConv(sPath, VbStrConv.None))
        Else
            GetPIDLFromPath = SHSimpleIDListFromPath(sPath)
        End If
    End Function
    Private Function IsWinNT() As Boolean
        Dim osinfo As OSVERSIONINFO
        Dim retvalue As Integer

        ' GetVersionEx reads the size field to know which structure it was given, so it must be
        ' set before the call.
        osinfo.OSVSize = Len(osinfo)
        retvalue = GetVersionEx(osinfo)
        ' Only a return of exactly 1 counts as success. PlatformID 2 is the Windows NT family.
        If retvalue = 1 Then
            IsWinNT = (osinfo.PlatformID = 2)
        Else
            IsWinNT = False
        End If
    End Function
    Private Function QualifyPath(ByRef sPath As String) As String
        ' Add trailing \ if missing
        If Len(sPath) > 0 Then
            If Right(sPath, 1) <> "\" Then
                QualifyPath = sPath & "\"
            Else
                QualifyPath = sPath
            End If
        Else
            QualifyPath = ""
        End If
    End Function

End Module
