Option Strict Off
Option Explicit On

Imports valdeNia
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports Microsoft.VisualBasic.Compatibility

Partial Module bb_utils
    ''' <summary>
    ''' Returns True only for codes listed with True below; codes must match exactly, so codes with
    ''' surrounding spaces fall through to False. The list differs from IsEUCountry both ways: CH,
    ''' IS, LI and NO are SEPA here but not EU, and GB, GG, IM and JE are EU there but False here.
    ''' </summary>
    Function IsSEPACountry(ByVal sCountryCode As String) As Boolean
        ' New 01.10.2013
        ' EuroZone =
        ' AT Austria 
        ' BE Belgium 
        ' BG Bulgaria 
        ' HR Croatia 
        ' CY Cyprus 
        ' CZ Czech Republic 
        ' DK Denmark 
        ' EE Estonia 
        ' FI Finland 
        ' FR France 
        ' DE Germany 
        ' GR Greece 
        ' HU Hungary 
        ' IE Ireland 
        ' IT Italy 
        ' IM Isle of Man - Great Britain
        ' LV Latvia 
        ' LT Lithuania 
        ' LU Luxembourg 
        ' MT Malta 
        ' NL Netherlands 
        ' PL Poland 
        ' PT Portugal 
        ' RO Romania 
        ' SK Slovakia 
        ' SI Slovenia 
        ' ES Spain 
        ' SE Sweden 
        ' GB United Kingdom
        ' IS Iceland, LI Liechtenstein, and NO Norway are in the Single Euro Payments Area (SEPA), but not the Eurozone.
        ' AD Andorra
        ' AL Albania / Shqipëria
        ' AM Armenia
        ' AS - ?
        ' AZ Azerbaijan
        ' BA Bosnia and Herzegovina
        ' BB
        ' BH Bahrain
        ' CH Switzerland / Schweiz
        ' DJ Djibouti
        ' FO Faroe Islands
        ' FK
        ' GF French Guiana
        ' GE Georgia
        '   (Some have suggested Malta County, GL Greenland, GP Guadeloupe and MC Monaco)
        ' IL Israel
        ' IQ Iraq
        ' IR Iran
        ' JO Jordan
        ' KZ Kazakhstan
        ' KW Kuwait
        ' LB Lebanon
        ' LT Lithuania
        '
        ' So, what is included ?
        Select Case sCountryCode
            Case "AD"
                IsSEPACountry = True
            Case "AT"
                IsSEPACountry = True
            Case "BA"
                IsSEPACountry = True
            Case "BE"
                IsSEPACountry = True
            Case "BG"
                IsSEPACountry = True
            Case "CH"
                IsSEPACountry = True
            Case "CY"
                IsSEPACountry = True
            Case "CZ"
                IsSEPACountry = True
            Case "DE"
                IsSEPACountry = True
            Case "DK"
                IsSEPACountry = True
            Case "EE"
                IsSEPACountry = True
            Case "ES"
                IsSEPACountry = True
            Case "FI"
                IsSEPACountry = True
            Case "FR"
                IsSEPACountry = True
            Case "FO"
                IsSEPACountry = True
            ' GB, GG, IM, JE and MU are listed explicitly with False, which is the same result as
            ' Case Else.
            Case "GB"
                IsSEPACountry = False
            Case "GF"
                IsSEPACountry = True
            Case "GG"
                IsSEPACountry = False
            Case "GI"
                IsSEPACountry = True
            Case "GL"
                IsSEPACountry = True
            Case "GP"
                IsSEPACountry = True
            Case "GR"
                IsSEPACountry = True
            Case "HU"
                IsSEPACountry = True
            Case "IE"
                IsSEPACountry = True
            Case "IM"
                IsSEPACountry = False
            Case "IS"
                IsSEPACountry = True
            Case "IT"
                IsSEPACountry = True
            Case "HR"
                IsSEPACountry = True
            Case "JE"
                IsSEPACountry = False
            Case "LU"
                IsSEPACountry = True
            Case "LI"
                IsSEPACountry = True
            Case "LV"
                IsSEPACountry = True
            Case "LT"
                IsSEPACountry = True
            Case "MC"
                IsSEPACountry = True
            Case "ME"
                IsSEPACountry = True
            Case "MK"
                IsSEPACountry = True
            Case "MT"
                IsSEPACountry = True
            Case "MU"
                IsSEPACountry = False
            Case "MQ"
                IsSEPACountry = True
            Case "NL"
                IsSEPACountry = True
            Case "NO"
                IsSEPACountry = True
            Case "PL"
                IsSEPACountry = True
            Case "PT"
                IsSEPACountry = True
            Case "RO"
                IsSEPACountry = True
            Case "RE"
                IsSEPACountry = True
            Case "SI"
                IsSEPACountry = True
            Case "SK"
                IsSEPACountry = True
            Case "SE"
                IsSEPACountry = True
            Case "TN"
                IsSEPACountry = True
            Case Else
                ' Also, AS - ?
                IsSEPACountry = False
        End Select
    End Function
    ''' <summary>
    ''' Returns True only for the codes listed below, all with True; every other code, including IS,
    ''' LI, NO and CH, returns False.
    ''' </summary>
    Function IsEUCountry(ByVal sCountryCode As String) As Boolean

        ' AT, BE, BG, HR, CY, CZ, DK, EE, FI, FR, DE, GR, HU, IE, IT, LV, LT, LU, MT, NL, PL, PT, RO, SK, SI, ES, SE, GB
        ' YT, GF, GP, MQ (France), (from April 1 2014) GG, JE, IM is in the zone but outside the union (GB)
        ' FO, GL are not in zone nor union (Danmark)
        ' MC: In EU (monako)
        ' AD, AL, AM, AZ, BY, BA, FK, GE, GI, IL, IS, LI, MK, MD, NO, CH, TR, UA, AX are between 
        ' AX:Åland Islands (Finland)
        Select Case sCountryCode
            Case "AT"
                IsEUCountry = True
            Case "BE"
                IsEUCountry = True
            Case "BG"
                IsEUCountry = True
            Case "HR"
                IsEUCountry = True
            Case "CY"
                IsEUCountry = True
            Case "CZ"
                IsEUCountry = True
            Case "DK"
                IsEUCountry = True
            Case "EE"
                IsEUCountry = True
            Case "FI"
                IsEUCountry = True
            Case "FR"
                IsEUCountry = True
            Case "GF"
                IsEUCountry = True
            Case "DE"
                IsEUCountry = True
            Case "GI"
                IsEUCountry = True
            Case "GR"
                IsEUCountry = True
            Case "GP"
                IsEUCountry = True
            Case "HU"
                IsEUCountry = True
            Case "IE"
                IsEUCountry = True
            Case "IT"
                IsEUCountry = True
            Case "LV"
                IsEUCountry = True
            Case "LT"
                IsEUCountry = True
            Case "LU"
                IsEUCountry = True
            Case "MT"
                IsEUCountry = True
            Case "MQ"
                IsEUCountry = True
            Case "YT"
                IsEUCountry = True
            Case "MC"
                IsEUCountry = True
            Case "NL"
                IsEUCountry = True
            Case "PL"
                IsEUCountry = True
            Case "PT"
                IsEUCountry = True
            Case "RE"
                IsEUCountry = True
            Case "RO"
                IsEUCountry = True
            Case "BL"
                IsEUCountry = True
            Case "MF"
                IsEUCountry = True
            Case "PM"
                IsEUCountry = True
            Case "SK"
                IsEUCountry = True
            Case "SI"
                IsEUCountry = True
            Case "ES"
                IsEUCountry = True
            Case "SE"
                IsEUCountry = True
            ' GB and the GG, JE and IM codes after it return True here, while IsSEPACountry
            ' returns False for them.
            Case "GB"
                IsEUCountry = True
            Case "GG"
                IsEUCountry = True
            Case "JE"
                IsEUCountry = True
            Case "IM"
                IsEUCountry = True
            Case Else
                IsEUCountry = False
        End Select

    End Function

    ' New 14.11.2013
    Function SplitFI(ByRef sInputString As String, ByRef iElementNo As Short) As String

        ' Element 1 is the reference part; any other iElementNo, not just 2, returns the account
        ' or debit-number part.
        If iElementNo = 1 Then
            ' Split the string in 2 and find first element
            If Len(sInputString) = 27 Then
                ' The length check runs before the prefix check, so any 27-character string splits
                ' this way whatever its first two characters are. For
                ' "1234567890123456789ABCDEFGH", element 1 is "ABCDEFGH" and the other element is
                ' "1234567890123456789".
                SplitFI = Mid(sInputString, 20, 8)
            Else
                ' Mid past the end of a short string returns a shorter or empty result rather than
                ' failing, so short inputs give partial or empty references.
                Select Case Left(sInputString, 2)

                    ' Takes characters 3 to 9 and skips the "01" prefix. The other element for
                    ' "01" is empty.
                    Case "01"
                        SplitFI = Mid(sInputString, 3, 7)
                    Case "04"
                        ' For "04" and "15", characters 19 to the end pair with the first 18
                        ' characters from the other element, so the two parts rebuild the whole
                        ' input.
                        SplitFI = Mid(sInputString, 19)
                    Case "15"
                        SplitFI = Mid(sInputString, 19)
                    Case "71"
                        ' For "71" the split point is one character earlier, 18 instead of 19,
                        ' matching Left(..., 17) in the other element. Characters after 25 are
                        ' dropped.
                        SplitFI = Mid(sInputString, 18, 8)
                    Case "73"
                        ' Characters 3 to 10; the other element returns the literal "73" instead
                        ' of part of the string.
                        SplitFI = Mid(sInputString, 3, 8)
                    Case "75"
                        SplitFI = Mid(sInputString, 19, 8)
                    Case Else
                        ' unknown !
                        SplitFI = ""
                End Select

            End If
        Else
            ' second element
            If Len(sInputString) = 27 Then
                ' Left returns the whole string when it is shorter than the requested length, so
                ' the prefix branches below never fail on short input.
                SplitFI = Left(sInputString, 19)
            Else
                Select Case Left(sInputString, 2)

                    ' Returns empty so that the value from element 1 alone identifies the payment.
                    Case "01"
                        ' debitnumer is key
                        SplitFI = ""
                    Case "04"
                        SplitFI = Left(sInputString, 18)
                    Case "15"
                        SplitFI = Left(sInputString, 18)
                    Case "71"
                        SplitFI = Left(sInputString, 17)
                    Case "73"
                        ' No refextence, only debitnumber
                        SplitFI = "73"
                    Case "75"
                        SplitFI = Left(sInputString, 18)
                    ' Unknown prefixes still return the first 19 characters here, while element 1
                    ' returns empty for them.
                    Case Else
                        ' unknown !
                        SplitFI = Left(sInputString, 19)
                End Select
            End If

        End If

    End Function

End Module
