' Maps a numeric file-type code, passed as Object, to a readable name by testing it against one
' Select Case of integer literals and a few BabelFiles.FileType members, returning the text of the
' first Case that matches. Because Option Strict is Off, the Object argument can be compared
' against each Case value at run time without an explicit conversion. The codes are sparse rather
' than contiguous, so any value without its own Case, such as 0, 57 or 1066, goes to Case Else,
' whose text comes from the LRS call rather than a literal. The function keeps no state of its
' own, so calls need no particular order.
Option Strict Off
Option Explicit On
Imports valdeNia

Partial Module bb_utils

    ''' <summary>
    ''' The code arrives ByRef but is never assigned, so the caller's variable comes back unchanged.
    ''' The result is set by assigning to the function name in exactly one branch per call, and
    ''' since nothing runs after End Select, that assignment is what the caller receives.
    ''' </summary>
    Public Function GetEnumFileType(ByRef iEnumNo As Object) As String
        ' Added 20.12.2010
        Select Case iEnumNo
            ' -1 has its own literal text and is kept apart from unmatched codes, which reach Case
            ' Else and get the LRS text instead; there is no Case 0, so a 0 also ends in Case
            ' Else.
            Case -1
                GetEnumFileType = "Unknown"
            ' Every integer from 1 to 56 has its own Case, so no value in that range reaches Case
            ' Else.
            Case 1
                GetEnumFileType = "OCR"
            Case 2
                GetEnumFileType = "Autogiro"
            Case 3
                GetEnumFileType = "Direkte remittering"
            Case 4
                ' Several codes carry Telepay names (4, 28, 33, 71, 1005, 1006 and 1015), and only
                ' the returned text tells them apart: code 4 yields "Telepay ver. 1", while 33
                ' yields just "Telepay".
                GetEnumFileType = "Telepay ver. 1"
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
            Case 12
                ' Codes 12, 52 and 995 return closely related simulated OCR names that differ in
                ' spelling: 12 gives "OCR-Simulated", 52 gives "Bankgirot OCR Simulated" without a
                ' hyphen, and 995 adds "with KID".
                GetEnumFileType = "OCR-Simulated"
            Case 13
                GetEnumFileType = "Hungarian Domestic Payments (HDP) - Citibank"
            Case 14
                GetEnumFileType = "Miderel Unitel PC"
            Case 15
                GetEnumFileType = "ZenmeTro TBI Payments"
            Case 16
                ' Codes 1, 16, 17 and 1022 all return OCR names, but each returns different text,
                ' so a display built from this function shows them as separate types.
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
                GetEnumFileType = "Navision for NorvoVia"
            Case 29
                GetEnumFileType = "MT 940"
            Case 30
                GetEnumFileType = "DanskeBank LokaleDanske"
            Case 31
                GetEnumFileType = "DnBTBUKIncoming"
            Case 32
                GetEnumFileType = "PelnoVik Innbetaling"
            Case 33 ' Added 12.04.07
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
            Case 39
                GetEnumFileType = "Excel"
            Case 40
                GetEnumFileType = "Sydbank"
            Case 41
                GetEnumFileType = "SEK 2"
            Case 42 ' 27.02.08
                GetEnumFileType = "ZenmeTro Kontoinformasjon"
            Case 43 ' 01.04.2008
                GetEnumFileType = "Bellin RAX CM"
            Case 44 ' 08.04.2008
                GetEnumFileType = "Miderel DK, EDI"
            Case 45 ' 07.05.2008
                GetEnumFileType = "Excel (XLS)"
            Case 46 ' 12.11.2008
                ' Codes 46, 50 and 54 return three different Bankdata names ("Bankdata 4.0 DK",
                ' "Bankdata 4.0/4.5 DK" and "Bankdata 4.5 Danmark"), so each code stays
                ' distinguishable by its text.
                GetEnumFileType = "Bankdata 4.0 DK"
            Case 47 ' 16.04.2009
                ' Codes 47, 48 and 49 share the "SebScreen" prefix and differ only in the country
                ' part, while code 60 further down returns the separate text "SEB Screen".
                GetEnumFileType = "SebScreen International, fullformat"
            Case 48 ' 16.04.2009
                GetEnumFileType = "SebScreen Denmark, fullformat"
            Case 49 ' 16.04.2009
                GetEnumFileType = "SebScreen Germany, fullformat"
            Case 50 ' 16.04.2009
                GetEnumFileType = "Bankdata 4.0/4.5 DK"
            Case 51 ' 15.10.2010
                GetEnumFileType = "Automatisk avprickning"
            Case 52 '25.11.2010 - Mellomløsning frem til det blir banksending, så lenge - som OCR
                GetEnumFileType = "Bankgirot OCR Simulated"
            Case 53 '13.02.2011 - Where OCR = transfer date, not from date
                GetEnumFileType = "Miderel Innbetaling Kto.inf. utland"
            Case 54 ' 03.05.2011 - Klassen for Bankdata 4.5
                GetEnumFileType = "Bankdata 4.5 Danmark"
            Case 55 ' 08.02.2012 - Klassen for teller-xml oppgjørsfil
                GetEnumFileType = "Teller - XML oppgjørsfil"
                ' Obsolete, ut på grunn av ny csFilename
            Case 56 ' 08.02.2012 - Klassen for teller-xml oppgjørsfil
                GetEnumFileType = "BOLS"
            ' Above 56 the numbering becomes sparse: 57, 58 and 59 have no Case, so those values
            ' return the Case Else text instead of a name.
            Case 60 ' 20.01.2016 - New FileType added for SEB Screen
                GetEnumFileType = "SEB Screen"
            Case 61 ' 20.01.2016 - New FileType added for Valvoro Global On-line (MT101)
                GetEnumFileType = "Valvoro GlobalOn-line (MT101)"
            Case 65 ' 03.03.2016 - New FileType added for Valvoro MT940E Just Credit
                GetEnumFileType = "Handelbanken MT940E Just Credit"
            Case 66 'New Filetype Mapping added 06.09.2016
                GetEnumFileType = "PelnoVik Mapping"
            Case 67 ' 20.01.2016 - New FileType added for ObsaDex Excel utbetalingsfil
                GetEnumFileType = "OBSADEX Excel-utbet"
            Case 71 ' 20.01.2016 - New FileType added for TelepayPlus
                GetEnumFileType = "TelepayPlus"
            Case 61 ' 20.01.2016 - New FileType added for Valvoro MT940E Credit & Debit
                GetEnumFileType = "Valvoro MT940E Credit & Debit" ' as for MT940 export
            Case 74 ' 16.02.2017 - New FileType added for BgMax
                ' Codes 72 and 73 have no Case, so they reach Case Else; the next named code after
                ' 71 is 74.
                GetEnumFileType = "BgMax"
            Case 78 ' 30.08.2017 - New FileType ANBA BTL91
                GetEnumFileType = "ANB Amro BTL91"
            Case 79 ' 20.09.2017 - New FileType Valvoro Banstavemning
                GetEnumFileType = "Valvoro Bankavstemming"
            Case 84 ' 27.02.2017 - New FileType added for DTAZV cross border import (MT10)
                GetEnumFileType = "DTAZV - Cross border"
            Case 88 ' 13.10.2017 - New FileType added for Pain.001 (ISO 20022 format)
                GetEnumFileType = "Pain.001 (ISO 20022)"
            Case 1183 ' 13.10.2017 - New FileType added for Pain.001 (ISO 20022 format)
                GetEnumFileType = "Pain.001 (ISO 20022)"
            Case 90 ' 05.01.2018 - New fileformat PAIN 002 from Belgium
                ' Code 89 has no Case and returns the Case Else text, while 88 and 90 each return
                ' a Pain name.
                GetEnumFileType = "Pain.002 (ISO 20022)"
            Case 93 ' 19.04.2018 - New fileformat Camt.054 debit from ZENMETRO Norway
                ' Codes 91 and 92 have no Case; 93, 94 and 95 all return Camt.054 names, told
                ' apart only by the Debit or Credit qualifier or its absence.
                GetEnumFileType = "Camt.054 Debit (ISO 20022)"
            Case 94 ' 03.10.2018 - New fileformat Camt.054 credit from ZENMETRO Norway
                GetEnumFileType = "Camt.054 Credit (ISO 20022)"
            Case 95 ' 19.04.2018 - New fileformat Camt.054, dont know if credit or debit
                GetEnumFileType = "Camt.054 (ISO 20022)"
                ' 99 was for Danske Bank Universal pain.002, and is 180 now
            Case 99 ' 04.12.2019 added, skal vekk
                GetEnumFileType = "Generic Text"
            Case 102 ' 25.09.2017 - New FileType added for Deutsche Bank Avtalegiro
                ' Codes 100, 101 and 103 have no Case; 102 and 104 are named.
                GetEnumFileType = "Avtalegiro"
            Case 104 ' 2018.08.15 - New FileType MiderelFakturabetalingService
                GetEnumFileType = "Miderel Fakturabetalningsservice"
            Case 107 ' 2019.08.29 - New FileType, SEB Sisu for SAF-T
                GetEnumFileType = "SEB Sisu"
            Case 111 ' 11.11.2019 - Added Miderel CorporateFilePayments
                GetEnumFileType = "Miderel CorporateFilePayments"
            Case 128 '25.08.2023
                GetEnumFileType = "Corporate_Banking_Interbancario"
            ' BabelFiles.FileType members are compared like the literals, in the order written. If
            ' one of their values equalled a literal earlier in this list, the earlier Case's text
            ' would be returned and this Case would never be reached.
            Case BabelFiles.FileType.Camt053 ' = 96 '24.04.2023
                GetEnumFileType = "Camt.053"
            Case BabelFiles.FileType.Total_IN
                ' The returned text "TotalIn" is spelled differently from the member name
                ' Total_IN, so the member name cannot be rebuilt from the returned text.
                GetEnumFileType = "TotalIn"
            ' The 500s block covers 501 to 505, 507 and 508; 506 has no Case and therefore returns
            ' the Case Else text.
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
            Case 507 ' OBSERVE THAT THIS MUST BE CITI-DIRECT!!!!!
                GetEnumFileType = "COACSU"
            Case 508
                GetEnumFileType = "BANSTA_NEGATIVE"
            Case 901
                ' In the 900s only 901, 907 and 995 to 999 are handled here, plus 902, which is
                ' matched together with 1036 further down; any other 9xx value, such as 903, falls
                ' to Case Else.
                GetEnumFileType = "SG_CSV_OCR"
            Case 907
                GetEnumFileType = "Manuelt registret SybeVel"
            Case 995 '21.10.2024 Bankgirot OCR-Simulated with KID
                GetEnumFileType = "Bankgirot OCR-Simulated with KID"
            Case 996 ' Added 22.04.2021, Signalising an Autodetect of BBIn formats. This is a temporary Incomingformat, not to be saved to DB, uesd in frmImportFile
                GetEnumFileType = "BB Auto Detect - incoming payments"
            Case 997
                ' Codes 997, 998 and 999 return names for a mode or source ("One-time format",
                ' "Database", "Report only") rather than a bank file layout, yet they are looked
                ' up exactly like the others.
                GetEnumFileType = "One-time format"
            Case 998
                GetEnumFileType = "Database"
            Case 999
                GetEnumFileType = "Report only"
            Case 1001 '01.09.2021
                ' From 1001 to 1065 every code has a Case, with 1036 handled in a comma list
                ' together with 902. After 1065 the codes thin out: 1066, 1068 to 1071, 1073 to
                ' 1077, 1081 and 1086 to 1088 are among those that reach Case Else.
                GetEnumFileType = "Melnonix Autogiro-engangsfullmakt"
            Case 1002 '10.05.2022
                GetEnumFileType = "Excel utbetalinger for Mitavio Media"
            Case 1003
                GetEnumFileType = "Excel utbetalinger for Nortalix"
            Case 1004
                GetEnumFileType = "Testfil for CREMUL"
            Case 1005
                GetEnumFileType = "Telepay BETFOR0099"
            Case 1006 '07.10.2022
                GetEnumFileType = "Telepay SolbeVex"
            Case 1007 '14.03.2023
                GetEnumFileType = "GARRALIX Ekstern"
            Case 1008 '30.03.2023
                GetEnumFileType = "SybeMex"
            Case 1009 '18.04.2023
                GetEnumFileType = "LanreNo"
            Case 1010 '06.11.2023
                GetEnumFileType = "LanreNo Retur"
            Case 1011 '06.11.2023
                GetEnumFileType = "e-Commerce Logistics"
            Case 1012 '06.11.2023
                GetEnumFileType = "Caltetia"
            Case 1013 '06.11.2023
                GetEnumFileType = "WelteRix"
            Case 1014 '06.11.2023
                GetEnumFileType = "WinOrg"
            Case 1015 '06.11.2023
                GetEnumFileType = "Telepay Unix"
            Case 1016 '21.02.2024
                GetEnumFileType = "VB Intern"
            Case 1017 '02.04.2024
                GetEnumFileType = "Lorlenix In-House"
            Case 1018 '08.04.2024
                GetEnumFileType = "Garrofen Autogiro"
            Case 1019 '26.04.2024
                GetEnumFileType = "MiviNia"
            Case 1020 '03.06.2024
                GetEnumFileType = "evreRia"
            Case 1021 '04.06.2024
                GetEnumFileType = "Dravobex Innbetalinger"
            Case 1022 '24.06.2024
                GetEnumFileType = "OCR for NORLALIX"
            Case 1023 '22.11.2024
                GetEnumFileType = "Navision NorvoVia Reskontro"
            Case 1024 '13.02.2025
                GetEnumFileType = "BACS for Agresso"
            Case 1025 '16.03.2025
                GetEnumFileType = "CyraTor Excel"
            Case 1026 ' ZenmeTro Stockholm, 16.03.2025
                GetEnumFileType = "ZenmeTro Stockholm Excel"
            Case 1027 ' Telepay OCR-filer - 23.04.2025
                GetEnumFileType = "VALROBEX OCR"
            Case 1028 ' Skandiabanken Sverige
                GetEnumFileType = "First Nordic"
            Case 1029 '20.05.2025
                GetEnumFileType = "Tormefen Singapore Salary"
            Case 1030 '22.05.2025
                GetEnumFileType = "File to ZenmeTro Hamburg"
            Case 1031 '04.06.2025
                GetEnumFileType = "Visma Global"
            Case 1032 '16.06.2025
                GetEnumFileType = "VALMELOR"
            Case 1033 '02.07.2025
                GetEnumFileType = "Eldatix Zaldavo"
            Case 1034
                GetEnumFileType = "TelmeNex Report"
            Case 1035
                GetEnumFileType = "Albelio XML"
            ' Both 1036 and 902 give "Selretro". As with 88 and 1183, two codes share one name, so
            ' the returned text does not identify a single code.
            Case 1036, 902
                ' The comma list matches when the code equals either value, and the order of
                ' values within the list does not change the result.
                GetEnumFileType = "Selretro"
            Case 1037 ' April 14 2025
                GetEnumFileType = "PINK/LAAN"
            Case 1038 ' Apr 15 2025
                GetEnumFileType = "Agresso_Evdarel"
            Case 1039
                GetEnumFileType = "Elravia_Scotland"
            Case 1040
                GetEnumFileType = "GarvoNex_Incoming"
            Case 1041
                GetEnumFileType = "Quatetro_Norge"
            Case 1042 ' Start 23.04.2025
                ' Codes 1042, 1043 and 1044 each return separate text even though two of them are
                ' salary names, so a caller can tell them apart by the name alone.
                GetEnumFileType = "LansaliaSingapore"
            Case 1043
                GetEnumFileType = "PGSUK_Salary"
            Case 1044
                GetEnumFileType = "CydazoSG_Salary"
            Case 1045 'Finland
                GetEnumFileType = "Velsavo"
            Case 1046 '14.07.2025
                GetEnumFileType = "Jalvemex_ACH"
            Case 1047 '14.07.2025
                GetEnumFileType = "Visma_Business"
            Case 1048
                GetEnumFileType = "Sage_UK_Bacs"
            Case 1049 '05.08.2025
                GetEnumFileType = "MELVENIX Germany"
            Case 1050
                GetEnumFileType = "Axapta - TelreNor"
            Case 1051 '29.08.2025
                GetEnumFileType = "FentaNor"
            Case 1052 '09.09.2025
                GetEnumFileType = "Navision_DradeVio"
            Case 1053 '29.09.2025
                GetEnumFileType = "NSA"
            Case 1054 '01.10.2025
                GetEnumFileType = "Velriza Outgoing"
            Case 1055 '01.10.2025
                GetEnumFileType = "VelraRa"
            Case 1056 '18.10.2025
                GetEnumFileType = "Garnoto K90"
            Case 1057 '29.10.2025
                GetEnumFileType = "QUANERIABOLS"
            Case 1058 '29.10.2025
                GetEnumFileType = "Velriza Incoming"
            Case 1059 '29.10.2025
                GetEnumFileType = "Velriza Incoming OCR"
            Case 1060 'Januar 2026
                GetEnumFileType = "SG_ClientReporting"
            Case 1061
                GetEnumFileType = "SG_CSV_All"
            Case 1062
                GetEnumFileType = "SI_SIRI"
            Case 1063 ' February 2026
                GetEnumFileType = "TorreZa CSV"
            Case 1064 ' March 2026
                GetEnumFileType = "QuaneRia Fakturafil"
            Case 1065 ' March 2026
                GetEnumFileType = "ObdaZa"
            Case 1067 ' March 2026
                ' Code 1066 has no Case and returns the Case Else text; 1067 is the next named
                ' code.
                GetEnumFileType = "Zalnenia fakturafiler"
            Case 1072 '06.03.2026
                ' Codes 1068 to 1071 have no Case, so they fall to Case Else; 1072 is the next
                ' named code.
                GetEnumFileType = "Zalvozo fondene innbetalinger"
            Case 1078 ' 18.03.2026
                GetEnumFileType = "DNBUS_ACH_Incoming"
            Case 1079 '20.03.2026
                GetEnumFileType = "Velvirel eiendom"
            Case 1080 ' 30.03.2026
                GetEnumFileType = "SG_0001327_PelleVexFactoring"
            Case 1082 '06.04.26
                GetEnumFileType = "VALMELOR_Sweden"
            Case 1083 '03.05.26
                GetEnumFileType = "Zenrevel_Retur"
            Case 1084 '03.05.26
                GetEnumFileType = "Silver_XML"
            Case 1085 '03.05.26
                GetEnumFileType = "S2000 Paymul"
            Case 1089
                ' Codes 1089 and 1090 differ only by the trailing "SDV", so a text comparison must
                ' include the full string to tell them apart.
                GetEnumFileType = "SG Saldofil"
            Case 1090 '21.04.2026
                GetEnumFileType = "SG Saldofil SDV"
            Case 1104
                ' Codes 1091 to 1103 have no Case and return the Case Else text; 1104 is the next
                ' named code.
                GetEnumFileType = "SybeVel bankavstemming"
            Case 1114 '09.01.2026 do they use the same file for both folders, if not then they must have an own filetype
                GetEnumFileType = "MelveNix UK Sage"
            Case 1116 '19.01.2026 odd number so new filetype
                GetEnumFileType = "OCR for Santander" ' OCR-filer som er like ZenmeTro NORs
            Case 1120 '27.01.2026 odd number so new filetype
                GetEnumFileType = "Valrobex Utbytte" ' OCR-filer som er like ZenmeTro NORs
            Case 1122 '27.01.2026
                GetEnumFileType = "DNBUS_ACH_Matching"
            Case 1123 '12.02.2026
                GetEnumFileType = "Lanvitix Salary_FI"
            Case 1124 '10.03.2026
                GetEnumFileType = "INS2000"
            Case 1125 '24.03.2026
                GetEnumFileType = "Solrotix Canada"
            Case 1185 '25.03.26
                ' Code 1185 is matched here, while the nearby 1183 was already matched far above,
                ' beside 88. Case order, not numeric order, decides where a value is found, so a
                ' new code must be checked against the whole list, not just against its
                ' neighbours.
                GetEnumFileType = "GARVETRA Philippines"
            Case 1501 '06.04.26
                ' Codes 1501 to 1506 form a contiguous group of TBI_ names; 1507 and higher values
                ' reach Case Else unless one equals the KTL member tested below.
                GetEnumFileType = "TBI_General"
            Case 1502 '06.04.2026
                GetEnumFileType = "TBI_FI"
            Case 1503 '06.04.2026
                GetEnumFileType = "TBI_ACH"
            Case 1504 '06.04.2026
                GetEnumFileType = "TBI_Salary"
            Case 1505 '06.04.2026
                GetEnumFileType = "TBI_Reference"
            Case 1506 '06.04.2026
                GetEnumFileType = "TBI_Local"
            Case BabelFiles.FileType.KTL ' 27.02.2017
                ' KTL is tested after every literal above, so it returns "KTL" only when its enum
                ' value matches none of the earlier Case values.
                GetEnumFileType = "KTL"
            Case Else
                ' Every value without a Case ends here, including 0, gap values such as 57 or 506,
                ' and any code beyond the listed ones. The text is whatever LRS returns for 60058
                ' with three Nothing arguments, so it need not equal the "Unknown" returned for
                ' -1.
                GetEnumFileType = LRS(60058, Nothing, Nothing, Nothing)
        End Select
    End Function

End Module
