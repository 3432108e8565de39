Option Strict Off
Option Explicit On
Imports valdeNia
Imports valdeNia.BabelFiles

Partial Module vb_Utils


	'Func:10001
	Public Sub RaiseInvalidObject()

		' The number is vbObjectError (-2147221504) plus 10001, matching the LRS text index.
		Call Err.Raise(-2147211503, , LRS(10001))
	End Sub
	
	'Func:10004
	Public Sub RaiseUnknownErr()

		' The number is vbObjectError plus 10004, which is -2147211500.
		Call Err.Raise(-2147211500, , LRS(10004))
	End Sub
	
	''' <summary>
	''' Expects an IBAN without spaces. The positions below count from the country code. Any country
	''' not listed is returned unchanged.
	''' </summary>
	Public Function ExtractAccountFromIBAN(ByVal sAccount As String, Optional ByVal sCountryCode As String = "", Optional ByVal bShowErrorMessage As Boolean = True, Optional ByVal sErrorMessage As String = "") As String
		Dim sStringToReturn As String

		On Error GoTo ErrorExtractAccountFromIBAN

        sStringToReturn = sAccount

        ' An explicit country code takes precedence over the first two characters of sAccount.
        If EmptyString(sCountryCode) Then
            ' Use Country code embedded in the IBAN
            sCountryCode = Left(sAccount, 2)
        End If

        Select Case sCountryCode

            ' A German IBAN has 8 bank code characters at positions 5-12 and the account from
            ' position 13.
            Case "DE"

                ' 28.02.2019 - added next line

                sStringToReturn = RemoveLeadingCharacters(Mid(sAccount, 13), "0")

            Case "DK"

                ' 28.02.2019 - added case
                ' IBAN: DK30 1111 0111 234 567 89 where:
                ' 'DK' stand for "Denmark",
                ' '30' checksum, 2 digits,
                ' '1111' bank code, 4 digits

                If sAccount.Length > 4 Then
                    ' Substring is zero-based, so this cuts the same as Mid(sAccount, 5). Strings
                    ' of 4 characters or fewer are returned unchanged instead of throwing.
                    sStringToReturn = sAccount.Substring(4)
                End If


            Case "FI"

                ' Drops the country code and the check digits.
                sStringToReturn = Mid(sAccount, 5)

            ' A British IBAN holds the sort code at positions 9-14 and the 8-digit account at the
            ' end, so any extra text in front is ignored.
            Case "GB"

                ' Due to bad OCR, remove everything left of accountnumber
                ' 13.04.2016 Quickfix due to bad OCR
                ' The last 8 digits gives the account number. The first 14 in IBAN gives bank sort code.
                ' For differently formatted OCR FAF imports we needed this fix
                sStringToReturn = Right(sAccount, 8)

            Case "NL"

                ' Positions 5-8 hold the bank code, and the account starts at position 9.
                sStringToReturn = RemoveLeadingCharacters(Mid(sAccount, 9), "0")

            Case "NO"

                sStringToReturn = Mid(sAccount, 5)

        End Select

        ExtractAccountFromIBAN = sStringToReturn

        On Error GoTo 0
        Exit Function

ErrorExtractAccountFromIBAN:
        If bShowErrorMessage Then
            ' Re-raises with the function name as the source and keeps the original number and
            ' text.
            Err.Raise(Err.Number, "ErrorExtractAccountFromIBAN", Err.Description)
        Else
            sErrorMessage = Err.Description
            ExtractAccountFromIBAN = False
            Exit Function
        End If

    End Function
	Public Function ExtractInfoFromIBAN(ByVal oPayment As Payment, Optional ByVal bShowErrorMessage As Boolean = True, Optional ByVal sErrorMessage As String = "") As Boolean
		Dim sAccount As String
		Dim sCountryCode As String
		Dim sBBAN As String
		Dim sBankCode As String
		
		On Error GoTo ErrorExtractInfoFromIBAN
		
		' Be sure to remove leading / and take the country code after that
        sAccount = oPayment.E_Account
		' A leading "/" would shift every fixed position below by one.
		If Left(sAccount, 1) = "/" Then
			sAccount = Mid(sAccount, 2)
		End If
		
		' Set CountryCode
		oPayment.BANK_CountryCode = Left(sAccount, 2)
		
        sCountryCode = oPayment.BANK_CountryCode
        Select Case sCountryCode

            Case "DE"

                ' When BANK_AccountCountryCode is empty, the called function uses the first two
                ' characters of sAccount instead.
                oPayment.E_Account = ExtractAccountFromIBAN(sAccount, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)
                ' The German bank code at positions 5-12 of the IBAN.
                oPayment.BANK_BranchNo = Mid(sAccount, 5, 8)
                oPayment.BANK_BranchType = BankBranchType.SWIFT

            Case "DK"
                oPayment.E_Account = ExtractAccountFromIBAN(sAccount, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)

            Case "FI"
                oPayment.E_Account = ExtractAccountFromIBAN(sAccount, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)

            Case "GB"
                oPayment.E_Account = ExtractAccountFromIBAN(sAccount, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)
                ' Sort code from IBAN
                oPayment.BANK_BranchNo = Mid(sAccount, 9, 6)
                oPayment.BANK_BranchType = BankBranchType.FPID

            Case "NL"

                oPayment.BANK_BranchType = BankBranchType.ABACLEARING
                oPayment.E_Account = ExtractAccountFromIBAN(sAccount, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)

            Case "NO"
                ' Norwegian account placement with IBAN
                oPayment.BANK_BranchType = BankBranchType.ABACLEARING
                oPayment.E_Account = ExtractAccountFromIBAN(sAccount, oPayment.BANK_AccountCountryCode, bShowErrorMessage, sErrorMessage)

            Case "SE"
                ' Set accounttype to Plusgiro or Bankgiro for SE-payments (aut.gyros in Denmark not supported)
                ' Bankgiro numbers are always 4 digits, plusgiro numbers has length from 2 to 8 digits

                oPayment.E_Account = Trim(sAccount)

                ' E_Account now holds the IBAN from sAccount, trimmed, so these fixed positions
                ' line up.
                Select Case Mid(oPayment.E_Account, 5, 4)
                    Case "6000" 'Bankgiro
                        oPayment.E_Account = Mid(oPayment.E_Account, 5, 4) & RemoveLeadingCharacters(Mid(oPayment.E_Account, 9), "0") 'Trim away when <> 7 digits (Bankgiro)
                        oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro

                    Case "8000" 'Plusgiro
                        oPayment.E_Account = RemoveLeadingCharacters(Mid(oPayment.E_Account, 9), "0")  'Trim away when = 7 digits (Plusgiro)
                        ' Results of exactly 11 characters are kept. All others are cut again
                        ' after the fourth character.
                        If Not Len(oPayment.E_Account) = 11 Then ' start 061021
                            oPayment.E_Account = Left(oPayment.E_Account, 4) & RemoveLeadingCharacters(Mid(oPayment.E_Account, 6), "0")
                        End If ' end 061021
                        oPayment.E_AccountType = BabelFiles.AccountType.SE_Plusgiro

                    Case Else
                        oPayment.E_Account = RemoveLeadingCharacters(Mid(oPayment.E_Account, 9), "0") 'Trim away
                        oPayment.E_AccountType = BabelFiles.AccountType.SE_Plusgiro

                End Select

                ' This final trim runs only for SE.
                oPayment.E_Account = oPayment.E_Account.Trim
        End Select

        ExtractInfoFromIBAN = True
		
		Exit Function
		
ErrorExtractInfoFromIBAN: 
        If bShowErrorMessage Then
            Err.Raise(Err.Number, "ExtractInfoFromIBAN", Err.Description)
        Else
            sErrorMessage = Err.Description
            ExtractInfoFromIBAN = False
            Exit Function
        End If
		
	End Function
	
			
	' ---------------------------------------------------------------------------
	' Purpose:
	' These following conversionroutines handles
	' BrowseforFolder or files
	' ---------------------------------------------------------------------------
	
    Public Function BrowseForFilesOrFolders(ByRef sSelpath As String, ByRef frm As System.Windows.Forms.Form, Optional ByRef sTitle As String = "", Optional ByRef bPickFiles As Boolean = True) As String
        Dim sSelPath_Renamed As String = ""
 
        If Not bPickFiles Then
            Dim fDialog As FolderBrowserDialog

            fDialog = New FolderBrowserDialog()

            ' Der skal sikkert være mulighet til å sette denne kunder.
            ' Men foreløpig er ikke dette balansert mot behov.
            ' Sett sti hvis den finnes fra før
            fDialog.SelectedPath = sSelpath
            ' Lag litt forklaringstekst
            fDialog.Description = sTitle

            If fDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                BrowseForFilesOrFolders = fDialog.SelectedPath
            Else
                ' An empty string signals a cancelled dialog to the caller.
                BrowseForFilesOrFolders = ""
            End If

            ' Free resources.
            fDialog.Dispose()
            fDialog = Nothing
        Else
            Dim fDialog As OpenFileDialog
            Dim sFilter As String
            Dim sFilename As String

            sFilter = sSelPath_Renamed & "|" & sSelPath_Renamed & "| All files (*.*)|*.*"
            sFilename = ""

            ' New code for .NET
            fDialog = New OpenFileDialog()

            ' A path with a dot that is not an existing folder makes its parent folder the start
            ' directory. sSelpath is ByRef, so the caller sees the changed path.
            If InStr(sSelpath, ".") > 0 AndAlso Not System.IO.Directory.Exists(sSelpath) Then
                sSelpath = System.IO.Path.GetDirectoryName(sSelpath)

            End If
            fDialog.InitialDirectory = sSelpath
            fDialog.Multiselect = False
            fDialog.Title = sTitle
            fDialog.Filter = sFilter
            fDialog.FilterIndex = 1
            ' Restores the process's current directory after the dialog closes, so later relative
            ' paths are not affected.
            fDialog.RestoreDirectory = True
            ' Allows a name that does not exist yet to be returned.
            fDialog.CheckFileExists = False
            fDialog.ValidateNames = False

            If fDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                sFilename = fDialog.FileName

                BrowseForFilesOrFolders = fDialog.FileName
            Else
                BrowseForFilesOrFolders = ""
            End If
            fDialog.Dispose()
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

	' ---------------------------------------------------------------------------
	' Obsolete code, can be deleted.
	' ---------------------------------------------------------------------------
	
	Public Function BrowseCallbackProcStr(ByVal hwnd As Integer, ByVal uMsg As Integer, ByVal lParam As Integer, ByVal lpData As Integer) As Integer
		Select Case uMsg
			Case 1
                ' uMsg 1 is BFFM_INITIALIZED. A wParam of 1 makes lpData a path string, while 0
                ' makes it a PIDL.
                SendMessage(hwnd, BFFM_SETSELECTIONA, 1, lpData)
		End Select
	End Function
	
	Public Function BrowseCallbackProc(ByVal hwnd As Integer, ByVal uMsg As Integer, ByVal lParam As Integer, ByVal lpData As Integer) As Integer
		Select Case uMsg
			Case 1
                SendMessage(hwnd, BFFM_SETSELECTIONA, 0, lpData)
		End Select
	End Function
	
    Public Function FARPROC(ByRef pfn As Integer) As Integer
        FARPROC = pfn
    End Function
	
	Private Function GetPIDLFromPath(ByRef sPath As String) As Integer
		
		If IsWinNT Then
			GetPIDLFromPath = SHSimpleIDListFromPath((StrConv(sPath, VbStrConv.None)))
		Else
			GetPIDLFromPath = SHSimpleIDListFromPath(sPath)
		End If
	End Function
	
	' ----------------------------
	' PURPOSE: Determine if this is NT (vs Win95)
	
	' PARAMETERS: None
	' SIDE EFFECTS: None
	' RETURNS: True if NT
	' ----------------------------
	Private Function IsWinNT() As Boolean
		Dim VerInfo As OSVERSIONINFO
		' GetVersionEx requires the structure size to be set before the call. If the call fails,
		' the result stays False.
		VerInfo.OSVSize = Len(VerInfo)
		If GetVersionEx(VerInfo) = 1 Then
			' PlatformID 2 is VER_PLATFORM_WIN32_NT.
			IsWinNT = (VerInfo.PlatformID = 2)
		End If
	End Function
	
	
	''' <summary>
	''' Sorts the rows of a two-dimensional array in place on one field. The first index is the
	''' field and the second is the row, and UBound(vec) is the highest field index. Equal bounds
	''' leave the array untouched.
	''' </summary>
	Sub QuickSortADO(ByRef vec As Object, ByRef loBound As Object, ByRef hiBound As Object, ByRef SortField As Object, ByRef SortDir As Object)
		' 13.09.2012
		' Modified since specs shows some strings to test for ASC,
		' while others checks for "ASC"
		' ---------------------------------------------------
		Dim loSwap As Object
		Dim hiSwap As Object
		Dim i As Object
		' Sort the array vec on the field "SortField"
		' Sorts ascending if "SortDir"= "ASC"
		' Sorts descending if "SortDir"= "DESC"
		' If field contains a numeric value, sorting is numeric,
		' else alphanumeric.
		' ---------------------------------------------------
		
		' Check that low and High bounds are different
		
		If Not (hiBound - loBound) = 0 Then
			' Declare an array that will temporarily hold the array data
			Dim Temp(UBound(vec)) As Object
			
			' SortDir is ByRef, so the caller's variable is uppercased too. Any value other than
			' "ASC" sorts descending.
			SortDir = UCase(SortDir)
			
			If (hiBound - loBound) = 1 Then ' Sorts an array with 2 elements
				If SortDir = "ASC" Then
					' FormatCompare(a, b) returns a as a Double only when both values are numeric,
					' otherwise as trimmed text, so comparing it against FormatCompare(b, a)
					' compares both sides the same way. For example, "10" against "9" compares as
					' 10 > 9, not as text where "10" sorts first.
					If FormatCompare(vec(SortField, loBound), vec(SortField, hiBound)) > FormatCompare(vec(SortField, hiBound), vec(SortField, loBound)) Then
						Call SwapRowsADO(vec, hiBound, loBound)
					End If
				Else
					If FormatCompare(vec(SortField, loBound), vec(SortField, hiBound)) < FormatCompare(vec(SortField, hiBound), vec(SortField, loBound)) Then
						Call SwapRowsADO(vec, hiBound, loBound)
					End If
				End If
			End If
			
			' Select the pivot element (first, last, or middle)
			
			For i = 0 To UBound(vec)
				' The middle row becomes the pivot and is swapped into loBound, while Temp keeps a
				' copy. For example, loBound 0 and hiBound 5 give row Int(2.5) = 2.
				Temp(i) = vec(i, Int((loBound + hiBound) / 2))
				vec(i, Int((loBound + hiBound) / 2)) = vec(i, loBound)
				vec(i, loBound) = Temp(i)
			Next i
			
			
			' Set both swap points
			
			loSwap = loBound + 1
			hiSwap = hiBound
			
			
			' Swap the swap points and repeat below procedure until swap points cross
			
			Do
				
				' Find out which direction to go - up or down
				
				If SortDir = "ASC" Then
					Do While (loSwap < hiSwap) And FormatCompare(vec(SortField, loSwap), Temp(SortField)) <= FormatCompare(Temp(SortField), vec(SortField, loSwap))
						' Sort ascending
						' Moves from bottom of list to top until first swap point is found
						' Swaps index data within the array
						loSwap = loSwap + 1
					Loop 
					
					' This loop has no lower bound check. It stops at loBound at the latest,
					' because that row still holds the pivot, which is never greater than itself.
					Do While FormatCompare(vec(SortField, hiSwap), Temp(SortField)) > FormatCompare(Temp(SortField), vec(SortField, hiSwap))
						' Moves from top of list to bottom until second swap point is found
						' Swaps index data within the array
						hiSwap = hiSwap - 1
					Loop 
				Else
					Do While (loSwap < hiSwap) And FormatCompare(vec(SortField, loSwap), Temp(SortField)) >= FormatCompare(Temp(SortField), vec(SortField, loSwap))
						' Sort descending
						' Moves from bottom of list to top until first swap point is found
						' Swaps index data within the array
						loSwap = loSwap + 1
					Loop 
					
					Do While FormatCompare(vec(SortField, hiSwap), Temp(SortField)) < FormatCompare(Temp(SortField), vec(SortField, hiSwap))
						' Moves from top of list to bottom until second swap point is found
						' Swaps index data within the array
						hiSwap = hiSwap - 1
					Loop 
				End If
				
				If loSwap < hiSwap Then
					' Swap only when loSwap is less than hiSwap, otherwise we'll just re-arrange the pivot point
					Call SwapRowsADO(vec, loSwap, hiSwap)
				End If

            Loop While loSwap < hiSwap
			
			For i = 0 To UBound(vec)
				' The row at hiSwap moves to loBound and the pivot row is placed at hiSwap, its
				' final position. The recursion below then leaves it out.
				vec(i, loBound) = vec(i, hiSwap)
				vec(i, hiSwap) = Temp(i)
			Next i
			
			' Ranges of a single row are not recursed into.
			If loBound < hiSwap - 1 Then
				Call QuickSortADO(vec, loBound, hiSwap - 1, SortField, SortDir)
			End If
			
			If hiSwap + 1 < hiBound Then
				Call QuickSortADO(vec, hiSwap + 1, hiBound, SortField, SortDir)
			End If
		End If
		
	End Sub
	''' <summary>
	''' Swaps every field of two rows, so records stay whole.
	''' </summary>
	Sub SwapRowsADO(ByRef ary As Object, ByRef row1 As Object, ByRef row2 As Object)
		Dim i As Object
		Dim TempStr As Object
		For i = 0 To UBound(ary)
			TempStr = ary(i, row1)
			ary(i, row1) = ary(i, row2)
			ary(i, row2) = TempStr
		Next i
	End Sub
	Function FormatCompare(ByRef sOne As Object, ByRef sTwo As Object) As Object
		' Tar seg av type- og passe på at alle sammenligninger
		' blir gjort med samme datatype
		If IsNumeric(Trim(sOne)) And IsNumeric(Trim(sTwo)) Then
			FormatCompare = CDbl(Trim(sOne))
		Else
			FormatCompare = Trim(sOne)
		End If
		
	End Function
End Module
