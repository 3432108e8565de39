' Maps bank enum values to display names, looks up clients and accounts inside a profile, adds or
' updates a client with its accounts, and scales exchange rates. Every lookup walks the same tree:
' Profile.FileSetups, then each FileSetup's Clients, then each Client's Accounts, choosing the
' setup whose FileSetup_ID has the requested numeric value. UpdateProfileWithClient changes the
' profile passed in: it sets status codes, gives new clients and accounts IDs one above the
' current maximum, and splits slash-separated account strings into account fields.
' FindOriginal_I_Account and FindConverted_I_Account translate between an account's Account and
' ConvertedAccount values and also write the result back into the caller's ByRef argument.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia
Imports valdeNia.Tools
Imports vbLog
Imports System.Math
Imports vblib = vbBabel.DotNetLibrary
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Security
Partial Module bb_utils

    Private d As System.Security.Cryptography.X509Certificates.X509Certificate2

    ''' <summary>
    ''' Returns a fixed display text for each listed Bank value. The text is written per case and is
    ''' not built from the member name, so DnBNOR_SE, for example, yields "ZenmeTro Sverige".
    ''' </summary>
    Function GetEnumBank(ByVal iEnumNo As valdeNia.BabelFiles.Bank) As String
        Select Case iEnumNo
            Case valdeNia.BabelFiles.Bank.Unknown
                GetEnumBank = "Unknown"
            Case valdeNia.BabelFiles.Bank.No_Bank_Specified
                GetEnumBank = "No_Bank_Specified"
            Case valdeNia.BabelFiles.Bank.Miderel_NO
                GetEnumBank = "Miderel eGateway"
            Case valdeNia.BabelFiles.Bank.Citibank
                GetEnumBank = "CitiDirect"
            Case valdeNia.BabelFiles.Bank.ZENMETRO_US
                GetEnumBank = "ZENMETRO (USA)"
            Case valdeNia.BabelFiles.Bank.ABN_Amro_NL
                GetEnumBank = "ABN Amro (Holland)"
            Case valdeNia.BabelFiles.Bank.ING_Bank_NL
                GetEnumBank = "ING Bank (Holland)"
            Case valdeNia.BabelFiles.Bank.Rabobank_NL
                GetEnumBank = "Rabobank (Netherlands)"
            Case valdeNia.BabelFiles.Bank.CommerzBank_DE
                GetEnumBank = "Commerz Bank (Portugal)"
            Case valdeNia.BabelFiles.Bank.Miderel_FI
                GetEnumBank = "Miderel Finland"
            Case valdeNia.BabelFiles.Bank.ZenmeTro_FI
                GetEnumBank = "ZENMETRO (Finland)"
            Case valdeNia.BabelFiles.Bank.SEB_Finland
                GetEnumBank = "S|E|B (Finland)"
            Case valdeNia.BabelFiles.Bank.Citibank_HU
                GetEnumBank = "A hungarian bank"
            Case valdeNia.BabelFiles.Bank.Citi_Bank_Hungary
                GetEnumBank = "Citibank (Hungary)"
            Case valdeNia.BabelFiles.Bank.Citibank_CZ
                GetEnumBank = "A czech bank"
            Case valdeNia.BabelFiles.Bank.Citibank_CSOB
                GetEnumBank = "Citibank (Czech Republic)"
            Case valdeNia.BabelFiles.Bank.HSBC_UK
                GetEnumBank = "A british bank"
            Case valdeNia.BabelFiles.Bank.HSBC_Finans_UK
                GetEnumBank = "HSBC (UK)"
            Case valdeNia.BabelFiles.Bank.Danske_Bank_DK
                GetEnumBank = "A danish bank"
            Case valdeNia.BabelFiles.Bank.Danske_Bank_Denmark
                GetEnumBank = "Danske Bank (Danmark)"
            Case valdeNia.BabelFiles.Bank.Miderel_DK
                GetEnumBank = "Miderel (Danmark)"
            Case valdeNia.BabelFiles.Bank.BG_Bank
                GetEnumBank = "BG Bank (Danmark)"
            Case valdeNia.BabelFiles.Bank.Sydbank
                GetEnumBank = "Sydbank (Danmark)"
            Case valdeNia.BabelFiles.Bank.A_Swedish_bank
                GetEnumBank = "A swedish bank"
            Case valdeNia.BabelFiles.Bank.Svenska_Valvoro
                GetEnumBank = "Svenska Valvoro"
            Case valdeNia.BabelFiles.Bank.Miderel_SE
                GetEnumBank = "Miderel Sverige"
            Case valdeNia.BabelFiles.Bank.SEB_SE
                GetEnumBank = "SEB Sverige"
            Case valdeNia.BabelFiles.Bank.Foreningssparebanken
                GetEnumBank = "Foreningssparebanken"
            Case valdeNia.BabelFiles.Bank.DnBNOR_SE
                GetEnumBank = "ZenmeTro Sverige"
            Case valdeNia.BabelFiles.Bank.A_Norwegian_bank
                GetEnumBank = "Norsk bank"
            Case valdeNia.BabelFiles.Bank.ZenmeTro
                GetEnumBank = "ZENMETRO (Norge)"
            Case valdeNia.BabelFiles.Bank.MiderelNO
                GetEnumBank = "Miderel (Norge)"
            Case valdeNia.BabelFiles.Bank.Valrobex_NOR
                GetEnumBank = "Valrobex (Norge)"
            Case valdeNia.BabelFiles.Bank.Valvoro
                GetEnumBank = "Valvoro (Norge)"
            Case valdeNia.BabelFiles.Bank.Fokus_Bank
                GetEnumBank = "Fokus Bank (Norge)"
            Case valdeNia.BabelFiles.Bank.SEB_NO
                GetEnumBank = "SEB (Norge)"
            Case valdeNia.BabelFiles.Bank.Danske_Bank_NO
                GetEnumBank = "Danske Bank (Norge)"
            Case valdeNia.BabelFiles.Bank.Sparebank1
                GetEnumBank = "Sparebank1 (Norge)"
            Case valdeNia.BabelFiles.Bank.Sparebanken_Midt_Norge
                GetEnumBank = "Sparebanken Midt (Norge)"
            Case valdeNia.BabelFiles.Bank.BBS
                GetEnumBank = "BBS (Norge)"
            Case valdeNia.BabelFiles.Bank.Fellesdata
                GetEnumBank = "Fellesdata (Norge)"
            Case valdeNia.BabelFiles.Bank.DnBNOR_INPS
                GetEnumBank = "ZENMETRO INPS (Norge)"
            Case valdeNia.BabelFiles.Bank.Swedbank
                GetEnumBank = "Swedbank"
            Case valdeNia.BabelFiles.Bank.A_German_bank
                GetEnumBank = "A German bank"
            Case valdeNia.BabelFiles.Bank.SEB_DE
                GetEnumBank = "S|E|B (Deutschland)"
            Case valdeNia.BabelFiles.Bank.DnBNOR_D
                GetEnumBank = "ZENMETRO (Deutschland)"
            ' Values with no case of their own, including any members added to the enum later, get
            ' the same "Unknown" text as Bank.Unknown.
            Case Else
                GetEnumBank = "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' Searches only the file setup whose ID matches and returns the first client that has an
    ''' account whose Account or ConvertedAccount equals sAccountNo. If no setup has that ID,
    ''' oClient is never assigned and the function returns Nothing.
    ''' </summary>
    Function FindExistingClient(ByRef oProfile As Profile, ByRef iFileSetup_ID As Short, ByRef sAccountNo As String) As Client
        ' Return the client owning the account, or Nothing

        Dim oClient As Client = Nothing
        Dim ofilesetup As FileSetup
        Dim oaccount As valdeNia.Account
        Dim bFound, bExit As Boolean

        bExit = False
        ' This loop makes one pass only, because bExit is set True after the setup loop in every
        ' case. It exists so that Exit Do has a target.
        Do While Not bExit
            bFound = False
            For Each ofilesetup In oProfile.FileSetups
                ' Val turns FileSetup_ID into a number before comparing, so a setup whose ID reads
                ' "3" matches iFileSetup_ID 3.
                If Val(ofilesetup.FileSetup_ID) = iFileSetup_ID Then

                    ' Then we have to find the client as well !
                    For Each oClient In ofilesetup.Clients
                        For Each oaccount In oClient.Accounts
                            If oaccount.Account = sAccountNo Then
                                bFound = True
                                ' This Exit For leaves only the account loop. The bFound test
                                ' below then stops the client loop.
                                Exit For
                            End If
                            ' New 07.02.06
                            If oaccount.ConvertedAccount = sAccountNo Then
                                ' Matching ConvertedAccount as well lets the client be found from
                                ' either form of the account number.
                                bFound = True
                                Exit For
                            End If
                        Next oaccount
                        If bFound Then
                            bExit = True
                            Exit For
                        End If
                    Next oClient

                    If Not bFound = True Then
                        '11.11.2009 - Added oClient = Nothing
                        oClient = Nothing
                        bExit = True
                        Exit Do
                    Else
                        bExit = True
                        ' Only the first setup with a matching ID is searched. Setups after it are
                        ' never examined.
                        Exit For ' there is only one filesetup with the given id
                    End If

                End If
            Next ofilesetup
            bExit = True
        Loop
        FindExistingClient = oClient

    End Function
    ''' <summary>
    ''' Looks in the matching setup for an account whose ConvertedAccount equals sAccountNo and
    ''' returns that account's Account. If nothing matches, the input comes back unchanged. Because
    ''' sAccountNo is ByRef and is assigned here, the caller's variable is replaced as well.
    ''' </summary>
    Public Function FindOriginal_I_Account(ByRef oProfile As Profile, ByRef iFileSetup_ID As Short, ByRef sAccountNo As String) As String

        Dim oClient As Client = Nothing
        Dim ofilesetup As FileSetup
        Dim oaccount As valdeNia.Account
        Dim bFound, bExit As Boolean

        bExit = False
        bFound = False

        For Each ofilesetup In oProfile.FileSetups
            If Val(ofilesetup.FileSetup_ID) = iFileSetup_ID Then

                ' Then we have to find the client as well !
                For Each oClient In ofilesetup.Clients
                    For Each oaccount In oClient.Accounts
                        If oaccount.ConvertedAccount = sAccountNo Then
                            sAccountNo = oaccount.Account
                            bFound = True
                            Exit For
                        End If
                    Next oaccount
                    If bFound Then
                        Exit For
                    End If
                Next oClient
                ' Leaves the setup loop after the first setup with the ID, whether or not a match
                ' was found there.
                Exit For
            End If
        Next ofilesetup

        FindOriginal_I_Account = sAccountNo

    End Function
    ''' <summary>
    ''' Works in the opposite direction to FindOriginal_I_Account: it matches on Account and returns
    ''' ConvertedAccount. It also overwrites the caller's ByRef sAccountNo, and it leaves the value
    ''' untouched when nothing matches.
    ''' </summary>
    Public Function FindConverted_I_Account(ByRef oProfile As Profile, ByRef iFileSetup_ID As Short, ByRef sAccountNo As String) As String

        Dim oClient As Client = Nothing
        Dim ofilesetup As FileSetup
        Dim oaccount As valdeNia.Account
        Dim bFound, bExit As Boolean

        bExit = False
        bFound = False

        For Each ofilesetup In oProfile.FileSetups
            If Val(ofilesetup.FileSetup_ID) = iFileSetup_ID Then

                ' Then we have to find the client as well !
                For Each oClient In ofilesetup.Clients
                    For Each oaccount In oClient.Accounts
                        If oaccount.Account = sAccountNo Then
                            sAccountNo = oaccount.ConvertedAccount
                            bFound = True
                            Exit For
                        End If
                    Next oaccount
                    If bFound Then
                        Exit For
                    End If
                Next oClient
                Exit For
            End If
        Next ofilesetup

        FindConverted_I_Account = sAccountNo

    End Function
    ''' <summary>
    ''' Follows the same search pattern as FindExistingClient, but compares ClientNo exactly instead
    ''' of account numbers. It returns Nothing when the setup has no client with that number or when
    ''' no setup has the ID.
    ''' </summary>
    Public Function FindClientFromClientNo(ByRef oProfile As Profile, ByRef iFileSetup_ID As Short, ByRef sClientNo As String) As Client
        ' Return the client with the given client number, or Nothing

        Dim oClient As Client = Nothing
        Dim ofilesetup As FileSetup
        Dim bFound, bExit As Boolean

        bExit = False
        Do While Not bExit
            bFound = False
            For Each ofilesetup In oProfile.FileSetups
                If Val(ofilesetup.FileSetup_ID) = iFileSetup_ID Then


                    ' Then we have to find the client as well !
                    For Each oClient In ofilesetup.Clients

                        If oClient.ClientNo = sClientNo Then
                            bFound = True
                            Exit For
                        End If

                        If bFound Then
                            bExit = True
                            Exit For
                        End If

                    Next oClient

                    If Not bFound = True Then
                        ' not existing client
                        oClient = Nothing '28.01.2010
                        bExit = True
                        Exit Do
                    Else
                        bExit = True
                        Exit For ' there is only one filesetup with the given id
                    End If

                End If
            Next ofilesetup
            bExit = True
        Loop
        FindClientFromClientNo = oClient

    End Function
    ''' <summary>
    ''' Finds an existing client in oFilesetup or adds a new one, copies the given client fields
    ''' onto it, and then appends one account for each non-empty entry in aNewAccounts. The profile
    ''' and the setup are set to Status 2 first. The same profile object is returned, typed as
    ''' Object.
    ''' </summary>
    Public Function UpdateProfileWithClient(ByRef oProfile As Profile, ByRef oFilesetup As FileSetup, ByRef sClientNo As String, ByRef sClientName As String, ByRef aNewAccounts() As String, ByRef sOwnRef As String, ByRef sDivision As String, ByRef sCompanyNo As String, ByRef sSequenceNo As String, ByRef iFilesetupOut As Short, ByRef bFirstUpdate As Boolean, Optional ByVal iNotification1 As Short = -1, Optional ByRef iNotification2 As Short = -1, Optional ByRef iNotification3 As Short = -1, Optional ByRef nOldClientID As Double = -1) As Object

        Dim iAccount_ID As Double
        Dim oClient As Client
        Dim oClientOut As Client
        Dim oaccount As valdeNia.Account
        Dim iClient_ID As Double
        Dim iClientFormat_ID As Double
        Dim bFound As Boolean
        Dim iCount As Short
        Dim sRestAccount As String
        Dim oFilesetup2 As FileSetup
        Dim bSetStatusFilesetup As Boolean 'XNET 06.01.2011
        oProfile.Status = 2 ' change ?
        oFilesetup.Status = 2

        bFound = False

        ' When nOldClientID is supplied, the client is matched only by Client_ID and ClientNo is
        ' ignored. Its Status is set to 3 later, in the update branch.
        If nOldClientID <> -1 Then
            'Check if the client already is included in the company
            For Each oClient In oFilesetup.Clients
                If oClient.Client_ID = nOldClientID Then
                    bFound = True
                    Exit For
                End If

            Next oClient

        Else
            For Each oClient In oFilesetup.Clients

                If sClientNo = oClient.ClientNo Then
                    bFound = True
                    oClient.Status = 3
                    Exit For
                End If

            Next oClient
        End If

        ' The check below leaves bSetStatusFilesetup True unless it finds a counterpart client in
        ' the out setup. That flag decides whether a new ClientFormat_ID is taken.
        bSetStatusFilesetup = True ' XNET 06.01.2011

        'Check if the client already is included in the out filesetup
        If Not iFilesetupOut = oFilesetup.FileSetup_ID Then
            ' The FileSetups collection is indexed directly with iFilesetupOut. This check is
            ' skipped when the out setup is the same as oFilesetup.
            For Each oClientOut In oProfile.FileSetups(iFilesetupOut).Clients

                If sClientNo = oClientOut.ClientNo Then
                    ' If the out setup already has a client with the same number whose FormatOut
                    ' points back to this setup, the new client keeps the current maximum
                    ' ClientFormat_ID instead of taking the next one.
                    If oClientOut.FormatOut = oFilesetup.FileSetup_ID Then
                        bSetStatusFilesetup = False
                    End If
                End If

            Next oClientOut
        End If

        If Not bFound Then

            iClient_ID = 0
            iClientFormat_ID = 0

            ' The maxima are taken across every setup in the profile, not only oFilesetup. For
            ' example, if the existing clients have Client_IDs 3 and 7 in different setups,
            ' iClient_ID becomes 7, and then 8 when bFirstUpdate is True.
            For Each oFilesetup2 In oProfile.FileSetups
                ' Then we have to find the client as well !
                For Each oClient In oFilesetup2.Clients
                    If oClient.Client_ID > iClient_ID Then iClient_ID = oClient.Client_ID
                    If oClient.ClientFormat_ID > iClientFormat_ID Then iClientFormat_ID = oClient.ClientFormat_ID
                Next oClient
            Next oFilesetup2

            ' New code which handles multiple clients in the same account. Increase
            ' clientID each time a new client is to be added;
            If bFirstUpdate = True Then
                ' When bFirstUpdate is False, the new client takes the current highest Client_ID
                ' unchanged, so it shares that ID with an existing client.
                iClient_ID = iClient_ID + 1
            End If

            If bSetStatusFilesetup Then
                iClientFormat_ID = iClientFormat_ID + 1
            End If

            If Not nOldClientID = -1 Then
                ' The collection key is built with Str, which puts a leading space before positive
                ' numbers: Str(8) gives " 8".
                oClient = oFilesetup.Clients.Add(Str(nOldClientID))
                iClient_ID = nOldClientID
            Else
                oClient = oFilesetup.Clients.Add(Str(iClient_ID))
            End If
            oClient.Client_ID = iClient_ID
            oClient.ClientFormat_ID = iClientFormat_ID

            ' bFirstUpdate also sets the routing direction. The first update routes input from
            ' this setup to iFilesetupOut, and later updates record the reverse direction.
            If bFirstUpdate Then
                oClient.FormatIn = oFilesetup.FileSetup_ID
                oClient.FormatOut = iFilesetupOut
            Else
                oClient.FormatIn = iFilesetupOut
                oClient.FormatOut = oFilesetup.FileSetup_ID
            End If

            oClient.ClientNo = sClientNo
            oClient.Name = sClientName
            oClient.Division = sDivision
            ' CompNo is written only when sCompanyNo has non-blank content, so blank input leaves
            ' the existing value in place.
            If Len(Trim(sCompanyNo)) > 0 Then
                oClient.CompNo = sCompanyNo
            End If
            oClient.OwnRefText = sOwnRef


            ' New clients get Status 4 and updated clients get Status 3. New accounts below also
            ' get Status 4.
            oClient.Status = 4
            ' Val reads leading digits and stops at the first non-numeric character: "12ab" gives
            ' 12, and non-numeric text gives 0.
            oClient.SeqNoTotal = Val(sSequenceNo)
            oClient.Notification1 = iNotification1
            oClient.Notification2 = iNotification2
            oClient.Notification3 = iNotification3
        Else
            iClient_ID = oClient.Client_ID
            oClient.ClientNo = sClientNo
            oClient.Name = sClientName

            oClient.Division = sDivision
            If Len(Trim(sCompanyNo)) > 0 Then
                oClient.CompNo = sCompanyNo
            End If
            oClient.OwnRefText = sOwnRef
            oClient.Notification1 = iNotification1
            oClient.Notification2 = iNotification2
            oClient.Notification3 = iNotification3

            oClient.Status = 3
        End If

        If Not nOldClientID = -1 Then
            oClient.Accounts = Nothing
        End If

        ' ---------Handle accounts ------------
        ' find last iAccount_ID
        iAccount_ID = 0

        ' New account IDs continue from the client's highest Account_ID. If the existing accounts
        ' are 1, 2 and 5, the next two new accounts get 6 and 7.
        For Each oaccount In oClient.Accounts
            If oaccount.Account_ID > iAccount_ID Then iAccount_ID = oaccount.Account_ID
        Next

        ' All the account data from the newly added accounts is extracted and stored in variables
        If Not vb_Utils.Array_IsEmpty(aNewAccounts) Then
            For iCount = 0 To UBound(aNewAccounts)
                ' Empty entries are skipped and do not use up an Account_ID.
                If Not aNewAccounts(iCount) = "" Then
                    iAccount_ID = iAccount_ID + 1
                    oaccount = oClient.Accounts.Add(Str(iAccount_ID))
                    oaccount.Client_ID = iClient_ID ' Send in iClientID to new accounts
                    oaccount.Account_ID = iAccount_ID ' Send in iAccountID to new accounts
                    ' Each entry is split at "/" into Account, GLAccount, GLResultsAccount,
                    ' ContractNo and ConvertedAccount, in that order. For example,
                    ' "1234/1920/3000/K1/9999" fills all five fields. "1234/1920" sets Account and
                    ' GLAccount and leaves the remaining fields empty.
                    sRestAccount = aNewAccounts(iCount)

                    If InStr(sRestAccount, "/", CompareMethod.Binary) > 0 Then
                        oaccount.Account = Left(sRestAccount, InStr(sRestAccount, "/", CompareMethod.Binary) - 1)
                        sRestAccount = Mid(sRestAccount, InStr(sRestAccount, "/", CompareMethod.Binary) + 1)
                    Else
                        oaccount.Account = sRestAccount
                        sRestAccount = ""
                    End If

                    If InStr(sRestAccount, "/", CompareMethod.Binary) > 0 Then
                        oaccount.GLAccount = Left(sRestAccount, InStr(sRestAccount, "/", CompareMethod.Binary) - 1)
                        sRestAccount = Mid(sRestAccount, InStr(sRestAccount, "/", CompareMethod.Binary) + 1)
                    Else
                        oaccount.GLAccount = sRestAccount
                        sRestAccount = ""
                    End If

                    If InStr(sRestAccount, "/", CompareMethod.Binary) > 0 Then
                        oaccount.GLResultsAccount = Left(sRestAccount, InStr(sRestAccount, "/", CompareMethod.Binary) - 1)
                        sRestAccount = Mid(sRestAccount, InStr(sRestAccount, "/", CompareMethod.Binary) + 1)
                    Else
                        oaccount.GLResultsAccount = sRestAccount
                        sRestAccount = ""
                    End If

                    If InStr(sRestAccount, "/", CompareMethod.Binary) > 0 Then
                        oaccount.ContractNo = Left(sRestAccount, InStr(sRestAccount, "/", CompareMethod.Binary) - 1)
                        sRestAccount = Mid(sRestAccount, InStr(sRestAccount, "/", CompareMethod.Binary) + 1)
                    Else
                        oaccount.ContractNo = sRestAccount
                        sRestAccount = ""
                    End If

                    ' New 13.02.2012 - Find SWIFT-address for the account
                    oaccount.SWIFTAddress = dbSelectAccountSWIFT(oaccount.Account)

                    ' New 02.04.2012 - Find AvtaleGiroID for the account
                    oaccount.AvtaleGiroID = dbSelectAvtaleGiroID(oaccount.Account)

                    ' Whatever remains after four splits goes into ConvertedAccount, including any
                    ' further slashes: "a/b/c/d/e/f" gives ConvertedAccount "e/f".
                    oaccount.ConvertedAccount = sRestAccount

                    oaccount.Status = 4
                End If

            Next iCount
        End If

        ' return updated Profile
        UpdateProfileWithClient = oProfile

    End Function

    ''' <summary>
    ''' Returns False as soon as any account in any setup and client has an Account equal to
    ''' sAccountNo. ConvertedAccount is not checked here, unlike in FindExistingClient.
    ''' </summary>
    Public Function NewAccount(ByRef sAccountNo As String, ByRef oProfile As Profile) As Boolean

        ' Loop through collection, find oaccount.account_no = sAccountNo
        ' if found NewAccount = False

        Dim oFS As FileSetup
        Dim oClient As Client
        Dim oAccount As valdeNia.Account

        NewAccount = True 'Default

        For Each oFS In oProfile.FileSetups
            For Each oClient In oFS.Clients
                For Each oAccount In oClient.Accounts
                    If oAccount.Account = sAccountNo Then
                        NewAccount = False
                        Exit For
                    End If
                Next
                If Not NewAccount Then
                    Exit For
                End If
            Next

            ' The NewAccount flag also serves as the exit signal, so the inner Exit For propagates
            ' outward through the client and setup loops.
            If Not NewAccount Then
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Multiplies the rate by 100 when FindValutaUnit reports a unit of 100 for the currency, and
    ''' otherwise returns the rate as given. For example, 0.85 with a unit of 100 gives 85, and 10.5
    ''' with any other unit stays 10.5.
    ''' </summary>
    Public Function RecalculateExcRateTo100(ByVal nExcRate As Double, ByVal sCurrency As String) As Double
        Dim iValutaunit As Short
        Dim nExcRateTo100 As Double

        iValutaunit = 1
        If FindValutaUnit(sCurrency, iValutaunit) = 100 Then
            nExcRateTo100 = nExcRate * 100
        Else
            nExcRateTo100 = 1 * nExcRate
        End If

        Return nExcRateTo100
    End Function

End Module
