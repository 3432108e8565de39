Option Strict Off
Option Explicit On

Partial Module TreatSpecial
    ''' <summary>
    ''' Velvirel: imports the clients of a client file into the setup of company 1. sFormatIn
    ''' and sFormatOut are the numbers of the input and output file setups (frmClientImport's
    ''' "Format in" and "Format out"). The file, picked by the user, holds one client a line:
    ''' client number;name;account. Each client not yet in the input setup is added with its account,
    ''' sObsAccount as the account for what is not matched and sPattern as the invoice number's
    ''' pattern. Returns False with the reason in sErrorString.
    ''' </summary>
    Public Function ImportClientInfoFromVelvirel(ByVal sFormatIn As String, ByVal sFormatOut As String, ByVal sObsAccount As String, ByVal sPattern As String, ByVal nAllowedDifference As Double, ByVal sReminderNo As String, ByRef sErrorString As String) As Boolean
        Dim oProfile As New valdeNia.Profile
        Dim oFileSetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim oAccount As valdeNia.Account
        Dim dlgOpen As New System.Windows.Forms.OpenFileDialog
        Dim aFields() As String
        Dim bFound As Boolean
        Dim iClient_ID As Integer, iClientFormat_ID As Integer

        Try
            dlgOpen.Title = LRS(60255)
            If dlgOpen.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                sErrorString = LRS(60255)
                Return False
            End If
            oProfile.Load(1)
            oFileSetup = oProfile.FileSetups(CInt(Val(sFormatIn)))
            ' A new client takes the next client and client format numbers of the company.
            For Each oSetup As valdeNia.FileSetup In oProfile.FileSetups
                For Each oClient In oSetup.Clients
                    iClient_ID = Math.Max(iClient_ID, oClient.Client_ID)
                    iClientFormat_ID = Math.Max(iClientFormat_ID, oClient.ClientFormat_ID)
                Next oClient
            Next oSetup
            For Each sLine As String In System.IO.File.ReadAllLines(dlgOpen.FileName, System.Text.Encoding.Default)
                aFields = Split(sLine, ";")
                If UBound(aFields) >= 2 AndAlso Not EmptyString(aFields(0)) Then
                    bFound = False
                    For Each oClient In oFileSetup.Clients
                        If oClient.ClientNo = Trim(aFields(0)) Then bFound = True
                    Next oClient
                    If Not bFound Then
                        iClient_ID = iClient_ID + 1
                        iClientFormat_ID = iClientFormat_ID + 1
                        oClient = oFileSetup.Clients.Add(Str(iClient_ID))
                        oClient.Client_ID = iClient_ID
                        oClient.ClientFormat_ID = iClientFormat_ID
                        oClient.ClientNo = Trim(aFields(0))
                        oClient.Name = Trim(aFields(1))
                        oClient.FormatIn = CShort(Val(sFormatIn))
                        oClient.FormatOut = CShort(Val(sFormatOut))
                        oClient.NoMatchAccount = sObsAccount
                        oClient.MatchPattern = sPattern
                        oClient.Status = valdeNia.Profile.CollectionStatus.NewCol
                        oAccount = oClient.Accounts.Add(Str(1))
                        oAccount.Client_ID = iClient_ID
                        oAccount.Account_ID = 1
                        oAccount.Account = Trim(aFields(2))
                        oAccount.Status = valdeNia.Profile.CollectionStatus.NewCol
                    End If
                End If
            Next sLine
            ' ChangeUnder on the file setup and the profile marks the new clients below them for Save.
            oFileSetup.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
            oProfile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
            oProfile.Save(1)
            Return True
        Catch ex As Exception
            sErrorString = ex.Message
            Return False
        End Try
    End Function
End Module
