Option Strict Off
Option Explicit On

Imports System.Security.Cryptography.X509Certificates

Partial Module bb_utils

    ''' <summary>
    ''' Codes not listed return an empty string. Codes 660 to 663 return fixed text rather than a
    ''' localized string.
    ''' </summary>
    Public Function bbGetPayCodeString(ByRef sInCode As String) As String
        Dim sCode As String

        bbGetPayCodeString = ""

        sCode = sInCode

        Select Case sCode

            Case "101"
                bbGetPayCodeString = LRS(64006)  '  = "Nets/Aksept debet"
            Case "102"
                bbGetPayCodeString = LRS(64007)  '  = "Nets/Aksept kredit"
            Case "103"
                bbGetPayCodeString = LRS(64008)  '  = "Kassaoppgjør"
            Case "104"
                bbGetPayCodeString = LRS(64009)  '  = "Telegiro"
            Case "105"
                bbGetPayCodeString = LRS(64010)  '  = "Giroblankett"
            Case "106"
                bbGetPayCodeString = LRS(64011)  '  = "Bank Terminal maskinelt"
            Case "150"
                bbGetPayCodeString = LRS(64012)  '  = "Avregningsoppdrag"
            Case "160"
                bbGetPayCodeString = LRS(64013)  '  = "Kontantuttak"
            Case "170"
                bbGetPayCodeString = LRS(64014)  ' = "Bank Overførsels oppdrag"
            Case "175"
                bbGetPayCodeString = LRS(64039)  ' = "Valuta oppdrag"
            Case "177"
                bbGetPayCodeString = LRS(64040)  ' = "Kreditnota"
                'Giro utland:
            Case "201"
                bbGetPayCodeString = LRS(64015)
            Case "202"
                bbGetPayCodeString = LRS(64016)
            Case "203"
                bbGetPayCodeString = LRS(64017)   ' = "Telex"
            Case "204"
                bbGetPayCodeString = LRS(64018)   ' = "Sjekk - Bankdraft"
            Case "205"
                bbGetPayCodeString = LRS(64019)   ' = "Rammegiro"
            Case "250"
                bbGetPayCodeString = LRS(64020)   ' = "MultiGiro"
            Case "270"
                bbGetPayCodeString = LRS(64021)   ' = "AutoGiro"
                '-    Andre innbetalinger:
            Case "301"
                bbGetPayCodeString = LRS(64022)   ' = "Betalingsoppdrag"
            Case "302"
                bbGetPayCodeString = LRS(64023)   ' = "Betalingsoppdrag"
            Case "303"
                bbGetPayCodeString = LRS(64024)   ' = "Trassering"
            Case "401"
                bbGetPayCodeString = LRS(64025)   ' = "Kredittkort"
                'Kreditnota:
            Case "510"
                bbGetPayCodeString = LRS(64026)    ' = "Kreditnota med KID"
            Case "511"
                bbGetPayCodeString = LRS(64027)    ' = "Bank Overførsels oppdrag"
            Case "512"
                bbGetPayCodeString = LRS(64028)    ' = "Telegiro"
            Case "513"
                bbGetPayCodeString = LRS(64029)    ' = "Giroblankett"
            Case "514"
                bbGetPayCodeString = LRS(64030)    ' = "Rammegiro"
            Case "515"
                bbGetPayCodeString = LRS(64031)    ' = "Telex"
            Case "516"
                bbGetPayCodeString = LRS(64032)    ' = "Sjekk - Bankdraft"
            Case "517"
                bbGetPayCodeString = LRS(64033)    ' = "Multigiro"
            Case "518"
                bbGetPayCodeString = LRS(64034)    ' = "Autogiro"
            Case "530"
                bbGetPayCodeString = LRS(64042)   ' = "Trekk/Disk"
            Case "531"
                bbGetPayCodeString = LRS(64043)   ' = "Valuta"
            Case "532"
                bbGetPayCodeString = LRS(64044)   ' = "Alle valutaer"
            Case "601"
                bbGetPayCodeString = LRS(64035)   ' = "Reguleringsfil"
            Case "602"
                bbGetPayCodeString = LRS(64036)   ' = "Løsning av filer"
            Case "603"
                bbGetPayCodeString = LRS(64037)    ' = "Reguleringsfil maskinelt"
            Case "611"
                bbGetPayCodeString = LRS(64038)   ' = "Diverse kort"
            Case "612"
                bbGetPayCodeString = LRS(64041)    ' = "Kortprogrammering"
            Case "660"
                bbGetPayCodeString = "Lockbox"
            Case "661"
                bbGetPayCodeString = "CTX"
            Case "662"
                bbGetPayCodeString = "CCD"
            Case "663"
                bbGetPayCodeString = "PPD"
        End Select
    End Function

    ''' <summary>
    ''' Builds one fixed-width GL line. Each field's offset depends on every field before it, so
    ''' widths and order must stay as they are. The fixed part before sPeriod is 776 characters if
    ''' each PadRight returns exactly the width it is given.
    ''' </summary>
    Public Function WriteAgresso_NORLALIXAgresso_GL(ByVal sBuntNummer As String, ByVal sPreSystem As String, ByVal sVoucherType As String, _
        ByVal sCompanyCode As String, ByVal sGLAccount As String, ByVal sFreeTextVariable As String, _
        ByVal sPeriod As String, ByVal sCurrency As String, ByVal nAmount As Double, _
        ByVal sDate As String, ByVal bPostAgainstObservationAccount As Boolean, ByVal sDim1 As String, _
        ByVal sDim2 As String, ByVal sDim3 As String, ByVal sDim4 As String, ByVal sDim5 As String, ByVal sDim6 As String, ByVal sDim7 As String) As String

        'NORLALIX Agresso
        'GL;12010867             ;NORLALIX_DB       ;           ;US_J18102   ;                   ;               ;      ;     ;  +                       ;                         ;         ;                               ;
        'xxD1 - 25:    Buntnummer valgt av bruker
        'xxD26 - 50:   Preprosess System istf Agresso Brukerident
        'xxD51 - 75:   Buntnavn
        'xxD76 - 90:   Konto - mulig å sette opp postering mot observasjonskonto bensinkort
        '         D91 - 100:   KUN aktuelt første gang ved oppsett av konto, samt Totalkonto. Her skal det posteres
        '                       "M" hvis manuell kontering hvis nettobeløp, samt "-" for totalkonto. Ikke aktuelt for utbetaling.
        '         D101 - 110:   Bedriftsnr
        'xxD111 - 135:  Bedriftsnavn
        'xxD136 - 150:  Valuta (su_x_currency.CURRENCY_ID)
        'xxD151 - 170:  Beløp
        'xxD171 - 176:         Dato valuta (posteringsdato)
        ' D177 - 182:          Dato regnskapet (belastningsdato). Settes her likt som posteringsdato.
        'xxD183 - 188:         FORMAT,   Format, må inneholde: !GL:ACCOUNT_YEAR:GL_CODE:GL_ITEM:ANALYSIS_CODE_GL:<NAVN PÅ KONTO FELT>:RSUM_ACCOUNT    (NAVN PÅ KONTOFELT i begynnelsen var:  ANALYSIS_CODE1_GL)
        'xxD189 - 208:         Terminperiode,settes zero,  for å stemme med Accountformat
        ' D209 - xxx      :     Fritekstvariabel. Settes U-nr C-nr eller tilsvarende
        '   Gruppert:1 eller 0,( Bruker kan velge grupering. Hvis grupperet =|1, beløpet blir summert pr systemkonto pr valuta,
        '                       hvis ikke blir beløp postert med transaksjonsbeløp/totalsum pr dag/pr innbetaling
        '   X1-beløp1 eller -1 hvis innen x1-beløp2           ), derfor må vi ha 2 felt for beløpet, ett med - foran for å fange
        '                       evnt terminnota. Setter den først hvis beløpet er funnet, er pos, settes den i beløp2. X1 er alltid
        '                       lik 1 hvis fornuftig beløp funnet. hvis negativt sett x1 til -1
        '   Hvis innbetaling i norske kroner settes det også inn valutanavn i tillegg. Da får vi med evnt filial nr i beløpMV.
        '   Egentlig er dette kvitteringsrapportlinjer en forrige Autogiro kvitteringer

        Dim sReturnString As String
        On Error GoTo errWriteAgresso_GL

        sReturnString = PadRight(sBuntNummer, 25, " ")                       'Black Box
        sReturnString = sReturnString & PadRight(sPreSystem, 25, " ")       'D26 - 50: PRESYSTEM
        sReturnString = sReturnString & PadRight(sVoucherType, 25, " ")                         'Voucher Type; fast tekst "NORLALIX_DB";
        sReturnString = sReturnString & "GL"

        sReturnString = sReturnString & PadRight(sCompanyCode, 25, " ")                         'Export company
        ' A dash in the account splits it into up to seven 25-character fields, and sDim1 to sDim6
        ' are then ignored. Without a dash, the account and six dimensions fill the same seven
        ' slots.
        If InStr(sGLAccount, "-") > 0 Then
            sReturnString = sReturnString & PadRight(xDelim(sGLAccount, "-", 1), 25, " ")
            sReturnString = sReturnString & PadRight(xDelim(sGLAccount, "-", 2), 25, " ")
            sReturnString = sReturnString & PadRight(xDelim(sGLAccount, "-", 3), 25, " ")
            sReturnString = sReturnString & PadRight(xDelim(sGLAccount, "-", 4), 25, " ")
            sReturnString = sReturnString & PadRight(xDelim(sGLAccount, "-", 5), 25, " ")
            sReturnString = sReturnString & PadRight(xDelim(sGLAccount, "-", 6), 25, " ")
            sReturnString = sReturnString & PadRight(xDelim(sGLAccount, "-", 7), 25, " ")
        Else
            sReturnString = sReturnString & PadRight(sGLAccount, 25, " ")
            sReturnString = sReturnString & PadRight(sDim1, 25, " ")
            sReturnString = sReturnString & PadRight(sDim2, 25, " ")
            sReturnString = sReturnString & PadRight(sDim3, 25, " ")
            sReturnString = sReturnString & PadRight(sDim4, 25, " ")
            sReturnString = sReturnString & PadRight(sDim5, 25, " ")
            sReturnString = sReturnString & PadRight(sDim6, 25, " ")
        End If
        sReturnString = sReturnString & Space(25)
        ' An eighth dash-separated part of the account takes priority over sDim7. When neither is
        ' given, "0" fills the field.
        If xDelim(sGLAccount, "-", 8) <> "" Then
            sReturnString = sReturnString & PadRight(xDelim(sGLAccount, "-", 8), 25, " ")
        Else
            If Not EmptyString(sDim7) Then
                sReturnString = sReturnString & PadRight(sDim7, 25, " ")
            Else
                sReturnString = sReturnString & PadRight("0", 25, " ")  'GenerelTomt
            End If
        End If
        sReturnString = sReturnString & Space(25)
        ' Only a currency code of exactly three characters after trimming is used; anything else,
        ' including an empty value, becomes NOK.
        If Len(Trim(sCurrency)) = 3 Then
            sReturnString = sReturnString & PadRight(Trim(sCurrency), 25, " ")
        Else
            sReturnString = sReturnString & PadRight("NOK", 25, " ")
        End If

        ' The small negative tolerance makes rounding residue just below zero count as positive.
        ' The sign flag " 1" or "-1" is two characters wide, and the amount is written twice, each
        ' right-aligned in 20 characters.
        If nAmount >= -0.0000001 Then
            sReturnString = sReturnString & " 1"
            ' Str always uses a period as the decimal separator and puts a leading space before
            ' positive numbers, which Trim removes. For 12.5 each field is "+12.5" with 15 spaces
            ' in front of it.
            sReturnString = sReturnString & PadLeft("+" & Trim(Str(Math.Abs(nAmount))), 20, " ")
            sReturnString = sReturnString & PadLeft("+" & Trim(Str(Math.Abs(nAmount))), 20, " ")
        Else
            sReturnString = sReturnString & "-1"
            sReturnString = sReturnString & PadLeft("-" & Trim(Str(Math.Abs(nAmount))), 20, " ")
            sReturnString = sReturnString & PadLeft("-" & Trim(Str(Math.Abs(nAmount))), 20, " ")
        End If

        sReturnString = sReturnString & Space(71)

        sReturnString = sReturnString & PadRight(sBuntNummer & " - " & RTrim(sFreeTextVariable), 255, " ")

        ' Right keeps the last eight characters. A shorter date makes the line shorter and shifts
        ' every field after it.
        sReturnString = sReturnString & Right(sDate, 8)      'Valuta DueDate
        sReturnString = sReturnString & Right(sDate, 8)      'Regnskapsdato,DueDate

        sReturnString = sReturnString & Space(15)
        ' sPeriod is written without padding, so its length moves where the trailing blanks start.
        sReturnString = sReturnString & sPeriod
        sReturnString = sReturnString & Space(1278)    'GenerelTomt

        WriteAgresso_NORLALIXAgresso_GL = sReturnString
        Exit Function

errWriteAgresso_GL:

        ' Raises the error again with this function's name as its source.
        Err.Raise(Err.Number, "WriteAgresso_NORLALIXAgresso_GL", Err.Description)

    End Function

    ''' <summary>
    ''' sPath is passed ByVal, so removing the file name never changes the caller's string. The
    ''' folder that is kept still ends with a backslash. When the folder already exists, no dialog
    ''' is shown and the result is True.
    ''' </summary>
    Public Function CheckPath(ByVal sPath As String, ByRef bFilenameIncluded As Boolean, Optional ByRef bMustBeStated As Boolean = True) As Boolean
        ' checks that the stated path exists or can be created
        Dim oFs As valdeNia.BabelFileHandling
        Dim bOK As Boolean
        Dim bFolderOK As Boolean
        Dim iAnswer As Short

        ' check if a path is stated
        bOK = True
        If Not EmptyString(sPath) Then
            bFolderOK = False
            ' if an filename is included in the string, remove it
            If bFilenameIncluded Then
                ' With bFilenameIncluded set, a path with no backslash has no folder part and is
                ' rejected.
                If InStrRev(sPath, "\") > 0 Then
                    sPath = Left(sPath, InStrRev(sPath, "\"))
                    bFolderOK = True
                Else
                    MsgBox(LRSCommon(64080), MsgBoxStyle.Exclamation, LRSCommon(64081))
                    bFolderOK = False
                    bOK = False
                End If
            Else
                bFolderOK = True
            End If

            If bFolderOK Then
                oFs = New valdeNia.BabelFileHandling
                oFs.BackupPath = Trim(sPath)
                If Not oFs.BackupPathExists Then
                    iAnswer = MsgBox(oFs.Message, MsgBoxStyle.Question + MsgBoxStyle.YesNo, LRS(60010))  'Ask for create path
                    'Is the answer Yes?
                    If iAnswer = 6 Then 'yes
                        ' A value above zero from CreateFolderOK is treated as failure to create
                        ' the folder.
                        If oFs.CreateFolderOK > 0 Then
                            MsgBox(oFs.Message & vbCrLf & LRSCommon(64082) & " " & sPath, MsgBoxStyle.Exclamation, LRSCommon(64081))
                            bOK = False
                        Else
                            bOK = True
                        End If
                    Else
                        bOK = False
                    End If
                End If
            End If

        Else
            ' no path stated
            If bMustBeStated Then
                MsgBox(LRSCommon(64083), MsgBoxStyle.Exclamation, LRSCommon(64081))
                bOK = False
            Else
                bOK = True
            End If
        End If

        CheckPath = bOK

    End Function

    ''' <summary>
    ''' Decodes a packed-decimal field where every byte but the last gives two digits, high nibble
    ''' first. In the last byte only the low nibble is a digit; a high nibble of 13 (hex D) makes
    ''' the result negative, and any other value leaves it positive. Example: bytes 12 34 D5 (hex)
    ''' with pScale 2 give "-12345", then -123.45. An empty pd fails in CDbl.
    ''' </summary>
    Private Function TranslatePackedDecimal(ByVal pd As String, ByVal pScale As Integer) As Double
        ' Translate packed decimal (COMP-3-type) to VB-type
        ' 999D, Scale=1, shows 99.9
        ' 999, Scale=0, shows 999

        ' All except last byte is like this:
        ' Most significant has higher number,
        ' We use first "half" of byte only, skip last halfbyte
        ' Least significant data must be on byte ahead, the first "half" is most significant

        ' Last byte is like this:
        ' Most significant is last halfbyte,
        ' BUT First halfbyte is most significant
        ' Least significant is first halfbyte

        ' First/Most significant is sign:
        ' 15/D is minus
        Dim sTMP As String
        Dim iCount As Integer
        Dim nByteValue As Byte
        Dim vChar As Object
        sTMP = ""
        For iCount = 1 To Len(pd)
            nByteValue = Asc(Mid(pd, iCount, 1))
            vChar = Mid(pd, iCount, 1)
            If iCount = Len(pd) Then
                ' The mask keeps a multiple of 16, so this division is exact and compares cleanly
                ' with 13.
                If (nByteValue And 240) / 16 = 13 Then
                    sTMP = "-" & sTMP
                End If
            Else
                sTMP = sTMP & CStr(CInt((nByteValue And 240) / 16))
            End If
            sTMP = sTMP & CStr(nByteValue And 15)
        Next iCount

        TranslatePackedDecimal = CDbl(sTMP)
        If pScale <> 0 Then
            ' Scale moves the decimal point left, so 999 with pScale 1 becomes 99.9.
            TranslatePackedDecimal = TranslatePackedDecimal / (10 ^ pScale)
        End If

    End Function

    ''' <summary>
    ''' Returns the client that owns sAccount, read from the "Client" column. RETRIEVE_CLIENTS2 runs
    ''' only when the first query returns no rows.
    ''' </summary>
    Public Function VISMA_CollectorsRetriveClients(ByVal oERPDal As valdeNia.DAL, _
    ByVal oClient As valdeNia.Client, _
    ByVal sAccount As String, _
    ByVal sCompanyID As String) As String

        Dim sClient As String = String.Empty
        Dim sSQL As String
        Dim sSQL2 As String
        Dim aERPInfoArray(,,) As String
        Dim bx As Boolean
        Dim ix As Long

        aERPInfoArray = GetERPDBInfo(sCompanyID, 5, -1)
        sSQL = ""
        sSQL2 = ""
        'Get the correct SQL into Lists, by reading from eConnector-file
        For ix = 0 To UBound(aERPInfoArray, 3) Step 1
            If UCase(aERPInfoArray(0, 4, ix)) = "RETRIEVE_CLIENTS" Then
                sSQL = aERPInfoArray(0, 0, ix)
            End If
            If UCase(aERPInfoArray(0, 4, ix)) = "RETRIEVE_CLIENTS2" Then
                sSQL2 = aERPInfoArray(0, 0, ix)
            End If
        Next ix
        bx = True
        If EmptyString(sSQL) Then
            bx = False
        End If
        If EmptyString(sSQL2) Then
            bx = False
        End If
        ' Both statements must be configured, even when the first one is enough.
        If bx = False Then
            Err.Raise(19508, "LoadSQLs", LRS(19508, oClient.Client_ID.ToString))
        Else

            ' Single quotes are doubled before the account replaces BB_AccountNo, which is matched
            ' in any letter case, so the value stays inside a quoted SQL literal.
            sSQL = Replace(sSQL, "BB_AccountNo", Replace(sAccount, "'", "''"), 1, -1, CompareMethod.Text)
            oERPDal.SQL = sSQL
            If oERPDal.Reader_Execute(-1) Then
                If oERPDal.Reader_HasRows Then
                    ' When several rows match, the client from the last row read is kept.
                    Do While oERPDal.Reader_ReadRecord
                        sClient = oERPDal.Reader_GetString("Client", True)
                    Loop
                Else
                    'Try SQL 2
                    sSQL2 = Replace(sSQL2, "BB_AccountNo", Replace(sAccount, "'", "''"), 1, -1, CompareMethod.Text)
                    oERPDal.SQL = sSQL2
                    If oERPDal.Reader_Execute(-1) Then
                        If oERPDal.Reader_HasRows Then
                            Do While oERPDal.Reader_ReadRecord
                                sClient = oERPDal.Reader_GetString("Client", True)
                            Loop
                        Else
                            'Raise an error
                            If Not RunTime() Then
                                'Set a hc client
                                sClient = "280"
                            Else
                                Err.Raise(15708, "VISMA_CollectorsRetrieveClients", LRS(15708, sAccount))
                            End If
                        End If
                    Else
                        Err.Raise(45002, , oERPDal.ErrorMessage)
                    End If
                End If
            Else
                Err.Raise(45002, , oERPDal.ErrorMessage)
            End If
        End If

        ' Rows that hold a blank Client also end up here and raise error 15708.
        If EmptyString(sClient) Then
            'Raise an error
            Err.Raise(15708, "VISMA_CollectorsRetrieveClients", LRS(15708, sAccount))
        End If

        VISMA_CollectorsRetriveClients = sClient

    End Function

End Module
