' Maps an account number string to a fixed grouping code string. Two numeric bands are tested
' first with Val. Any other value is matched as exact text against a list of single accounts, and
' everything unmatched gets a default code. Option Compare Text makes those string cases compare
' case-insensitively, and Option Strict Off lets integer literals be stored in the String result.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

#Region "Custom specific grouping functions"
#Region "Grouping Functions Mapping - Known"

    ''' <summary>
    ''' The return type is Object, but the value is always a String: either a code with a suffix
    ''' such as "30891+270" or a bare number such as "56051". No shared state is read or changed, so
    ''' calls can come in any order.
    ''' </summary>
    Private Function ValrobexJDE_F2100_PartB_SE(ByVal sE_Account As String) As Object
        Dim sResult As String

        '--------------------------------------------------------------------------------------------
        '10.01.2017 changed the below script for SE_Account as requested f.by F2100 Regnskaper
        '--------------------------------------------------------------------------------------------
        sResult = ""
        ' Val reads leading digits and skips spaces, so "121500" and " 121500" both land in the
        ' first band, while non-numeric input gives 0 and misses both bands. The bounds are
        ' inclusive: 124901 maps to "30891+270", but 124902 falls through to the Select Case.
        If Val(sE_Account) >= 121001 And Val(sE_Account) <= 124901 Then
            sResult = "30891+270"
        ElseIf Val(sE_Account) >= 201001 And Val(sE_Account) <= 204901 Then
            sResult = "40891"

        Else
            ' Unlike the band test, these cases compare the raw string, so "0402001" matches no
            ' case and gets the default, even though its numeric value equals a listed account.
            Select Case sE_Account
                Case "129901"
                    sResult = "30891+270"

                Case "209901"
                    sResult = "40891"

                Case "259901"
                    sResult = "44891" '>>09.20.2018 changed "40891" to "44891" f.req. by F2100 Regnskaper

                Case "402001"
                    sResult = "30895+288"

                Case "402002"

                    ' 55821 is an Integer literal, and with Option Strict Off it converts
                    ' implicitly, so the caller receives the string "55821". The next case works
                    ' the same way.
                    sResult = 55821

                Case "402003"

                    sResult = 55825

                Case "402006"
                    sResult = "30895+289"

                Case "402007"
                    sResult = "17186+277"

                Case "402008"
                    sResult = "17136+279"

                Case "501000"
                    sResult = "17186+296"

                Case "501001"
                    sResult = "17136+271"

                Case "501100"
                    sResult = "17136+272"

                Case "501101"

                    sResult = "40891" '>>09.20.2018 changed "18111+276" to "40891" f.req. by F2100 Regnskaper

                Case "501200"
                    sResult = "17186+276"

                Case "501201"
                    sResult = "18501+278"

                Case "501205"
                    sResult = "18501+278"

                Case "501300"
                    sResult = "18501+278"

                Case "501400"
                    sResult = "18501+277"

                Case "520500"
                    sResult = "17136+278"

                Case "520600"
                    sResult = "17136+273"

                Case "520700"
                    sResult = "17136+274"

                Case "520800"
                    sResult = "17136+275"

                Case "520810"
                    sResult = "17136+276"

                Case "521200"
                    sResult = "17131+283"

                Case "532000"
                    sResult = "17136+277"

                Case "540106"
                    sResult = "56051"

                Case "601004"
                    sResult = "27544+274"

                Case "611001"
                    sResult = "26126+271"

                Case "611002"
                    sResult = "26123+276"

                Case "611004"

                    sResult = "27825+270" '>>09.20.2018 changed " 30891+270" to "27825+270" f.req. by F2100 Regnskaper

                Case "611005"

                    sResult = "26123+286" '>>09.20.2018 changed "29801+286" to "26123+286" f.req. by F2100 Regnskaper

                Case "611006"

                    sResult = "26123+286" '>>09.20.2018 changed "29801+286" to "26123+286" f.req. by F2100 Regnskaper

                Case "609801"
                    sResult = "27544+275"

                Case "609802"
                    sResult = "27544+275"

                Case "741000"
                    sResult = "30895+286"

                Case "741002"
                    sResult = "55614"

                Case "0"
                    sResult = "29801"

                ' An account outside both bands and not listed here, including an empty string,
                ' gets "29801", the same code as the explicit "0" case.
                Case Else
                    sResult = "29801"

            End Select
        End If

        ' Assigning to the function name sets the return value, and every branch writes a code, so
        ' the result is never left empty.
        ValrobexJDE_F2100_PartB_SE = sResult

    End Function


#End Region

#End Region

End Class
