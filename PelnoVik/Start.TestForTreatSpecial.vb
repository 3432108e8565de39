' Routes a loaded set of payment files to the customer-specific adjustment chosen by a text code.
' TestForTreatSpecial matches the code in one long Select Case and calls the routine, or short
' fixed sequence of routines, that the matching branch names. It folds each routine's Boolean
' result into a local failure flag, which becomes the return value. Through the ByRef bExitFor it
' also hands the caller a True or False that is fixed per code. Many branches skip their routine
' when the collection is empty. After the Select, a separate substring test on the same code can
' add a payment-type split.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Net.Mail
Imports valdeNia.BabelFiles
Imports System.Reflection
Imports System.IO.Ports
Imports System.Linq

Partial Module Start
#Region "Declarations"
    'Treat specelcase are specific for certain customers - therefor 
    ' you should really keep this code in this modul (Start.vb) and 
    ' not move it to a separate module. It gives walt else stange answers
    ' to be in the code one and not have to search in other modules/files
    Private Function TestForTreatSpecial(ByVal sSpecial As String, ByRef oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer, ByVal oProfile As valdeNia.Profile, ByRef bExitFor As Boolean, ByVal bLog As Boolean, ByVal oBabelLog As vbLog.vbLogging, ByVal bSilent As Boolean) As Boolean
        ' Applies the adjustment chosen by sSpecial and returns False only if some treatment it
        ' called returned False. iResult is a failure flag. It starts at 0 and any
        ' failing step sets it to -1. A later success in the same call does not clear it. A code
        ' that matches no Case and does not contain SPLITPAYMENTTYPES changes nothing. It also
        ' leaves bExitFor as the caller passed it and returns True.
        Dim iResult As Integer

        ' Matching is on the whole code string. A Case with several labels, such as "AUREUS",
        ' "TRN", sends each of those codes down the same branch. A code that only contains a
        ' label, such as "BKK2", matches nothing. At most one branch runs per call, so one code
        ' can never start two customers' treatments through this Select.
        Select Case sSpecial

            ' Most branches follow the same pattern. A False from the routine sets iResult to -1,
            ' and then bExitFor gets a fixed value for this code whether or not the routine
            ' succeeded. So if TreatTeldafen_Return fails, bExitFor is still True and the function
            ' returns False.
            Case "FALCK_RETUR"
                If Not TreatZaldeVia.TreatTeldafen_Return(oBabelFiles) Then iResult = -1
                bExitFor = True

            Case "AUREUS", "TRN"
                ' TreatNotAvailable receives only a routine name as text, never oBabelFiles or the
                ' profile, so it cannot reach the files through its arguments. Its Boolean result
                ' is folded into iResult exactly like a real treatment's result.
                If Not TreatNotAvailable("TreatAureus") Then iResult = -1
                bExitFor = True

            Case "EIDSIVA"
                If Not TreatNotAvailable("TreatEidsiva") Then iResult = -1
                bExitFor = True

            Case "ODFJELL_SG"
                If Not TreatSpecial.TreatQuamenix_SG(oBabelFiles) Then iResult = -1
                bExitFor = False ' do also add other treatspecials
            Case "EMENTOR_DK"
                If Not TreatSpecial.TreatValroren_DK(oBabelFiles) Then iResult = -1
                bExitFor = False ' do also add other treatspecials

            Case "DNBANOKK"
                ' Among the VALMELOR/PGS codes, DNBANOKK, PGSCANADA and PGSNO_UK_SALARY set
                ' bExitFor True. PGSTREASURY, PGSUK, PGSNO_OTHER_SALARY, PGS_ARROW, PGS_TBI_UK and
                ' PGSTREASURYFINANCIAL set it False. The flag therefore follows the code, not the
                ' routine family, and a change to one of these routines does not change it.
                If Not TreatSpecial.TreatVALMELOR(oBabelFiles) Then iResult = -1
                bExitFor = True

            Case "PGSTREASURY"
                If Not TreatSpecial.TreatVALMELORTreasury(oBabelFiles) Then iResult = -1
                bExitFor = False

            Case "PGSCANADA"
                If Not TreatSpecial.TreatVALMELOR_CanadaSalary(oBabelFiles) Then iResult = -1
                bExitFor = True


            Case "PGSUK"
                If Not TreatSpecial.TreatPGSUK(oBabelFiles) Then iResult = -1
                bExitFor = False

            Case "PGSNO_UK_SALARY"
                If Not TreatSpecial.TreatPGSNO_UK_Salary(oBabelFiles) Then iResult = -1
                bExitFor = True

            Case "PGSNO_OTHER_SALARY"
                If Not TreatSpecial.TreatPGSNO_Other_Salary(oBabelFiles) Then iResult = -1
                bExitFor = False

            Case "PGS_ARROW", "PGS_TBI_UK"
                ' PGS_ARROW and PGS_TBI_UK share this branch, and the routine gets only
                ' oBabelFiles. It therefore cannot tell which of the two codes selected it, and
                ' both codes always get identical treatment.
                If Not TreatSpecial.TreatVALMELOR_Arrow(oBabelFiles) Then iResult = -1
                bExitFor = False

            Case "PGSTREASURYFINANCIAL"
                If Not TreatSpecial.TreatVALMELORTreasuryFinancial(oBabelFiles) Then iResult = -1
                bExitFor = False

                'New 25.03.2015
            Case "HAFSLUND", "HAFSLUNDTELEPAY", "FJERNVARMETELEPAY", "NORGESENERGITELEPAY"
                ' The four HAFSLUND-style codes share one routine, and this is one of the few
                ' branches that passes sSpecial on, so the routine can act on which of the four
                ' codes was used. The branch reads oProfile.Custom1Value itself, so oProfile must
                ' not be Nothing for these codes. If it is, the language raises a
                ' NullReferenceException before the routine is called.
                If Not TreatSpecial.TreatMisalio(oBabelFiles, oProfile.Custom1Value, sSpecial, bLog, oBabelLog) Then iResult = -1
                bExitFor = True

            Case "GEHEALTHCARE"
                If Not TreatNotAvailable("TreatGEHealthCare") Then iResult = -1
                bExitFor = True

                'New 2010.03.29
                'Description:
                'Remove all leading zeros from long KID numbers where the total length is 23 digits.
                'When total length of KID equals 24 digits, all leading zeros shall be removed regarding long KID numbers.
            Case "CRENO"
                If Not TreatSpecial.TreatAlbelio(oBabelFiles) Then iResult = -1
                bExitFor = True

                'New 2008.03.17
            Case "LINDORFF"
                ' LINDORFF passes oProfile, the logging flag and logger, and an empty string as
                ' the last argument. SISMO makes the identical call, and AIG makes it with "AIG"
                ' instead of the empty string.
                If Not TreatSpecial.TreatEvdarel(oBabelFiles, bLog, oBabelLog, oProfile, "") Then iResult = -1
                bExitFor = True

                'New 2010.06.15
            Case "LINDORFFOCRONLY"
                ' The OCR-only variant gets only the files, so no profile or logging settings
                ' reach it, unlike the plain LINDORFF branch above.
                If Not TreatSpecial.TreatEvdarelOCROnly(oBabelFiles) Then iResult = -1
                bExitFor = True

            Case "SISMO"
                ' Same call and same arguments as LINDORFF, so SISMO and LINDORFF get identical
                ' treatment and the same True for bExitFor.
                If Not TreatSpecial.TreatEvdarel(oBabelFiles, bLog, oBabelLog, oProfile, "") Then iResult = -1
                bExitFor = True

                'November 2010: Part of new project PRSG7644
            Case "CANALDIGITAL_DK"
                ' Of the two CANALDIGITAL codes, only the DK routine gets iFileSetup_ID. The SE
                ' branch further down passes the files alone, and both set bExitFor False.
                If Not TreatSpecial.TreatSelvaTix_DK(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = False

                'New 27.04.2011
            Case "QXL_DK"
                If Not TreatSpecial.TreatVALROBEX_DK(oBabelFiles) Then iResult = -1
                bExitFor = False

            Case "REITAN_DANMARK"
                If Not TreatSpecial.TreatTordelix_Danmark(oBabelFiles) Then iResult = -1
                bExitFor = True

                'New 2011.02.22
                'Description:
                '====================
                'Copy first transliner first 25 letters into Unique Reference.
                'New 2011.04.13
            Case "HOFFMANN"
                If Not TreatNotAvailable("TreatHoffmann") Then iResult = -1
                bExitFor = False

                'New with new file, 10.04.2011
                'Må legge inn sortering av recordene pr partinummer.
            Case "NORLI"
                If Not TreatNotAvailable("TreatNorli") Then iResult = -1
                bExitFor = False

            Case "CANALDIGITAL_SE"
                If Not TreatSpecial.TreatSelvaTix_SE(oBabelFiles) Then iResult = -1
                bExitFor = False

            Case "CRENO_OCRTP"
                If Not TreatSpecial.TreatAlbelio_OCRTP(oBabelFiles) Then iResult = -1
                bExitFor = False
            Case "KIWI"
                If Not TreatSpecial.TreatKiwi(oBabelFiles) Then iResult = -1
                bExitFor = False
            Case "JOTUN_SE_NO"
                ' Both JOTUN codes pass oProfile without reading any of its members here, so this
                ' branch itself does not dereference the profile. Whatever the routines need from
                ' it is read inside them.
                If Not TreatSpecial.TreatValdalor_SE_NO(oBabelFiles, oProfile) Then iResult = -1
                bExitFor = False
            Case "JOTUN_SE_SE"
                If Not TreatSpecial.TreatValdalor_SE_SE(oBabelFiles, oProfile) Then iResult = -1
                bExitFor = False
            Case "FASTINC", "USACH", "DNV"
                ' FASTINC, USACH and DNV share one routine that takes only the files, so the three
                ' codes behave identically. DNV_US_CREMUL further down is a separate code with its
                ' own routine.
                If Not TreatZaldeVia.Treat_ZalriTecInc(oBabelFiles) Then iResult = -1
                bExitFor = False
            Case "NORSTAT"
                ' The Count check means that with an empty collection TreatNotAvailable is never
                ' called. In that case iResult stays 0 and the function returns True. bExitFor is
                ' still set True, because the assignment sits after End If.
                If oBabelFiles.Count > 0 Then
                    If Not TreatNotAvailable("TreatNorstat") Then iResult = -1
                End If
                bExitFor = True
            Case "DTAUS_DKK"
                If Not TreatSpecial.TreatDTAUS_DKK(oBabelFiles) Then iResult = -1
                bExitFor = False

            Case "COOPFINNMARK", "SORTERDATO"
                ' COOPFINNMARK and SORTERDATO share this routine, which takes no setup id or
                ' profile, so both codes get the same treatment.
                If Not TreatSpecial.TreatZalnoTor(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 18.02.2013
                'Description:
                '====================
                'Split Groups based on PmtDate
                'Send each paymentdate as a separate payment to easy control of total postings each date
                'First in additional profile. Might have to make global
            Case "FIRSTSECURITIES"
                If oBabelFiles.Count > 0 Then
                    ' With zero files the routine is skipped, and the call still counts as
                    ' success. The two RETUR variants below follow the same pattern, and each of
                    ' the three codes passes iFileSetup_ID to its own routine.
                    If Not TreatSpecial.TreatTorviLor(oBabelFiles, iFileSetup_ID) Then iResult = -1
                End If
                bExitFor = True

                'New 31.10.2013
                'Description:
                '====================
                'Will sort "retur" on mats from UTBET1.X and UTBET42
            Case "FIRSTSECURITIESRETURUTBET"
                If oBabelFiles.Count > 0 Then
                    If Not TreatSpecial.TreatTorviLorReturUtbet(oBabelFiles, iFileSetup_ID) Then iResult = -1
                End If
                bExitFor = True
                'New 31.10.2013
                'Description:
                '====================
                'Will sort "retur" on mats from INNBET1.X and INNBET42
            Case "FIRSTSECURITIESRETURINNBET"
                If oBabelFiles.Count > 0 Then
                    If Not TreatSpecial.TreatTorviLorReturInnbet(oBabelFiles, iFileSetup_ID) Then iResult = -1
                End If
                bExitFor = True
            Case "FONDET FOR REGIONALE"
                If oBabelFiles.Count > 0 Then
                    ' The code contains a space, "FONDET FOR REGIONALE", and must match exactly,
                    ' spaces included. The same applies to "RIIS BILGLASS", "CARDO ENTRANCE", "SG
                    ' FINANS" and "FAROE NO".
                    If Not TreatSpecial.TreatFondetAddDates(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True

                'New 10.09.2013
            Case "RIIS BILGLASS"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.TreatNorlevelBilglass(oBabelFiles, iFileSetup_ID) Then iResult = -1
                End If
                bExitFor = True
                'New 11.10.2013
            Case "JUSTERSALDO"
                If oBabelFiles.Count > 0 Then
                    If Not TreatSpecial.TreatJusterSaldo(oBabelFiles, iFileSetup_ID) Then iResult = -1
                End If
                bExitFor = True
            Case "TEEKAY_UK_SALARY"
                ' Of the three TEEKAY_UK codes, only the salary-return code sets bExitFor True.
                ' The outgoing salary code and the plain UK code set it False. None of the three
                ' routines gets a setup id or profile.
                If Not TreatZaldeVia.TreatDorrorel_UK_Salary(oBabelFiles) Then iResult = -1
                bExitFor = False

            Case "TEEKAY_UK_SALARYRETURN"
                If Not TreatZaldeVia.TreatDorrorel_UK_SalaryReturn(oBabelFiles) Then iResult = -1
                bExitFor = True

            Case "TEEKAY_UK"
                If Not TreatZaldeVia.TreatDorrorel_UK(oBabelFiles) Then iResult = -1
                bExitFor = False
            Case "LINDORFF_TNT"
                If Not TreatZaldeVia.TreatEvdarel_TNT(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "COMINOR"
                If Not TreatZaldeVia.TreatLorveren(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "BASISBETALINGER"
                If oBabelFiles.Count > 0 Then
                    If Not TreatSpecial.TreatBasisBetalinger(oBabelFiles, iFileSetup_ID) Then iResult = -1
                End If
                bExitFor = True
            Case "DEKKMANN_KID"
                If oBabelFiles.Count > 0 Then
                    ' This routine receives both oProfile and iFileSetup_ID, and it is called only
                    ' when at least one file is loaded.
                    If Not TreatDorvatra.TreatRalvinex_KID(oBabelFiles, oProfile, iFileSetup_ID) Then iResult = -1
                End If
                bExitFor = True
            Case "AON"
                If oBabelFiles.Count > 0 Then
                    'Remove bets where amount = 0,00
                    If Not TreatSpecial.RemoveZeroAmountPayments(oBabelFiles) Then iResult = -1
                    ' The batch reorganisation runs after zero-amount payments are removed, so it
                    ' only sees the remaining payments. It also runs when the removal step fails,
                    ' because a failure only marks iResult and does not leave the branch.
                    If Not TreatDorvatra.OrganizeBatchesInDomesticAndOriginal(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            Case "AONRETUR"
                If Not TreatZaldeVia.Treat_DorleriaReturn(oBabelFiles) Then iResult = -1
                bExitFor = True

            Case "BROENDBY", "RIEBER"
                If oBabelFiles.Count > 0 Then
                    ' BROENDBY and RIEBER share this routine and set bExitFor False. With an empty
                    ' collection the routine is skipped, but the False is still assigned.
                    If Not TreatZaldeVia.TreatGaltarel(oBabelFiles) Then iResult = -1
                End If
                bExitFor = False

            Case "HUSLEIEPARTNER"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.TreatBratator(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
                'New 30.05.2014
            Case "CARDO ENTRANCE"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.TreatZenririoEntrance(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
                'New 24.06.2014
            Case "CUVECO"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.TreatZendelor(oBabelFiles) Then iResult = -1
                    ' Here bExitFor is assigned inside the Count check. For an empty collection
                    ' CUVECO therefore leaves bExitFor exactly as the caller passed it, while the
                    ' function still returns True.
                    bExitFor = True
                End If

                'Changed 29.08.2014 - PaymentType to Domestic/International sorted
            Case "BERGENENERGIPAYMUL"
                ' The branch passes iFileSetup_ID and sets bExitFor False, whether or not the
                ' routine succeeds.
                If Not TreatZaldeVia.TreatGalneNorPaymul(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = False


                'New 07.10.2014
            Case "MIKITRAVEL"
                If Not TreatZaldeVia.TreatLanvanoTravel(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True

            Case "MIKITRAVELSEND"
                If Not TreatZaldeVia.TreatSyvoVelSend(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True

            Case "BKK", "SPLITKID"
                ' BKK and SPLITKID share this call, which passes the setup id, the profile and an
                ' empty final string but not sSpecial. The routine therefore cannot tell the two
                ' codes apart.
                If Not TreatZaldeVia.TreatNORLALIX_SplitBasedOnKID(oBabelFiles, iFileSetup_ID, oProfile, "") Then iResult = -1
                bExitFor = True

            Case "NHSTXML_UK"
                ' Among the NHST codes that are not returns, NHSTXML_UK is the only one that sets
                ' bExitFor True. NHST_UK, NHST_SG, NHSTXML_US and NHST_US all set it False. Only
                ' NHST_UK and NHST_US call routines that take the files alone.
                If Not TreatZaldeVia.TreatNHSTXML_UK(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True

            Case "NHST_UK"
                If Not TreatZaldeVia.TreatSOLVETRO_UK(oBabelFiles) Then iResult = -1
                bExitFor = False

            Case "NHST_SG"
                If Not TreatZaldeVia.TreatSOLVETRO_SG(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = False

            Case "NHSTXML_US"
                If Not TreatZaldeVia.TreatNHSTXML_US(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = False

            Case "NHST_US"
                If Not TreatZaldeVia.TreatSOLVETRO_US(oBabelFiles) Then iResult = -1
                bExitFor = False

            Case "NHST_UK_RETUR", "NHST_SG_RETUR"
                ' The UK and SG return codes both use the UK return routine, so a change to it
                ' affects SG returns as well.
                If Not TreatZaldeVia.TreatSOLVETRO_UK_Return(oBabelFiles) Then iResult = -1
                bExitFor = True

            Case "NHSTXML_LONN"
                ' This branch assigns no bExitFor, so the caller's value passes through unchanged,
                ' unlike NHST_LONN just below, which sets it False.
                If Not TreatZaldeVia.TreatNHSTXML_Lonn(oBabelFiles, iFileSetup_ID) Then iResult = -1
            Case "NHST_LONN"
                If Not TreatZaldeVia.TreatSOLVETRO_Lonn(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = False
            Case "NHST_SG_LONN"
                ' NHST_SG_LONN makes exactly the same call as NHST_LONN, so the two codes differ
                ' only in their label.
                If Not TreatZaldeVia.TreatSOLVETRO_Lonn(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = False
                'New 09.01.2015
            Case "SG_LEASING"
                If Not TreatDorvatra.TreatQuaneRia_Leasing(oBabelFiles) Then iResult = -1
                bExitFor = True

            Case "SGFINANS_LEASING"
                ' SGFINANS_LEASING makes the same call as SG_LEASING above, with the same single
                ' argument and the same True for bExitFor.
                If Not TreatDorvatra.TreatQuaneRia_Leasing(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 09.04.2015
            Case "DNV_US_CREMUL"
                If Not TreatZaldeVia.TreatMelveNix_US_Cremul(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 20.04.2015
                'Excel creation ISO20022
            Case "ZENMETRO_EXCEL_ISO20022"
                If Not TreatZaldeVia.TreatZenmeTro_Excel_ISO20022(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 15.05.2015
            Case "FALCK"
                If Not TreatZaldeVia.TreatTeldafenCollection(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 02.09.2015
            Case "FALCK_OCR"
                If Not TreatZaldeVia.TreatTeldafen_OCR(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 04.05.2015
            Case "ROHNESELMERRETURN"
                If oBabelFiles.Count > 0 Then
                    ' The return routine gets oProfile as well as the files. The non-return
                    ' ROHNESELMER code further down calls a separate routine with the same two
                    ' arguments.
                    If Not TreatDorvatra.TreatJalmelio_Return(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
                'New 12.08.2015
            Case "F&H"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_MiroRex(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
                'New 13.10.2015
            Case "JERNIA"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_Telriro(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
                'New 23.05.2016
            Case "DOLPHIN"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_Dolphin(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = False
                'New 04.10.2016
            Case "CREATE_RETURN1_TELEPAY"
                If oBabelFiles.Count > 0 Then
                    ' The two CREATE_RETURN telepay codes call separate routines with identical
                    ' arguments. Both are skipped on an empty collection, and both set bExitFor
                    ' True.
                    If Not TreatDorvatra.Treat_CreateReturn1Telepay(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
                'New 04.10.2016
            Case "CREATE_RETURN2_TELEPAY"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.Treat_CreateReturn2Telepay(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
                'New 18.01.2018
            Case "KRAFT&KULTUR"
                If Not TreatNotAvailable("TreatKraftKultur") Then iResult = -1
                bExitFor = True
                'New 23.05.2018
            Case "VALROBEX_OW_FROMBANK"
                If Not TreatDorvatra.TreatValrobex_OW_Rejected(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 06.07.2018
            Case "ANDRESENBIL"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatWelrorixBil(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "KLAVENESS"
                If Not TreatNotAvailable("TreatKlaveness") Then
                    iPelnoVikCancel = 0
                End If
                bExitFor = True
            Case "VECTOR"
                If Not TreatSpecial.TreatCreateTelepay2ReturnFile(oBabelFiles, sSpecial, iFileSetup_ID) Then iPelnoVikCancel = -1
                bExitFor = True
            Case "KERSTIN"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatDalravio(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
                'New 17.09.2018
            Case "OSLOKOMMUNEHELSE"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatRalnoVoHelse(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "FJORDKRAFT_TEST"
                ' The profile's FileSetups is indexed by iFileSetup_ID, and the first input file
                ' name from that setup is handed to the routine. The profile must therefore hold a
                ' setup under that key, and oProfile must not be Nothing.
                If Not TreatDorvatra.TreatTorsatia_Test(oBabelFiles, oProfile.FileSetups(iFileSetup_ID).FileNameIn1) Then iResult = 0
                bExitFor = True

            Case "OMV", "SG_OUTGOING"
                If oBabelFiles.Count > 0 Then
                    ' OMV and SG_OUTGOING share the domestic/international batch split, and it
                    ' runs only when at least one file is loaded.
                    If Not TreatZaldeVia.TreatSplitBatchInDomesticAndInt(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
                'New 09.09.2019
            Case "ROHNESELMER"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.TreatJalmelio(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
                'New 29.08.2019 Client Reporting (incoming)
            Case "SGCLIENTREPORTING"
                If Not TreatNotAvailable("TreatSGClientReporting") Then iResult = -1
                bExitFor = True
                'New 23.09.2019
            Case "SGBOLS"
                If Not TreatSpecial.TreatSGBOLS(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 02.10.2019 - Factoring
            Case "SGFACTORING"
                ' This is the only branch that passes bSilent, together with the logging flag and
                ' logger. Every other branch ignores bSilent.
                If Not TreatSpecial.TreatSGFactoring(oBabelFiles, bLog, oBabelLog, bSilent) Then iResult = -1
                bExitFor = True
                'New 25.10.2019
            Case "NEWPHONE"
                If Not TreatSpecial.TreatSG_ZalneNia(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 19.11.2019
            Case "ZALARIS"
                If Not TreatNotAvailable("TreatZalaris") Then iResult = -1
                bExitFor = True
                'New 13.01.2021
            Case "SMITHNEPHEW"
                If Not TreatNotAvailable("TreatSmithNephew") Then iResult = -1
                bExitFor = True
                'New 24.01.2020
            Case "ADVOKAT_STORENG"
                If Not TreatNotAvailable("TreatExtractInfoFromKID") Then iResult = -1
                bExitFor = True
                'New 08.04.2020
            Case "IGNIS"
                If Not TreatNotAvailable("TreatIGNIS") Then iResult = -1
            ' IGNIS assigns no bExitFor, so the caller's value passes through. PGS_SWEDEN,
            ' SINGAPOREACH, ACERGYSG, KEEP_REJECTED_ONLY, RAGNSELLS_DOMESTIC and VIDEOTEL_FASTER
            ' below behave the same way.
            Case "AIG"
                ' TreatTempVitalSkade runs first, and only when vb_Utils.RunTime() returns False.
                ' When RunTime() is True, the AIG branch starts directly with the shared
                ' TreatEvdarel call.
                If Not vb_Utils.RunTime() Then
                    If Not TreatSpecial.TreatTempVitalSkade(oBabelFiles) Then iResult = -1
                End If
                ' This is the same routine LINDORFF and SISMO use. The only difference is the
                ' final argument "AIG" in place of an empty string.
                If Not TreatSpecial.TreatEvdarel(oBabelFiles, bLog, oBabelLog, oProfile, "AIG") Then iResult = -1
                ' All AIG steps run in sequence even when an earlier one fails, because each If
                ' only records failure in iResult. For example, if TreatTempVitalSkade fails and
                ' both later calls succeed, the function still returns False.
                If Not TreatNotAvailable("TreatAIG") Then iResult = -1
                bExitFor = True
            Case "ERGOGROUP"
                If Not TreatSpecial.TreatBrisalioGroup(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "ERGOREMITTERING"
                If Not TreatSpecial.TreatBrisalioRemittering(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 06.04.2021
            Case "PGS_SWEDEN"
                If Not TreatSpecial.TreatVALMELOR_SWEDEN(oBabelFiles) Then iResult = -1
                'New 07.05.2021 Singapore ACH
            Case "SINGAPOREACH"
                If Not TreatSpecial.TreatSingaporeACH(oBabelFiles) Then iResult = -1
            Case "ACERGYSG"
                If Not TreatSpecial.TreatPelrevexSG(oBabelFiles) Then iResult = -1
                'New 29.04.2021
            Case "HÅG"
                ' The code contains a non-ASCII letter and must match exactly as written. sSpecial
                ' and iFileSetup_ID are both passed on to the routine.
                If Not TreatSpecial.MergeAndTrimFreetext(oBabelFiles, sSpecial, iFileSetup_ID) Then iResult = -1
                bExitFor = True
                'New 18.01.2022
            Case "ULEFOS_SF"
                ' The four Boolean literals are fixed for this code. There is no Count check, so
                ' the routine is called even with an empty collection.
                If Not TreatSpecial.TreatExtractKIDFromFreetext(oBabelFiles, True, False, True, True) Then iResult = -1
                bExitFor = True
            Case "KEEP_REJECTED_ONLY"
                If Not TreatSpecial.TreatKeepRejectedOnly(oBabelFiles) Then iResult = -1
            Case "VALROBEX"
                If oBabelFiles.Count > 0 Then
                    ' Only the import format of the first file (index 1) is checked. If it is not
                    ' Valrobex_NO, nothing is changed, the call still counts as success and
                    ' bExitFor is set True.
                    If oBabelFiles(1).ImportFormat = valdeNia.BabelFiles.FileType.Valrobex_NO Then
                        If Not TreatNotAvailable("TreatValrobexExtractKID") Then iResult = -1
                    End If
                End If
                bExitFor = True
                'New 22.09.2022
            Case "XTRAPERSONELL_ARBEIDSGIVER"
                If oBabelFiles.Count > 0 Then
                    ' The employer variant runs one routine, while XTRAPERSONELL_SE below runs a
                    ' three-step sequence. The two codes share no steps apart from the
                    ' TreatzenmeTor name stem.
                    If Not TreatSpecial.TreatzenmeTorArbeidsgiver(oBabelFiles, iFileSetup_ID) Then iResult = -1
                End If
                bExitFor = True
                'New 27.10.2022
            Case "SKAGENFONDENE_SE"
                If oBabelFiles.Count > 0 Then
                    If Not TreatNotAvailable("TreatSkagenFondene_SE") Then iPelnoVikCancel = -1
                End If
                bExitFor = True
            Case "DSS_LONNSAP"
                If Not TreatZaldeVia.TreatSOLLATRA_LonnSAP(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True
            Case "HORDALAND FYLKESKOMMUNE"
                If oBabelFiles.Count > 0 Then
                    If Not TreatSpecial.TreatEldarelFylke(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            Case "PAYEX"
                If oBabelFiles.Count > 0 Then
                    If Not TreatSpecial.TreatVelnemex(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            Case "XTRAPERSONELL_SE"
                If oBabelFiles.Count > 0 Then
                    If Not TreatSpecial.TreatzenmeTor(oBabelFiles, iFileSetup_ID) Then iResult = -1
                    ' Batches are organised after TreatzenmeTor and before the Excel report, so
                    ' the report sees the reorganised batches. All three steps run even if an
                    ' earlier one fails.
                    If Not TreatDorvatra.OrganizeBatchesInDomesticAndOriginal(oBabelFiles) Then iResult = -1
                    'XNET 13.02.2023 - Added next If
                    If Not TreatSpecial.TreatzenmeTor_ExcelReport(oBabelFiles, oProfile) Then iResult = -1
                    ' bExitFor is set only inside the Count check. An empty collection therefore
                    ' leaves the caller's value unchanged.
                    bExitFor = True
                End If
                'New 01.11.2022
            Case "GRIEGSTARCAD"
                If oBabelFiles.Count > 0 Then
                    If Not TreatSpecial.TreatCyverioStarCAD(oBabelFiles) Then iResult = -1
                End If
                bExitFor = False
            Case "GASSCO_RETURN"
                If Not TreatZaldeVia.TreatFentedex_Return(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True
            Case "VINGCARD_OUT"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.TreatAlnetro_Payment(oBabelFiles, iFileSetup_ID) Then iResult = -1
                End If
                bExitFor = True
            Case "SG FINANS"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.Treat_QuaneRiaBGMax(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            ' The three DEDICARE_LONN codes share one routine. "DEDICARELONN_DK", without the
            ' underscore before LONN, is a different code that goes to the _DK routine just below.
            Case "DEDICARE_LONN", "DEDICARE_LONN_SE", "DEDICARE_LONN_DK"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatSolvinoLonn(oBabelFiles, iFileSetup_ID) Then iResult = -1
                End If
                bExitFor = True

            Case "DEDICARELONN_DK"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatSolvinoLonn_DK(oBabelFiles, iFileSetup_ID) Then iResult = -1
                End If
                bExitFor = True

            Case "CREDICARE_OCR"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatEvronor_OCR(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True

            Case "CREDICARE_TELEPAY"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatEvronor_Telepay(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            Case "SEBISO20022_SKULD"
                If oBabelFiles.Count > 0 Then
                    If Not TreatNotAvailable("TreatSkuld") Then iResult = -1
                End If
                bExitFor = True
            Case "KRIFON"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_Dallavik(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = False
            Case "TORM"
                ' Unlike the neighbouring KRIFON and FRANKS branches, TORM has no Count check and
                ' sets bExitFor True rather than False.
                If Not TreatZaldeVia.Treat_Cytelio(oBabelFiles, oProfile) Then iResult = -1
                bExitFor = True
            Case "FRANKS"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_Brimetra(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = False
            Case "PLATOU_US_RETURN"
                If Not TreatZaldeVia.TreatLandanix_US_Return(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "FRANKMOHN_RETURN"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.TreatFrankIxviraReturn(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "LMTIETOPALVELUT"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_CalnoNor(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = False
            Case "ODFJELLDRILLING_UK"
                If Not TreatZaldeVia.TreatQuamenixDrilling_UK(oBabelFiles) Then iResult = -1
                bExitFor = False
            Case "JERNIABAX"
                If Not TreatZaldeVia.TreatTelriroBAX(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "GARDAVEX_PROCASSOKID"
                If Not TreatDorvatra.TreatGardavex_ConvertKIDToPredator(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "THORELLREVISJON"
                If Not TreatZaldeVia.TreatMelmevoRevisjon(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "VINGHOG"
                If Not TreatZaldeVia.TreatRenletia(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True
            Case "VINGHOG_RETURN"
                If Not TreatZaldeVia.TreatRenletiaReturn(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True
            Case "TELEPAY_ISO20022_LEROY"
                ' Each of the four LEROY codes calls its own routine with the files only, and all
                ' four set bExitFor True.
                If Not TreatZaldeVia.Treat_ISO20022_Syvadex(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "NACHA_LEROY"
                If Not TreatZaldeVia.Treat_Nacha_Syvadex(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "ACHUS_LEROY"
                If Not TreatZaldeVia.Treat_ACHUS_Syvadex(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "TELEPAY_ISO20022_LEROY_RETURN"
                If Not TreatZaldeVia.Treat_ISO20022_Syvadex_Return(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "PRESSKON_NO_TELEPAY_ISO20022"
                If Not TreatZaldeVia.Treat_Sysavik_NO(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "PRESSKON_DK_TELEPAY_ISO20022"
                If Not TreatZaldeVia.Treat_Sysavik_DK(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "RAMUDDEN"
                ' Plain RAMUDDEN goes to Treat_Dranonex_NO, while RAMUDDEN_NO_TELEPAY_ISO20022
                ' goes to the separate _NO_Pain routine. Only the return and incoming variants
                ' also receive iFileSetup_ID.
                If Not TreatZaldeVia.Treat_Dranonex_NO(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "RAMUDDEN_FI_TELEPAY_ISO20022"
                If Not TreatZaldeVia.Treat_Dranonex_FI(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "RAMUDDEN_EE_TELEPAY_ISO20022"
                If Not TreatZaldeVia.Treat_Dranonex_EE(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "RAMUDDEN_NO_TELEPAY_ISO20022"
                If Not TreatZaldeVia.Treat_Dranonex_NO_Pain(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "RAMUDDEN_RETURN"
                If Not TreatZaldeVia.Treat_Dranonex_Return(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True
            Case "RAMUDDEN_INCOMING"
                If Not TreatZaldeVia.Treat_Dranonex_IncomingUnit4Only(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True
            Case "PRESSKONTAKTERNA_RETURN"
                If Not TreatZaldeVia.Treat_Sysavik_Return(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True
            Case "TEEKAY_ISO20022"
                If Not TreatZaldeVia.Treat_DorrorelISO20022(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 19.12.2023
            Case "SKAGERAK_ISO"
                If Not TreatZaldeVia.Treat_MideroISO20022(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "SCANDIC"
                If Not TreatZaldeVia.Treat_SelmemexNattsafe(oBabelFiles) Then iResult = -1
                bExitFor = True
                'New 03.09.2024
            Case "FAROE NO"
                If Not TreatZaldeVia.Treat_BeldevelBACS(oBabelFiles) Then iResult = -1
                bExitFor = False
                'New 26.09.2024
            Case "VEIDEKKEINDUSTRI"
                If Not TreatZaldeVia.Treat_BriretroIndustri(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = False
                'New 13.11.2024
            Case "FLYKTNINGHJELPEN_AUTOGIRO"
                If Not TreatZaldeVia.Treat_Welrario_Autogiro(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True
            Case "IKEA_KUNDEUTBETALINGER"
                If Not TreatZaldeVia.Treat_NORVANIXKundeUtbetalinger(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True
            Case "BUTIKKDRIFT_TELLER"
                If Not TreatZaldeVia.Treat_ButikkDrift_Teller(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "AEROGULF"
                If Not TreatZaldeVia.TreatElroRia_Send(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "NETTLEIE_TILOCR"
                If Not TreatZaldeVia.Treat_Nettleie_TilOCR(oBabelFiles, iFileSetup_ID) Then iResult = -1
                bExitFor = True
            Case "FJELLINJEN_VIPPS"
                If Not TreatZaldeVia.Treat_Dranevio_Vipps(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "TEXT_TO_NAME", "SKAGERAK"
                ' TEXT_TO_NAME and SKAGERAK share this routine. SKAGERAK_ISO is a different code
                ' and goes only to its own branch above, because matching is on the whole string.
                If Not TreatZaldeVia.Treat_Text_To_Name(oBabelFiles) Then iResult = -1
                bExitFor = True
            Case "SKEIDAR"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_Norlavel(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "KARONA"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_Jalrarex(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "KARONARETURN"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_JalrarexReturn(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "QSC"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_TALDEZA(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "LINDORFF_DK_CREMUL_CUT80"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_Evdarel_DK_Cremul(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "DRADERA_CAMT054"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.Treat_DRADERA_Camt054(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "ABAX_SWEDEN_INCOMING"
                If oBabelFiles.Count > 0 Then
                    ' The incoming Sweden code calls an invoice-number routine, while each
                    ' outgoing code has its own country routine. All five ABAX codes pass
                    ' oProfile, skip an empty collection and set bExitFor True.
                    If Not TreatZaldeVia.Treat_ZENRITECInvoiceNo(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "ABAX_SWEDEN_OUTGOING"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_ZENRITEC_SwedenOutgoing(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "ABAX_FINLAND_OUTGOING"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_ZENRITEC_FinlandOutgoing(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "ABAX_DENMARK_OUTGOING"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_ZENRITEC_DenmarkOutgoing(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "ABAX_POLAND_OUTGOING"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_ZENRITEC_PolandOutgoing(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "NAVAMEDIC_OUTGOING"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_SelsaviaOutgoing(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "HAKON_OCR"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatZENMETROBrilato(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            Case "FJORDKRAFT_FEILFAKT"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.TreatTorsatia_Feilfakt(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            Case "PELAGIA"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_Lorroren(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "GEORGJENSEN"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_SytaLor(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = False
            Case "VALROBEX_GAUDA"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.Treat_ValrobexGauda(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "HELSEVEST_TELLER"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.Treat_SelbeTraTeller(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = False
            Case "FREUDENBERG_SALARY"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.Treat_AlterioSalary(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = False
            Case "NFR"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.Treat_QuatetiaStructured(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "EVRITOR_ADYEN"
                If oBabelFiles.Count > 0 Then
                    ' Only the first file's import format is checked, index 1 being the first item
                    ' and guarded by the Count test. When it is not Adyen_XML, nothing changes,
                    ' the call counts as success and bExitFor is still set True.
                    If oBabelFiles(1).ImportFormat = valdeNia.BabelFiles.FileType.Adyen_XML Then
                        If Not TreatZaldeVia.Treat_EvriTorAdyenXML(oBabelFiles) Then iResult = -1
                    End If
                End If
                bExitFor = True
            Case "RAGNSELLS_DOMESTIC"
                ' This branch and VIDEOTEL_FASTER below assign no bExitFor, so for both codes the
                ' caller's value is kept whether or not files are loaded.
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_SelraTraDomestic(oBabelFiles, oProfile) Then iResult = -1
                End If
            Case "VIDEOTEL_FASTER"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_BelbefenFasterPayments(oBabelFiles, oProfile) Then iResult = -1
                End If
            Case "ZENMETRO_AUTOLEASE"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_ZENMETRO_Soltanex(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "HOEGHAUTOLINERS_SINGAPORE_OUTG"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_VelrinoAutoliners_SingaporeOutgoing(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "VEGFINANS_REGNR"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_CyraTix_Regnr(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "BERGANS_DE_INCOMING"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_GaldenixDEIncoming(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "MOELVEN_INDUSTRIER"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_Seldenix_Industrier(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "EUROFINANS"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.Treat_RennoRen(oBabelFiles, oProfile) Then iResult = -1
                End If
                bExitFor = True
            Case "VOKKS_TELEPAY"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatBRIRIRIA_Telepay(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            Case "VOKKS_CREMUL"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatBRIRIRIA_Cremul(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            Case "NEMOQ"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatGalravex(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            Case "COLLICARE_DK"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatPelreTia_DK(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            Case "ICELAND_PRIORITY"
                If oBabelFiles.Count > 0 Then
                    ' ICELAND_PRIORITY, MODHI_SIFAKTURA, GRIEG and MODENA_ISO set bExitFor False
                    ' even though they skip their routine when the collection is empty.
                    If Not TreatZaldeVia.TreatIceland_Priority(oBabelFiles) Then iResult = -1
                End If
                bExitFor = False
            Case "MODHI_SIFAKTURA"
                If oBabelFiles.Count > 0 Then
                    If Not TreatDorvatra.TreatRalraren_SIFaktura(oBabelFiles) Then iResult = -1
                End If
                bExitFor = False
            Case "GRIEG"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatCyverioShipBroker(oBabelFiles) Then iResult = -1
                End If
                bExitFor = False
            Case "MODENA_ISO"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatPelvazaISO(oBabelFiles) Then iResult = -1
                End If
                bExitFor = False
            Case "CAPPELENDAMM"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatZallaNix(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
            Case "DNBFINANSNO"
                If oBabelFiles.Count > 0 Then
                    If Not TreatZaldeVia.TreatObbeRenNO(oBabelFiles) Then iResult = -1
                End If
                bExitFor = True
        End Select
        ' This test runs after the Select, for every code. InStr returns the 1-based position of
        ' the text, or 0 when it is absent. No Case label contains SPLITPAYMENTTYPES, so whenever
        ' the split runs the Select matched nothing. For example, "X_SPLITPAYMENTTYPES" gives
        ' position 3, no branch runs, and then the split runs and bExitFor becomes True.
        If InStr(sSpecial, "SPLITPAYMENTTYPES") > 0 Then
            If Not TreatZaldeVia.TreatSplitPaymentTypes(oBabelFiles, iFileSetup_ID) Then iResult = -1
            bExitFor = True
        End If
        ' Example: for AIG, if TreatLindorff fails and TreatAIG then succeeds, iResult stays -1
        ' and the result is False.
        If iResult = -1 Then
            ' The return value depends only on iResult. bExitFor has already been written through
            ' ByRef by this point and does not depend on success or failure.
            TestForTreatSpecial = False
        Else
            TestForTreatSpecial = True
        End If
    End Function

#End Region  ' Declarations

End Module
