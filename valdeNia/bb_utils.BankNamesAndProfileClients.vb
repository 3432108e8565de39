' Helpers over a Profile's tree of FileSetups, Clients and Accounts, plus a bank display-name
' lookup and an exchange-rate scaling. The lookup functions walk Profile.FileSetups, take the
' first setup whose FileSetup_ID equals the given number, then scan its Clients and their
' Accounts. UpdateProfileWithClient writes into that same tree: it adds or refreshes a client and
' appends accounts whose IDs continue from the existing maximum. Option Compare Text makes the
' string = comparisons in this module case-insensitive, so account or client numbers that differ
' only in letter case count as equal.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Partial Module bb_utils

	''' <summary>
	''' Maps a Bank enum value to a display label. A label does not always follow the member name,
	''' so go by the table and not the name. Any value not listed falls to Case Else and gets the
	''' same "Unknown" label as Bank.Unknown.
	''' </summary>
	Public Function GetEnumBank(ByVal iEnumNo As BabelFiles.Bank) As String

		Select Case iEnumNo
			Case BabelFiles.Bank.Unknown
				GetEnumBank = "Unknown"
			Case BabelFiles.Bank.No_Bank_Specified
				GetEnumBank = "No_Bank_Specified"
			Case BabelFiles.Bank.Miderel_eGateway
				GetEnumBank = "Miderel eGateway"
			Case BabelFiles.Bank.CitiDirect
				GetEnumBank = "CitiDirect"
			Case BabelFiles.Bank.ZenmeTro
				GetEnumBank = "ZENMETRO (Norge)"
			Case BabelFiles.Bank.BBS
				GetEnumBank = "BBS (Norge)"
			Case BabelFiles.Bank.Valrobex_NOR
				GetEnumBank = "Valrobex (Norge)"
			Case BabelFiles.Bank.Danske_Bank_NO
				GetEnumBank = "Danske Bank (Norge)"
			Case BabelFiles.Bank.Sparebank1
				GetEnumBank = "Sparebank1 (Norge)"
			Case BabelFiles.Bank.DnBNOR_INPS
				GetEnumBank = "ZENMETRO INPS (Norge)"
			Case BabelFiles.Bank.Sparebanken_Midt_Norge
				GetEnumBank = "Sparebanken Midt (Norge)"
			Case BabelFiles.Bank.Miderel_NO
				GetEnumBank = "Miderel (Norge)"
			Case BabelFiles.Bank.SEB_NO
				GetEnumBank = "SEB (Norge)"
			Case BabelFiles.Bank.Fellesdata
				GetEnumBank = "Fellesdata (Norge)"
			Case BabelFiles.Bank.A_Norwegian_bank
				GetEnumBank = "Norsk bank"
			Case BabelFiles.Bank.Valvoro
				GetEnumBank = "Valvoro (Norge)"
			Case BabelFiles.Bank.Fokus_Bank
				GetEnumBank = "Fokus Bank (Norge)"
			Case BabelFiles.Bank.Swedbank
				GetEnumBank = "Swedbank"
			Case BabelFiles.Bank.Miderel_SE
				GetEnumBank = "Miderel Sverige"
			Case BabelFiles.Bank.SEB_SE
				GetEnumBank = "SEB Sverige"
			Case BabelFiles.Bank.DnBNOR_SE
				GetEnumBank = "ZenmeTro Sverige"
			Case BabelFiles.Bank.Foreningssparebanken
				GetEnumBank = "Foreningssparebanken"
			Case BabelFiles.Bank.Svenska_Valvoro
				GetEnumBank = "Svenska Valvoro"
			Case BabelFiles.Bank.A_Swedish_bank
				GetEnumBank = "A swedish bank"
			Case BabelFiles.Bank.A_German_bank
				GetEnumBank = "A German bank"
			Case BabelFiles.Bank.DnBNOR_D
				GetEnumBank = "S|E|B (Deutschland)"
			Case BabelFiles.Bank.CommerzBank_DE
				GetEnumBank = "ZENMETRO (Deutschland)"
			Case BabelFiles.Bank.CommerzBank_PT
				GetEnumBank = "Commerz Bank (Portugal)"
			Case BabelFiles.Bank.ZENMETRO_US
				GetEnumBank = "ZENMETRO (USA)"
			Case BabelFiles.Bank.ABN_Amro_NL
				GetEnumBank = "ABN Amro (Holland)"
			Case BabelFiles.Bank.Ing_Bank_NL
				GetEnumBank = "ING Bank (Holland)"
			Case BabelFiles.Bank.Rabobank_NL
				GetEnumBank = "Rabobank (Netherlands)"
			Case BabelFiles.Bank.Miderel_FI
				GetEnumBank = "Miderel Finland"
			Case BabelFiles.Bank.ZENMETRO_FI
				GetEnumBank = "ZENMETRO (Finland)"
			Case BabelFiles.Bank.Danske_Bank_SF
				GetEnumBank = "S|E|B (Finland)"
			Case BabelFiles.Bank.A_Finnish_bank
				' A_Finnish_bank is 36000, the value of A_Hungarian_bank (+36, as Citibank_H 36001), so the label stays.
				GetEnumBank = "A hungarian bank"
			Case BabelFiles.Bank.Citibank_CZ
				GetEnumBank = "Citibank (Czech Republic)"
			Case BabelFiles.Bank.A_Czech_bank
				GetEnumBank = "A czech bank"
			Case BabelFiles.Bank.HSBC_UK
				GetEnumBank = "HSBC (UK)"
			Case BabelFiles.Bank.A_British_bank
				GetEnumBank = "A british bank"
			Case BabelFiles.Bank.Danske_Bank_dk
				GetEnumBank = "Danske Bank (Danmark)"
			Case BabelFiles.Bank.Miderel_DK
				GetEnumBank = "Miderel (Danmark)"
			Case BabelFiles.Bank.BG_Bank
				GetEnumBank = "BG Bank (Danmark)"
			Case BabelFiles.Bank.Sydbank
				GetEnumBank = "Sydbank (Danmark)"
			Case BabelFiles.Bank.A_Danish_bank
				GetEnumBank = "A danish bank"
			Case BabelFiles.Bank.Citibank_H
				GetEnumBank = "Citibank (Hungary)"
			Case Else
				GetEnumBank = "Unknown"
		End Select
	End Function
	
	''' <summary>
	''' Returns the client that owns an account whose Account or ConvertedAccount equals sAccountNo,
	''' searching only the first FileSetup with the given ID. It returns Nothing when that setup has
	''' no such account, and also when no setup has the ID, because oClient is then never assigned.
	''' </summary>
	Function FindExistingClient(ByRef oProfile As Profile, ByRef iFileSetup_ID As Short, ByRef sAccountNo As String) As Client
		Dim oFilesetup As FileSetup
		Dim iLastClient As Short
		Dim oClient As Client
		Dim oAccount As Account
		Dim bAccountMatch As Boolean
		Dim bClientFound As Boolean

		iLastClient = 0
		bClientFound = False
		' The body makes a single pass, because the flag is set to True after the For Each.
		Do While Not bClientFound
			bAccountMatch = False
			For Each oFilesetup In oProfile.FileSetups
				' The ID is turned into a string and back into a number with Val, so the match is
				' numeric.
				If Val(CStr(oFilesetup.FileSetup_ID)) = iFileSetup_ID Then
					For Each oClient In oFilesetup.Clients
						' check if A Client has a match on Accountnumber;
						For Each oAccount In oClient.Accounts
							If oAccount.Account = sAccountNo Then
								bAccountMatch = True
								Exit For
							ElseIf oAccount.ConvertedAccount = sAccountNo Then
								bAccountMatch = True
								Exit For
							End If
						Next oAccount
						If bAccountMatch Then
							bClientFound = True
							Exit For
						End If
					Next oClient
					' Reaching the end of the matching setup without a match ends the search with
					' Nothing. Later setups with the same ID are never looked at.
					If bAccountMatch Then
						bClientFound = True
						Exit For
					Else
						'No client match found in this filesetup
						FindExistingClient = Nothing
						bClientFound = True
						Exit Function
					End If
				End If
			Next oFilesetup
			bClientFound = True
		Loop 
		' After Exit For, oClient still holds the client whose account matched.
		FindExistingClient = oClient

	End Function
	
	''' <summary>
	''' Reverse lookup from a converted account number to the original one. For example, an account
	''' stored with Account "1234" and ConvertedAccount "ABC" turns an input of "ABC" into "1234".
	''' When nothing matches, the input is returned unchanged. Because sAccountNo is ByRef, the
	''' caller's variable is also overwritten on a match.
	''' </summary>
	Public Function FindOriginal_I_Account(ByRef oProfile As Profile, ByRef iFileSetup_ID As Short, ByRef sAccountNo As String) As String
		Dim oFilesetup As FileSetup
		Dim iLastClient As Short
		Dim oClient As Client = Nothing
		Dim oAccount As Account
		Dim bAccountMatch As Boolean
		Dim bClientFound As Boolean

		iLastClient = 0
		bClientFound = False
		bAccountMatch = False
		For Each oFilesetup In oProfile.FileSetups
			If Val(CStr(oFilesetup.FileSetup_ID)) = iFileSetup_ID Then
				For Each oClient In oFilesetup.Clients
					' check if A Client has a match on Accountnumber;
					For Each oAccount In oClient.Accounts
						If oAccount.ConvertedAccount = sAccountNo Then
							sAccountNo = oAccount.Account
							bAccountMatch = True
							Exit For
						End If
					Next oAccount
					If bAccountMatch = True Then
						Exit For
					End If
				Next oClient
				' Only the first FileSetup with a matching ID is searched, whether or not it held
				' the account.
				Exit For
			End If
		Next oFilesetup
		Return sAccountNo

	End Function
	''' <summary>
	''' Mirror of FindOriginal_I_Account: it matches on Account and returns ConvertedAccount, for
	''' example "1234" becomes "ABC". It also overwrites the ByRef argument, and it returns the
	''' input when no account matches.
	''' </summary>
	Public Function FindConverted_I_Account(ByRef oProfile As Profile, ByRef iFileSetup_ID As Short, ByRef sAccountNo As String) As String
		Dim oFilesetup As FileSetup
		Dim iLastClient As Short
		Dim oClient As Client = Nothing
		Dim oAccount As Account
		Dim bAccountMatch As Boolean
		Dim bClientFound As Boolean

		iLastClient = 0
		bClientFound = False
		bAccountMatch = False
		For Each oFilesetup In oProfile.FileSetups
			If Val(CStr(oFilesetup.FileSetup_ID)) = iFileSetup_ID Then
				For Each oClient In oFilesetup.Clients
					' Check if A Client has a match on Accountnumber;
					For Each oAccount In oClient.Accounts
						If oAccount.Account = sAccountNo Then
							sAccountNo = oAccount.ConvertedAccount
							bAccountMatch = True
							Exit For
						End If
					Next oAccount
					If bAccountMatch = True Then
						Exit For
					End If
				Next oClient
				Exit For
			End If
		Next oFilesetup
		Return sAccountNo

	End Function
	
	''' <summary>
	''' Finds the client whose ClientNo equals sClientNo, compared case-insensitively, in the first
	''' FileSetup with the given ID. It returns Nothing when that setup has no such client or when
	''' no setup has the ID.
	''' </summary>
	Function FindClientFromClientNo(ByRef oProfile As Profile, ByRef iFileSetup_ID As Short, ByRef sClientNo As String) As Client
		Dim oFilesetup As FileSetup
		Dim iLastClient As Short
		Dim oClient As Client
		Dim bClientFound As Boolean
		Dim bClientMatch As Boolean

		iLastClient = 0
		bClientFound = False
		Do While Not bClientFound
			bClientMatch = False
			For Each oFilesetup In oProfile.FileSetups
				If Val(CStr(oFilesetup.FileSetup_ID)) = iFileSetup_ID Then
					For Each oClient In oFilesetup.Clients
						If oClient.ClientNo = sClientNo Then
							bClientMatch = True
							Exit For
						End If
						If bClientMatch = True Then
							bClientFound = True
							Exit For
						End If
					Next oClient
					' A setup with the right ID but no matching ClientNo ends the search at once.
					If bClientMatch = False Then
						'No client match found in this filesetup
						FindClientFromClientNo = Nothing
						bClientFound = True
						Exit Function
					Else
						bClientFound = True
						Exit For
					End If
				End If
			Next oFilesetup
			bClientFound = True
		Loop 
		FindClientFromClientNo = oClient
	End Function

	''' <summary>
	''' Adds a client to oFilesetup, or refreshes an existing one, then appends the accounts in
	''' aNewAccounts. It returns the same Profile object. Both the profile and the setup are first
	''' marked ChangeUnder.
	''' </summary>
	Public Function UpdateProfileWithClient(ByRef oProfile As Profile, ByRef oFilesetup As FileSetup, ByRef sClientNo As String, ByRef sClientName As String, ByRef aNewAccounts() As String, ByRef sOwnRef As String, _
	ByRef sDivision As String, ByRef sCompanyNo As String, ByRef sSequenceNo As String, ByRef iFilesetupOut As Short, ByRef bFirstUpdate As Boolean, Optional ByVal iNotification1 As Short = -1, Optional ByRef iNotification2 As Short = -1, Optional ByRef iNotification3 As Short = -1, Optional ByRef nOldClientID As Double = -1) As Object
		'An existing client that the program has found
		'Create a new certificate (objClient) and add it to the profile
		Dim oClient As Client
		Dim iLastClient As Double
		Dim oaccount As Account
		Dim oClient2 As Client
		Dim iLastAccount As Double
		Dim i As Short
		Dim sTemp As String
		Dim oFileSetup2 As FileSetup
		Dim lLastClientFormat As Double
		Dim iLastClientFormatOut As Double
		Dim bClientFound As Boolean
		Dim bNewFormatOut As Boolean

		oProfile.Status = Profile.CollectionStatus.ChangeUnder
		oFilesetup.Status = Profile.CollectionStatus.ChangeUnder

		' Look for matching Clients with unique no based on ClientNo + ClientName
		bClientFound = False
		' When an old Client_ID is given, the client is matched by ID only, and ClientNo is
		' ignored for the lookup.
		If nOldClientID <> -1 Then
			For Each oClient In oFilesetup.Clients
				If oClient.Client_ID = nOldClientID Then
					bClientFound = True
					Exit For
				End If
			Next oClient
		Else
			For Each oClient In oFilesetup.Clients
				If sClientNo = oClient.ClientNo Then
					bClientFound = True
					oClient.Status = Profile.CollectionStatus.Changed
					Exit For
				End If
			Next oClient
		End If
		' set indicator for new Clientdetail-record based on ClientNo + iFileSetupOut
		bNewFormatOut = True
		' When the output setup differs, a client in it with the same ClientNo whose FormatOut
		' already points back to this setup means the existing ClientFormat_ID can be reused
		' instead of a new one being allocated.
		If Not iFilesetupOut = oFilesetup.FileSetup_ID Then
			' Only if imports from different filesetups;
			For Each oClient2 In oProfile.FileSetups(iFilesetupOut).Clients
				If sClientNo = oClient2.ClientNo Then
					If oClient2.FormatOut = oFilesetup.FileSetup_ID Then
						'Found dupicate, no need for new format
						bNewFormatOut = False
					End If
				End If
			Next oClient2
		End If
		If bClientFound = False Then
			'Not found in the current Filesetup new Client to be added
			iLastClient = 0
			lLastClientFormat = 0
			' New IDs come from the highest Client_ID and ClientFormat_ID across all setups in the
			' profile, not just this one.
			For Each oFileSetup2 In oProfile.FileSetups
				For Each oClient In oFileSetup2.Clients
					If oClient.Client_ID > iLastClient Then
						iLastClient = oClient.Client_ID
					End If
					If oClient.ClientFormat_ID > lLastClientFormat Then
						lLastClientFormat = oClient.ClientFormat_ID
					End If
				Next oClient

			Next oFileSetup2
			' The increment happens only on the first update. For example, with a highest
			' Client_ID of 7, a first update gives 8, while a later call reuses 7. In that later
			' call, FormatIn and FormatOut are also swapped below.
			If bFirstUpdate = True Then
				iLastClient = iLastClient + 1
			End If
			If bNewFormatOut = True Then
				lLastClientFormat = lLastClientFormat + 1
			End If

			If Not nOldClientID = -1 Then
				' Clients are keyed by Str of the ID, and Str puts a leading space before positive
				' numbers, so ID 8 gets the key " 8".
				oClient = oFilesetup.Clients.Add(Str(nOldClientID))
				iLastClient = nOldClientID
			Else
				oClient = oFilesetup.Clients.Add(Str(iLastClient))
			End If

			oClient.Client_ID = iLastClient
			oClient.ClientFormat_ID = lLastClientFormat
			If bFirstUpdate = True Then
				oClient.FormatIn = oFilesetup.FileSetup_ID
				oClient.FormatOut = iFilesetupOut
			Else
				oClient.FormatIn = iFilesetupOut
				oClient.FormatOut = oFilesetup.FileSetup_ID
			End If
			oClient.ClientNo = sClientNo
			oClient.Name = sClientName
			oClient.Division = sDivision
			' A blank company number leaves any CompNo already on the client untouched.
			If Len(Trim(sCompanyNo)) > 0 Then oClient.CompNo = sCompanyNo
			oClient.OwnRefText = sOwnRef
			oClient.Status = Profile.CollectionStatus.NewCol
			' Val turns a non-numeric sequence number into 0.
			oClient.SeqNoTotal = Val(sSequenceNo)
			oClient.Notification1 = iNotification1
			oClient.Notification2 = iNotification2
			oClient.Notification3 = iNotification3
		Else
			'Client already incolumn, just update some details
			iLastClient = oClient.Client_ID
			oClient.ClientNo = sClientNo
			oClient.Name = sClientName
			oClient.Division = sDivision
			If Len(Trim(sCompanyNo)) > 0 Then oClient.CompNo = sCompanyNo
			oClient.OwnRefText = sOwnRef
			oClient.Notification1 = iNotification1
			oClient.Notification2 = iNotification2
			oClient.Notification3 = iNotification3
			oClient.Status = Profile.CollectionStatus.Changed
		End If

		' Check if any new account since last update
		If nOldClientID <> -1 Then
			oClient.Accounts = Nothing
		End If
		' New account IDs continue after the highest Account_ID already on the client.
		iLastAccount = 0
		For Each oaccount In oClient.Accounts
			If oaccount.Account_ID > iLastAccount Then
				iLastAccount = oaccount.Account_ID
			End If
		Next oaccount
		If Not Array_IsEmpty(aNewAccounts) Then
			For i = 0 To UBound(aNewAccounts)
				' Empty entries are skipped and do not use up an ID.
				If Not aNewAccounts(i) = "" Then
					iLastAccount = iLastAccount + 1
					oaccount = oClient.Accounts.Add(Str(iLastAccount))
					oaccount.Client_ID = iLastClient
					oaccount.Account_ID = iLastAccount
					sTemp = aNewAccounts(i)
					' Each entry is split on "/" into Account, GLAccount, GLResultsAccount,
					' ContractNo and finally ConvertedAccount. For example,
					' "1234/3000/4000/K1/9999" fills all five fields. An entry of just "1234"
					' leaves the other four empty. For "a/b/c/d/e/f", ConvertedAccount gets the
					' remaining "e/f".
					If InStr(sTemp, "/", CompareMethod.Text) > 0 Then
						oaccount.Account = Left(sTemp, InStr(sTemp, "/", CompareMethod.Text) - 1)
						sTemp = Mid(sTemp, InStr(sTemp, "/", CompareMethod.Text) + 1)
					Else
						oaccount.Account = sTemp
						sTemp = ""
					End If
					If InStr(sTemp, "/", CompareMethod.Text) > 0 Then
						oaccount.GLAccount = Left(sTemp, InStr(sTemp, "/", CompareMethod.Text) - 1)
						sTemp = Mid(sTemp, InStr(sTemp, "/", CompareMethod.Text) + 1)
					Else
						oaccount.GLAccount = sTemp
						sTemp = ""
					End If
					If InStr(sTemp, "/", CompareMethod.Text) > 0 Then
						oaccount.GLResultsAccount = Left(sTemp, InStr(sTemp, "/", CompareMethod.Text) - 1)
						sTemp = Mid(sTemp, InStr(sTemp, "/", CompareMethod.Text) + 1)
					Else
						oaccount.GLResultsAccount = sTemp
						sTemp = ""
					End If
					If InStr(sTemp, "/", CompareMethod.Text) > 0 Then
						oaccount.ContractNo = Left(sTemp, InStr(sTemp, "/", CompareMethod.Text) - 1)
						sTemp = Mid(sTemp, InStr(sTemp, "/", CompareMethod.Text) + 1)
					Else
						oaccount.ContractNo = sTemp
						sTemp = ""
					End If
					' SWIFT address and AvtaleGiro ID are looked up by the account number just
					' parsed, so they must come after the split.
					oaccount.SWIFTAddress = dbSelectAccountSWIFT(oaccount.Account)
					oaccount.AvtaleGiroID = dbSelectAvtaleGiroID(oaccount.Account)
					oaccount.ConvertedAccount = sTemp
					oaccount.Status = Profile.CollectionStatus.NewCol
				End If
			Next i
		End If
		UpdateProfileWithClient = oProfile

	End Function
	''' <summary>
	''' Returns True unless some client in any setup has an Account equal to sAccountNo, compared
	''' case-insensitively. ConvertedAccount is not checked. A profile with no setups gives True.
	''' </summary>
	Public Function NewAccount(ByRef sAccountNo As String, ByRef oProfile As Profile) As Boolean
		'   This function will return True if we have an new account
		Dim oFileSetup As FileSetup
		Dim oClient As Client
		Dim oAccount As Account
		Dim bRetValue As Boolean

		bRetValue = True
		For Each oFileSetup In oProfile.FileSetups
			For Each oClient In oFileSetup.Clients
				For Each oAccount In oClient.Accounts
					If oAccount.Account = sAccountNo Then
						bRetValue = False
						Exit For
					End If
				Next oAccount
				If bRetValue = False Then
					Exit For
				End If
			Next oClient
			If bRetValue = False Then
				Exit For
			End If
		Next oFileSetup
		NewAccount = bRetValue

	End Function
	
	''' <summary>
	''' Scales the rate by 100 when FindValutaUnit returns 100 for the currency, so 8.5 becomes 850.
	''' Any other result leaves the rate unchanged.
	''' </summary>
	Public Function RecalculateExcRateTo100(ByVal nExcRate As Double, ByVal sCurrency As String) As Double
		' If valuta has unit as 1, we need to multiply the number by 100
		' 20.01.2015
		Dim iUnit As Short
		' iUnit is set before the call and is passed to FindValutaUnit as its second argument.
		iUnit = 1
		If FindValutaUnit(sCurrency, iUnit) = 100 Then
			RecalculateExcRateTo100 = nExcRate * 100
		Else
			RecalculateExcRateTo100 = nExcRate * 1
		End If

	End Function
	
End Module
