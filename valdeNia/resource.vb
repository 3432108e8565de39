Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

''' <summary>
''' Keeps state between calls, so a process holds one imported file name, one setup ID and one
''' account-lookup session at a time.
''' </summary>
Module resource
#Region "Variable declarations"
    Dim sFilenameIn As String
    Dim iCurrentFileSetup_ID As Short
    Dim sI_AccountIn As String
    Dim bMultiFiles As Boolean
    Dim iClientIndex As Short
    Dim bAccountFound As Boolean
    Dim iLastFileSetup_ID As Short
    Dim iFileSetupOut As Short
#End Region

	''' <summary>
	''' sInString is ByRef, so the caller's variable is stripped too. Only the space character is
	''' removed, not tabs. The loop stops once the text is down to one character, so both " " and "
	''' " come back as " ".
	''' </summary>
	Function RemoveSpaces(ByRef sInString As String) As String
		'Purpose     : Remove spaces in inString
		'Arguments   : InString - string to be treated
		'Outputs     : Return value - string without spaces
		'Called By   : Various
		
		
		Dim iPosition As Short
		Dim iPosCounter As Short

		iPosCounter = 1
		' Starting above zero makes the loop body run at least once. iPosCounter stays 1, so every
		' search restarts at the first character.
		iPosition = 1
		'Set the starting position of the counter
		Do While iPosition > 0 And Len(sInString) > 1
			'Find the first occurance of a space within the string
			iPosition = InStr(iPosCounter, sInString, Space(1), CompareMethod.Text)
			If iPosition > 0 Then
				'Cut out the space and continue with the rest of the string
				sInString = Left(sInString, iPosition - 1) & Mid(sInString, iPosition + 1)
			End If
		Loop 
		'Return inString without spaces
		RemoveSpaces = sInString
	End Function
	
    ''' <summary>
    ''' sVariable is ByRef and is changed when padding is added. Short values are padded on the
    ''' right: "12", 5, "0" gives "12000". Longer values keep the rightmost characters: "12345", 3
    ''' gives "345". Only the first character of sType is used.
    ''' </summary>
    Function PadLine(ByRef sVariable As String, ByRef iLength As Short, ByRef sType As String) As String
		'Purpose: Makes sure that the string is the correct length
		'         by adding ZERO (0) or SPACE ( ) to the right side
		'         of the string.
		'Arguments: Variable (string) to be treated
		'           Length of returned variable
		'           Padtype (the character to pad with, "0" for numeric and " " for alphanumeric)
		
		'Checks if the variable is shorter than the length
		If Len(sVariable) < iLength Then
			'Still short. Add some ZEROs or SPACEs
			sVariable = sVariable & New String(CChar(sType), iLength)
			'Returns a chopped variable
			PadLine = Left(sVariable, iLength)
		Else
			'Correct length or longer. Returns the correct
			'number of caracters, starting from the right
			PadLine = Right(sVariable, iLength)
		End If
		
	End Function
	
    Public Function bbGetStateBankCode(ByRef sInCode As String, ByRef sCountryCode As String, Optional ByRef sFormat As String = "", Optional ByRef sPayType As String = "") As String
        'Purpose: To translate the Babel statebankcodes to the statebankcodes
        '         used for the different countries
        Dim sTmpBankCode As String = ""
        ' The country code is compared in upper case, so "no" and "NO" act alike. Any country
        ' other than NO or SE gives "".
        Dim sOrigCountryCode As String = UCase(sCountryCode)

        Select Case sOrigCountryCode
            ' For NO, known codes pass through unchanged and any other code becomes "14".
            Case "NO"
                Select Case sInCode
                    Case "10"
                        sTmpBankCode = "10" 'Individual payment
                    Case "11"
                        sTmpBankCode = "11" 'payment in kroner with notification
                    Case "12"
                        sTmpBankCode = "12" 'payment in kroner without notification
                    Case "13"
                        sTmpBankCode = "13" 'Offline BBS-transfer
                    Case "14"
                        sTmpBankCode = "14" 'Salary BBS-transfer
                    Case "15"
                        sTmpBankCode = "15" 'General transfer payment
                    Case "20"
                        sTmpBankCode = "20" 'Standing payment with inst.ID
                    Case "21"
                        sTmpBankCode = "21" 'Standing payment without inst.ID
                    Case "22"
                        sTmpBankCode = "22" 'Standing payment with e-giro
                    Case "23"
                        sTmpBankCode = "23" 'Cash payement (Girokonto)
                    Case "24"
                        sTmpBankCode = "24" 'Cash payement without inst.ID
                    Case "25"
                        sTmpBankCode = "25" 'Giro (withdrawal)
                    Case "40"
                        sTmpBankCode = "40" 'Withdraw
                    Case "44"
                        sTmpBankCode = "44" 'Taxes
                    Case "46"
                        sTmpBankCode = "46" 'Internetus payment
                    Case "48"
                        sTmpBankCode = "48" 'Common payment
                    Case "60"
                        sTmpBankCode = "60" 'Debittering authorization
                    Case "61"
                        sTmpBankCode = "61" 'Debittering payment
                    Case "62"
                        sTmpBankCode = "62" 'Standing debittering
                    Case "63"
                        sTmpBankCode = "63" 'Offline Debitering / BBS-charge
                    Case "64"
                        sTmpBankCode = "64" 'Leasing payment
                    Case "65"
                        sTmpBankCode = "65" 'E-giro Invoice
                    Case "66"
                        sTmpBankCode = "66" 'BIV
                    Case "67"
                        sTmpBankCode = "67" 'BIV-solidarity
                    Case "68"
                        sTmpBankCode = "68" 'AvtaleGiro
                    Case "69"
                        sTmpBankCode = "69" 'LEK-invoice
                    Case "70"
                        sTmpBankCode = "70" 'Common mandatory debitting
                    Case "90"
                        sTmpBankCode = "90" 'Free text
                    Case "91"
                        sTmpBankCode = "91" 'Credit notice
                    Case Else
                        sTmpBankCode = "14" 'Dummy-code
                End Select
            ' For SE, several Babel codes share one bank code, so this mapping cannot be reversed.
            ' Any other code becomes "101".
            Case "SE"
                Select Case sInCode
                    Case "10"
                        sTmpBankCode = "101" 'Betalning till bankgirokonto med inst. ID
                    Case "11"
                        sTmpBankCode = "101" 'Betalning till bankgirokonto utan inst. ID
                    Case "12"
                        sTmpBankCode = "101" 'BGC med post
                    Case "13"
                        sTmpBankCode = "101" 'BGC med e-giro
                    Case "14"
                        sTmpBankCode = "101" 'Internetbetalning
                    Case "15"
                        sTmpBankCode = "122" 'utbetalning till bankgirokonto
                    Case "20"
                        sTmpBankCode = "223" 'Insättning lg
                    Case "21"
                        sTmpBankCode = "130" 'utbetalning till BG
                    Case "22"
                        sTmpBankCode = "223"
                    Case "23"
                        sTmpBankCode = "223"
                    Case "24"
                        sTmpBankCode = "173"
                    Case "25"
                        sTmpBankCode = "101"
                    Case "40"
                        sTmpBankCode = "101"
                    Case "44"
                        sTmpBankCode = "101" ' - The bank takes care of this. No need for new transtate
                    Case "46"
                        sTmpBankCode = "423" 'Bankgirobetalning IB medd
                    Case "48"
                        sTmpBankCode = "793" 'Enskild utbetalning
                    Case "60"
                        sTmpBankCode = "683" 'Enskild insättning
                    Case "61"
                        sTmpBankCode = "793" 'Enskild dragning
                    Case "62"
                        sTmpBankCode = "793" 'Enskild dragning
                    Case "63"
                        sTmpBankCode = "793" 'Enskild dragning
                    Case "64"
                        sTmpBankCode = "793" 'Enskild dragning
                    Case "65"
                        sTmpBankCode = "793" 'Enskild dragning
                    Case "66"
                        sTmpBankCode = "793" 'Enskild dragning
                    Case "67"
                        sTmpBankCode = "793" 'Enskild dragning
                    Case "68"
                        sTmpBankCode = "793" 'Enskild dragning
                    Case "69"
                        sTmpBankCode = "793" 'Enskild dragning
                    Case "70"
                        sTmpBankCode = "793" 'Enskild dragning
                    Case "90"
                        sTmpBankCode = "560" 'Inbetald leverantörsfaktura
                    Case "91"
                        sTmpBankCode = "560" 'Inbetald leverantörsfaktura
                    Case "100"
                        sTmpBankCode = "462" 'Postgirobetalning med meddelande
                    Case "410"
                        sTmpBankCode = "410" 'Kortbeloppet reserverat
                    Case "440"
                        sTmpBankCode = "440" 'Utbetalning miniutdrag IDT
                    Case "442"
                        sTmpBankCode = "442" 'Återföring, miniutdrag IDT
                    Case Else
                        sTmpBankCode = "101" 'Dummy-code
                End Select
            Case Else
                sTmpBankCode = ""
        End Select


        bbGetStateBankCode = sTmpBankCode

    End Function


    ''' <summary>
    ''' Setter and getter in one. A non-empty name replaces the stored one, while an empty or
    ''' missing argument only reads it.
    ''' </summary>
    Public Function FilenameImported(Optional ByRef sFilename As String = "") As String
        'Will get sent from the import format
        'Is used in connection with rejected payments and CREMUL
        'will not be set by these rutines


        If sFilename <> "" Then
            sFilenameIn = sFilename
        End If

        FilenameImported = sFilenameIn

    End Function
    ''' <summary>
    ''' Nothing for a Short is 0, so 0 can never be stored. Passing 0 or no argument just reads the
    ''' current ID, which is 0 until set.
    ''' </summary>
    Public Function FileSetup_ID(Optional ByRef iFileSetup_ID As Short = Nothing) As Short
        'Will get sent from the import format
        'Is used in connection with rejected payments and CREMUL
        'will not be set by these rutines

        If iFileSetup_ID <> Nothing Then
            iCurrentFileSetup_ID = iFileSetup_ID
        End If

        FileSetup_ID = iCurrentFileSetup_ID

    End Function
    Public Function CheckAccountNo(ByRef sI_AccountNo As String, ByRef sOwnRef As String, ByRef oProfile As Profile, Optional ByRef bGetMultiFiles As Boolean = False) As Short
        Dim oClient As Client
        Dim oaccount As Account
        Dim bNewAccountFound As Boolean
        Dim bFirstTime As Boolean
        Dim sErrorString As String

        'PURPOSE: When creating payments, you do not know wich client/client no the
        ' payment belongs to. You get a returnstring with Account information in the accounting
        ' system and are to identify what bank account and what fileconfiguration and
        ' what clientNo (the client no and format of the bank) to use to build the transaction.

        ' If you use more than one account in the accounting system, the structure differs.
        '   There must be a 1-1 coherence between account no in the bank and the accounting system.
        '   That is; Bank account 12345 can only be converted to an accounting system account 2900.
        '   Another bank account to 2940 can not be converted to the same account ->2900.

        ' Assume all accounts stored in your FileSetups, Client, Accounts is the ACCOUNTS
        ' you will recieve back from the accounting system.
        ' This assumption gives the following:

        ' First accountno found stores:
        '   ClientNo
        '   FileSetupNo FileSetupOut
        '   Format FileSetupOut
        ' We assume that all transactions will be found within the same clientNo,
        ' towards the same FileSetupOut and same Format.
        ' When a new account is found, check if the Client has changed, FileSetupOut has changed AND
        ' Format has changed. If any of these have changed, store the changes.

        If sI_AccountNo = "@XYZ" Then
            sI_AccountIn = ""
            Return 0
        End If

        ' This query path reads bMultiFiles only and leaves the session state as it is.
        If bGetMultiFiles Then
            Return CShort(bMultiFiles)

        Else
            ' An empty sI_AccountIn marks the first account of a session. If that account is in no
            ' client, sI_AccountIn stays empty and a non-empty account number falls through to the
            ' search below.
            If sI_AccountIn = "" Then
                'First account
                bMultiFiles = False
                bFirstTime = True
                iClientIndex = -1
                iFileSetupOut = -1
                bAccountFound = False
                ' FileSetup_ID() with no argument reads the ID stored by the import, so it must be
                ' set before this is called.
                For Each oClient In oProfile.FileSetups(FileSetup_ID()).Clients
                    For Each oaccount In oClient.Accounts
                        If oaccount.Account = sI_AccountNo Then
                            bAccountFound = True
                        End If
                    Next oaccount
                    If bAccountFound Then
                        iClientIndex = oClient.Index
                        sI_AccountIn = sI_AccountNo
                        ' A FileSetupOut on the setup wins. -1 means none is set, and then the
                        ' client's FormatOut or FormatIn is used depending on
                        ' FromAccountingSystem.
                        If oProfile.FileSetups(FileSetup_ID()).FileSetupOut <> -1 Then
                            iFileSetupOut = oProfile.FileSetups(FileSetup_ID()).FileSetupOut
                        Else
                            If oProfile.FileSetups(FileSetup_ID()).FromAccountingSystem Then
                                iFileSetupOut = oClient.FormatOut
                            Else
                                iFileSetupOut = oClient.FormatIn
                            End If
                        End If
                        iLastFileSetup_ID = iFileSetupOut
                        Exit For
                    End If
                Next oClient
            End If

            ' The same account as the stored one skips all searching and returns the cached
            ' iLastFileSetup_ID.
            If sI_AccountNo <> sI_AccountIn Then
                'We are looking for a new account for which we do not know the format or FileSetup
                bAccountFound = False
                bNewAccountFound = True

                ' With a fixed FileSetupOut every account is accepted, even one found in no
                ' client, so the search and the error below are skipped. iClientIndex keeps its
                ' old value in that case.
                If oProfile.FileSetups(FileSetup_ID()).FileSetupOut <> -1 Then
                    For Each oClient In oProfile.FileSetups(FileSetup_ID()).Clients
                        For Each oaccount In oClient.Accounts
                            If sI_AccountNo = oaccount.Account Then
                                bAccountFound = True
                                sI_AccountIn = sI_AccountNo
                                iClientIndex = oClient.Index
                                Exit For
                            End If
                        Next oaccount
                        If bAccountFound Then
                            Exit For
                        End If
                    Next oClient
                    If Not bAccountFound Then
                        bAccountFound = True
                        sI_AccountIn = sI_AccountNo
                    End If
                    iFileSetupOut = oProfile.FileSetups(FileSetup_ID()).FileSetupOut
                    If oProfile.FileSetups(FileSetup_ID()).FileSetupOut = iLastFileSetup_ID Then
                        If oProfile.FileSetups(FileSetup_ID()).FileSetupOut <> 0 Then
                            ' A "§" in the output file name marks output split over several files.
                            ' This checks the output setup's name, while the check further down
                            ' uses the input setup's name.
                            If InStr(oProfile.FileSetups(iFileSetupOut).FileNameOut1, "§", CompareMethod.Text) <> 0 Then
                                bMultiFiles = True
                            End If
                            iLastFileSetup_ID = iFileSetupOut
                        Else
                            If bFirstTime Then
                                iLastFileSetup_ID = iFileSetupOut
                            Else
                                iLastFileSetup_ID = iFileSetupOut
                            End If
                        End If
                    Else
                        If bFirstTime Then
                            iLastFileSetup_ID = iFileSetupOut
                        Else
                            iLastFileSetup_ID = iFileSetupOut
                        End If
                    End If
                End If

                ' Reached only when the setup has no fixed FileSetupOut (-1). sI_AccountIn is not
                ' updated here, so a repeat of this account runs the search again.
                If Not bAccountFound Then
                    For Each oClient In oProfile.FileSetups(FileSetup_ID()).Clients
                        For Each oaccount In oClient.Accounts
                            If oaccount.Account = sI_AccountNo Then
                                bAccountFound = True
                            End If
                        Next oaccount
                        If bAccountFound Then
                            ' The same client as before keeps the current output setup.
                            If oClient.Index = iClientIndex Then
                                Exit For
                            End If
                            iClientIndex = oClient.Index
                            ' A client with another FormatOut means the batch needs more than one
                            ' output file. Later accounts are then compared against this new
                            ' format.
                            If oClient.FormatOut <> iLastFileSetup_ID Then
                                bMultiFiles = True
                                iLastFileSetup_ID = oClient.FormatOut
                                Exit For
                            End If
                            If InStr(oProfile.FileSetups(FileSetup_ID()).FileNameOut1, "§", CompareMethod.Text) <> 0 Then
                                bMultiFiles = True
                            End If
                            Exit For
                        End If
                    Next oClient
                End If

                ' The user sees a blocking message box, and 0 is returned as the setup ID.
                If Not bAccountFound Then
                    sErrorString = LRS(15107, sI_AccountNo, Nothing, Nothing)
                    MsgBox(sErrorString, MsgBoxStyle.Critical, "PARSE ERROR")
                    iLastFileSetup_ID = 0
                End If
            End If

        End If

        'Return last values stored
        Return iLastFileSetup_ID
    End Function
End Module
