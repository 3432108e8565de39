Option Compare Text
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math

Partial Module bb_utils

    ''' <summary>
    ''' Maps a file-type code to a display name for screens and reports. The parameter is ByRef, but
    ''' the function never assigns to iEnumNo, so the caller's value is left as it was. The result
    ''' is display text only and cannot be turned back into a unique code, because some names are
    ''' returned for more than one code.
    ''' </summary>
    Public Function GetEnumFileType(ByRef iEnumNo As Object) As String
        ' The Object is compared late-bound. A numeric string such as "5" is converted and matches
        ' Case 5. A non-numeric string raises an InvalidCastException here and never reaches Case
        ' Else. Nothing compares as 0, which no clause lists, so it gets the fallback text.
        ' Clauses are tried top to bottom, and the first one that matches supplies the name.
        Select Case iEnumNo

            ' -1 returns a fixed, non-localized "Unknown". Every other unlisted code, including 0
            ' and negatives other than -1, goes to the localized fallback.
            Case -1 'Unknown
                GetEnumFileType = "Unknown"
            ' Code 1 returns plain "OCR", while other OCR files have their own codes (12, 16, 17,
            ' 52, 995, 1022, 1027, 1116). Because those names differ, grouping OCR files needs the
            ' list of codes, not a text match on this name.
            Case 1
                GetEnumFileType = "OCR"
            Case 2
                GetEnumFileType = "Autogiro"
            Case 3
                GetEnumFileType = "Direkte remittering"
            ' Codes 4, 8, 33, 71, 1005, 1006 and 1015 all return names that begin with "Telepay".
            ' A prefix test on the returned text would treat all seven alike, so tell them apart
            ' by code.
            Case 4
                GetEnumFileType = "Telepay ver. 1"
            ' The late-bound comparison is numeric, so a Double 5.0 or a Decimal 5 also matches
            ' this clause. A value of 5.5 equals no listed code and gets the fallback text.
            Case 5
                GetEnumFileType = "Coda"
            Case 6
                GetEnumFileType = "Postbanken OCR Old"
            Case 7
                GetEnumFileType = "Autogiro engangsfullmakt"
            Case 8
                GetEnumFileType = "Telepay TBIO"
            Case 9
                GetEnumFileType = "ErhvervsGiro-Udbetaling"
            Case 10
                GetEnumFileType = "Leverantörsbetalningar"
            Case 11
                GetEnumFileType = "Valvoro_DK_Domestic"
            ' "OCR-Simulated" here and "Bankgirot OCR Simulated" for 52 differ in more than the
            ' prefix, since one has a hyphen and the other a space. Even a case-insensitive text
            ' comparison treats them as different, and 995 adds a third spelling.
            Case 12
                GetEnumFileType = "OCR-Simulated"
            Case 13
                GetEnumFileType = "Hungarian Domestic Payments (HDP) - Citibank"
            Case 14
                GetEnumFileType = "Miderel Unitel PC"
            Case 15
                GetEnumFileType = "ZenmeTro TBI Payments"
            Case 16
                GetEnumFileType = "Bankgirot OCR"
            Case 17
                GetEnumFileType = "Postgirot OCR"
            Case 18
                GetEnumFileType = "Citibank Czech Republic"
            Case 19
                GetEnumFileType = "ZenmeTro TBIW Standard"
            Case 20
                GetEnumFileType = "DTAUS"
            Case 21
                GetEnumFileType = "ShipNet"
            Case 22
                GetEnumFileType = "CitiDirect US Flat File"
            Case 23
                GetEnumFileType = "DanskeBank TeleService"
            Case 24
                GetEnumFileType = "BACS for TBI"
            Case 25
                GetEnumFileType = "First Union National Bank - ACH"
            Case 26
                GetEnumFileType = "ZenmeTro Nattsafefil"
            Case 27
                GetEnumFileType = "Zentalor Nattsafefil"
            Case 28
                GetEnumFileType = "Navision for SI_Data"
            Case 29
                GetEnumFileType = "MT 940"
            Case 30
                GetEnumFileType = "DanskeBank LokaleDanske"
            Case 31
                GetEnumFileType = "DnBTBUKIncoming"
            Case 32
                GetEnumFileType = "PelnoVik Innbetaling"
            Case 33
                GetEnumFileType = "Telepay"
            Case 34
                GetEnumFileType = "ZenmeTro TBIW Danmark"
            Case 35
                GetEnumFileType = "LM Domestic"
            Case 36
                GetEnumFileType = "LUM International"
            Case 37
                GetEnumFileType = "PBS"
            Case 38
                GetEnumFileType = "BEC"
            ' Code 39 returns "Excel" and 45 returns "Excel (XLS)", and each is its own clause.
            ' Codes 67, 1002, 1003, 1025 and 1026 also return names containing "Excel", so
            ' matching on that word picks up all seven.
            Case 39
                GetEnumFileType = "Excel"
            Case 40
                GetEnumFileType = "Sydbank"
            Case 41
                GetEnumFileType = "SEK 2"
            Case 42
                GetEnumFileType = "ZenmeTro Kontoinformasjon"
            Case 43
                GetEnumFileType = "Bellin RAX CM"
            Case 44
                GetEnumFileType = "Miderel DK, EDI"
            Case 45
                GetEnumFileType = "Excel (XLS)"
            ' The Bankdata names come from three codes: 46 for 4.0, 54 for 4.5, and 50 for the
            ' combined "4.0/4.5" text. Code 50 is a separate clause, so passing 46 or 54 never
            ' returns its text.
            Case 46
                GetEnumFileType = "Bankdata 4.0 DK"
            ' Codes 47, 48 and 49 return SebScreen names that differ only in the country word, and
            ' code 60 returns the shorter "SEB Screen". Four codes produce four distinct strings.
            Case 47
                GetEnumFileType = "SebScreen International, fullformat"
            Case 48
                GetEnumFileType = "SebScreen Denmark, fullformat"
            Case 49
                GetEnumFileType = "SebScreen Germany, fullformat"
            Case 50
                GetEnumFileType = "Bankdata 4.0/4.5 DK"
            Case 51
                GetEnumFileType = "Automatisk avprickning"
            Case 52
                GetEnumFileType = "Bankgirot OCR Simulated"
            Case 53
                GetEnumFileType = "Miderel Innbetaling Kto.inf. utland"
            Case 54
                GetEnumFileType = "Bankdata 4.5 Danmark"
            Case 55
                GetEnumFileType = "Teller - XML oppgjørsfil"
            ' This is the last clause of the unbroken run from 1 to 56; code 0 is not part of it.
            ' Above 56 the listed codes are sparse, so most numbers in that range reach the
            ' fallback.
            Case 56
                GetEnumFileType = "BOLS"
            Case 60
                GetEnumFileType = "SEB Screen"
            Case 61
                GetEnumFileType = "Valvoro GlobalOn-line (MT101)"
            ' Code 65 returns a name containing "MT940E", while 29 returns "MT 940" with a space.
            ' Because the spellings differ, a text search for "MT940" finds 65 but not 29.
            Case 65
                GetEnumFileType = "Handelbanken MT940E Just Credit"
            Case 66
                GetEnumFileType = "PelnoVik Mapping"
            Case 67
                GetEnumFileType = "K-LINK Excel-utbet"
            Case 71
                GetEnumFileType = "TelepayPlus"
            Case 61
                GetEnumFileType = "Valvoro MT940E Credit & Debit"
            Case 74
                GetEnumFileType = "BgMax"
            Case 78
                GetEnumFileType = "ANB Amro BTL91"
            Case 79
                GetEnumFileType = "Valvoro Bankavstemming"
            Case 84
                GetEnumFileType = "DTAZV - Cross border"
            Case 88
                GetEnumFileType = "Pain.001 (ISO 20022)"
            ' 88 and 1183 return identical text, so the name alone cannot show which code produced
            ' it. Compare codes, not names.
            Case 1183
                GetEnumFileType = "Pain.001 (ISO 20022)"
            ' Clause order only matters when two clauses match the same value. Placing 1183 among
            ' the lower codes therefore does not change what 90, 93, 94 or 95 return.
            Case 90
                GetEnumFileType = "Pain.002 (ISO 20022)"
            ' Codes 93 and 94 carry Debit and Credit in their names, and 95 has neither. Each is a
            ' separate clause, so 95's text is never returned for 93 or 94.
            Case 93
                GetEnumFileType = "Camt.054 Debit (ISO 20022)"
            Case 94
                GetEnumFileType = "Camt.054 Credit (ISO 20022)"
            Case 95
                GetEnumFileType = "Camt.054 (ISO 20022)"
            Case 99
                GetEnumFileType = "Generic Text"
            Case 102
                GetEnumFileType = "Avtalegiro"
            Case 104
                GetEnumFileType = "Miderel Fakturabetalningsservice"
            Case 107
                GetEnumFileType = "SEB Sisu"
            Case 111
                GetEnumFileType = "Miderel CorporateFilePayments"
            Case 128
                GetEnumFileType = "Corporate_Banking_Interbancario"
            ' This clause matches on the value of the enum member. If that value equals one of the
            ' literal codes above, the earlier clause supplies the name instead.
            Case BabelFiles.FileType.Camt053
                GetEnumFileType = "Camt.053"
            Case BabelFiles.FileType.Total_IN
                GetEnumFileType = "TotalIn"
            ' Codes 501 to 505, 507 and 508 return bare message names. Code 506 has no clause, so
            ' GetEnumFileType(506) returns the LRS(60058) fallback text rather than a message
            ' name.
            Case 501
                GetEnumFileType = "CREMUL"
            Case 502
                GetEnumFileType = "PAYMUL"
            Case 503
                GetEnumFileType = "BANSTA"
            Case 504
                GetEnumFileType = "DEBMUL"
            Case 505
                GetEnumFileType = "CONTRL"
            Case 507
                GetEnumFileType = "COACSU"
            Case 508
                GetEnumFileType = "BANSTA_NEGATIVE"
            ' The 900 range is sparse. Codes 901, 907 and 995 to 999 are listed here, and 902
            ' appears further down together with 1036. Every other code from 900 to 994 gets the
            ' fallback.
            Case 901
                GetEnumFileType = "SG_CSV_OCR"
            Case 907
                GetEnumFileType = "Manuelt registret SybeVel"
            Case 995
                GetEnumFileType = "Bankgirot OCR-Simulated with KID"
            Case 996
                GetEnumFileType = "BB Auto Detect - incoming payments"
            Case 997
                GetEnumFileType = "One-time format"
            Case 998
                GetEnumFileType = "Database"
            Case 999
                GetEnumFileType = "Report only"
            Case 1001
                GetEnumFileType = "Capsy Autogiro-engangsfullmakt"
            Case 1002
                GetEnumFileType = "Excel utbetalinger for Mitavio Media"
            Case 1003
                GetEnumFileType = "Excel utbetalinger for Nortalix"
            ' Both 1004 and 501 mention CREMUL, but they are separate codes. Only 501 returns the
            ' bare "CREMUL".
            Case 1004
                GetEnumFileType = "Testfil for CREMUL"
            Case 1005
                GetEnumFileType = "Telepay BETFOR0099"
            Case 1006
                GetEnumFileType = "Telepay ISS Husleie"
            Case 1007
                GetEnumFileType = "GARRALIX Ekstern"
            Case 1008
                GetEnumFileType = "ISS LonnsTrekk"
            Case 1009
                GetEnumFileType = "SRI Access"
            Case 1010
                GetEnumFileType = "SRI Access Retur"
            Case 1011
                GetEnumFileType = "e-Commerce Logistics"
            Case 1012
                GetEnumFileType = "Caltetia"
            Case 1013
                GetEnumFileType = "WelteRix"
            Case 1014
                GetEnumFileType = "WinOrg"
            Case 1015
                GetEnumFileType = "Telepay Unix"
            Case 1016
                GetEnumFileType = "VB Intern"
            Case 1017
                GetEnumFileType = "Lorlenix In-House"
            Case 1018
                GetEnumFileType = "Garrofen Autogiro"
            Case 1019
                GetEnumFileType = "ISS Påleggstrekk"
            Case 1020
                GetEnumFileType = "3M Reiseregning"
            Case 1021
                GetEnumFileType = "Dravobex Innbetalinger"
            ' "OCR for NORLALIX" and "OCR for Santander" (1116) share the "OCR for" prefix, yet
            ' neither is the plain "OCR" of code 1. Each is matched only on its own number.
            Case 1022
                GetEnumFileType = "OCR for NORLALIX"
            Case 1023
                GetEnumFileType = "Navision SIData Reskontro"
            Case 1024
                GetEnumFileType = "BACS for Agresso"
            Case 1025
                GetEnumFileType = "CyraTor Excel"
            Case 1026
                GetEnumFileType = "ZenmeTro Stockholm Excel"
            Case 1027
                GetEnumFileType = "VALROBEX OCR"
            Case 1028
                GetEnumFileType = "IxvaLio"
            Case 1029
                GetEnumFileType = "Tormefen Singapore Salary"
            Case 1030
                GetEnumFileType = "File to ZenmeTro Hamburg"
            Case 1031
                GetEnumFileType = "Visma Global"
            ' Code 1032 returns "VALMELOR" and 1082 returns "VALMELOR_Sweden". An equality test
            ' against "VALMELOR" matches only 1032, while a prefix test matches both.
            Case 1032
                GetEnumFileType = "VALMELOR"
            Case 1033
                GetEnumFileType = "Eldatix Zaldavo"
            Case 1034
                GetEnumFileType = "TelmeNex Report"
            Case 1035
                GetEnumFileType = "Creno XML"
            ' 902 and 1036 share one name. 902 is listed here, not among the other 9xx codes below
            ' 1000.
            Case 1036, 902
                GetEnumFileType = "Selretro"
            Case 1037
                GetEnumFileType = "PINK/LAAN"
            Case 1038
                GetEnumFileType = "Agresso_Evdarel"
            Case 1039
                GetEnumFileType = "Elravia_Scotland"
            Case 1040
                GetEnumFileType = "GarvoNex_Incoming"
            Case 1041
                GetEnumFileType = "Quatetro_Norge"
            Case 1042
                GetEnumFileType = "LansaliaSingapore"
            Case 1043
                GetEnumFileType = "PGSUK_Salary"
            Case 1044
                GetEnumFileType = "CydazoSG_Salary"
            Case 1045
                GetEnumFileType = "Velsavo"
            Case 1046
                GetEnumFileType = "Jalvemex_ACH"
            Case 1047
                GetEnumFileType = "Visma_Business"
            Case 1048
                GetEnumFileType = "Sage_UK_Bacs"
            Case 1049
                GetEnumFileType = "MELVENIX Germany"
            Case 1050
                GetEnumFileType = "Axapta - Columbus IT"
            Case 1051
                GetEnumFileType = "FentaNor"
            Case 1052
                GetEnumFileType = "Navision_DradeVio"
            Case 1053
                GetEnumFileType = "NSA"
            ' The Velriza names come from 1054, 1058 and 1059, which are not consecutive. Codes
            ' 1055 to 1057 sit between them with unrelated names, so a range check over the
            ' numbers would be wrong.
            Case 1054
                GetEnumFileType = "Velriza Outgoing"
            Case 1055
                GetEnumFileType = "TV Dornetia"
            Case 1056
                GetEnumFileType = "Garnoto K90"
            Case 1057
                GetEnumFileType = "QUANERIABOLS"
            Case 1058
                GetEnumFileType = "Velriza Incoming"
            Case 1059
                GetEnumFileType = "Velriza Incoming OCR"
            Case 1060
                GetEnumFileType = "SG_ClientReporting"
            Case 1061
                GetEnumFileType = "SG_CSV_All"
            Case 1062
                GetEnumFileType = "SI_SIRI"
            Case 1063
                GetEnumFileType = "Politiets Prirotor CSV"
            Case 1064
                GetEnumFileType = "QuaneRia Fakturafil"
            Case 1065
                GetEnumFileType = "AIG Kontoinfo"
            ' The run above 1065 has gaps. Codes 1066, 1068 to 1071, 1073 to 1077, 1081 and 1086
            ' to 1088 have no clause, so, for example, GetEnumFileType(1066) returns the localized
            ' fallback.
            Case 1067
                GetEnumFileType = "Zalnenia fakturafiler"
            Case 1072
                GetEnumFileType = "Zalvozo fondene innbetalinger"
            Case 1078
                GetEnumFileType = "DNBUS_ACH_Incoming"
            Case 1079
                GetEnumFileType = "Velvirel eiendom"
            Case 1080
                GetEnumFileType = "SG_0001327_PelleVexFactoring"
            Case 1082
                GetEnumFileType = "VALMELOR_Sweden"
            Case 1083
                GetEnumFileType = "Zenrevel_Retur"
            Case 1084
                GetEnumFileType = "Silver_XML"
            Case 1085
                GetEnumFileType = "S2000 Paymul"
            ' Codes 1089 and 1090 are the two Saldofil names. Other names starting with "SG" come
            ' from 901, 1060, 1061 and 1080, so that prefix alone does not identify one code.
            Case 1089
                GetEnumFileType = "SG Saldofil"
            Case 1090
                GetEnumFileType = "SG Saldofil SDV"
            Case 1104
                GetEnumFileType = "SybeVel bankavstemming"
            Case 1114
                GetEnumFileType = "MelveNix UK Sage"
            Case 1116
                GetEnumFileType = "OCR for Santander"
            Case 1120
                GetEnumFileType = "Valrobex Utbytte"
            ' Codes 1078 and 1122 both return DNBUS_ACH names, one ending "_Incoming" and the
            ' other "_Matching". Between 1090 and 1125 only 1104, 1114, 1116, 1120 and 1122 to
            ' 1125 are listed, and every other code in that span falls through.
            Case 1122
                GetEnumFileType = "DNBUS_ACH_Matching"
            Case 1123
                GetEnumFileType = "Lanvitix Salary_FI"
            Case 1124
                GetEnumFileType = "INS2000"
            Case 1125
                GetEnumFileType = "Solrotix Canada"
            ' Code 1185 is the highest listed code below the TBI group. Codes 1126 to 1500, apart
            ' from 1183 and 1185, have no clause and return the fallback text.
            Case 1185
                GetEnumFileType = "GARVETRA Philippines"
            ' 1501 to 1506 form the TBI group, each named with a TBI_ prefix. Codes from 1507 up
            ' have no clause and get the fallback.
            Case 1501 'TBI
                GetEnumFileType = "TBI_General"
            Case 1502
                GetEnumFileType = "TBI_FI"
            Case 1503
                GetEnumFileType = "TBI_ACH"
            Case 1504
                GetEnumFileType = "TBI_Salary"
            Case 1505
                GetEnumFileType = "TBI_Reference"
            Case 1506
                GetEnumFileType = "TBI_Local"
            ' KTL is checked last before the fallback, so it is named here only when its value is
            ' not already listed above.
            Case BabelFiles.FileType.KTL
                GetEnumFileType = "KTL"
            Case Else
                ' Every code without a clause lands here, including gaps in the numbering such as
                ' 57 to 59 or 62 to 64. A newly added file type shows this localized text until it
                ' gets its own Case. 60058 is the resource number passed to LRS.
                GetEnumFileType = LRS(60058, Nothing, Nothing, Nothing)
        End Select

    End Function


End Module
