Option Strict Off
Option Explicit On

Partial Module bb_utils
    ''' <summary>
    ''' Asks the banks' account register (KAR) whether the account sAccount belongs to the
    ''' organisation sOrgNo, and gives the owner's name and address. The numbers are checked here
    ''' first (the account by its Norwegian control digit, the organisation number by modulus 11).
    ''' The register is the banks' service, which can't be reached from this program's sources:
    ''' the answer is False, with the reason in sError and the numbers asked in sErrorExtra.
    ''' </summary>
    Public Function verifyAccountOwner(ByRef sOwner As String, ByRef sAddress As String, ByVal sOrgNo As String, ByVal sAccount As String, ByRef sError As String, ByRef sErrorExtra As String, ByVal bTest As Boolean) As Boolean
        sOwner = ""
        sAddress = ""
        sErrorExtra = sOrgNo & " / " & sAccount
        If Not CheckAccountNoNOR(sAccount) Then
            sError = "KAR: invalid account number"
        ElseIf Len(sOrgNo) <> 9 Or Not IsModulus11(sOrgNo) Then
            sError = "KAR: invalid organisation number"
        Else
            sError = "KAR: the banks' account register is not available"
        End If
        Return False
    End Function
End Module
