Option Strict Off
Option Explicit On

Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Reflection
Imports System.Linq

Partial Module Start

    ''' <summary>
    ''' Builds a one-row table that asks for the file to be put on the server. Column 16 is never
    ''' set.
    ''' </summary>
    Function PrepareExportSplitCremul(ByVal oProfile As Object, ByVal oFilesetup As valdeNia.FileSetup) As String(,)
        Dim aExportInformation(,) As String
        Dim iCounter As Integer
        Dim sPrefix As String

        iCounter = 0
        ' On an unallocated array, ReDim Preserve just allocates the 20-by-1 table.
        ReDim Preserve aExportInformation(19, iCounter)

        aExportInformation(0, iCounter) = "1" 'Dataposts from Export-window don't match files ID in FileSetups....ArrayID
        aExportInformation(1, iCounter) = "1142" 'FiletypeID
        aExportInformation(2, iCounter) = True 'PutFileOnServer
        sPrefix = oFilesetup.FileNameOut1 'Must have a value or sPrefix = "" will lead to error in SplitBetweenPayments in runtimeclass
        aExportInformation(3, iCounter) = sPrefix
        aExportInformation(4, iCounter) = "" ' Prefix
        aExportInformation(5, iCounter) = "" ' Suffix
        aExportInformation(6, iCounter) = CStr(oFilesetup.OverWriteOut) ' Overwrite
        aExportInformation(7, iCounter) = CStr(oFilesetup.WarningOut) ' WarningOutputFileExists
        aExportInformation(8, iCounter) = "1" ' FilesetupID
        aExportInformation(9, iCounter) = ""  ' Only transfer selected items in dgImportOverView
        aExportInformation(10, iCounter) = "" ' Import-Format from file
        aExportInformation(11, iCounter) = "" ' Export from application or filter
        aExportInformation(12, iCounter) = "" ' Selected line for export
        aExportInformation(13, iCounter) = "" ' Error_Textfile
        aExportInformation(14, iCounter) = ""
        aExportInformation(15, iCounter) = ""
        aExportInformation(17, iCounter) = ""
        aExportInformation(18, iCounter) = 0 'Added 11.08.2017 - counter for batchfile - all files in one transaction
        aExportInformation(19, iCounter) = "True"
        PrepareExportSplitCremul = aExportInformation

    End Function
    ''' <summary>
    ''' Same one-row layout as PrepareExportSplitCremul, differing only in the filetype ID.
    ''' </summary>
    Function PrepareExportSpliteFaktura(ByVal oProfile As Object, ByVal oFilesetup As valdeNia.FileSetup) As String(,)
        Dim aExportInformation(,) As String
        Dim iCounter As Integer
        Dim sPrefix As String

        iCounter = 0
        ReDim Preserve aExportInformation(19, iCounter)

        aExportInformation(0, iCounter) = "1" 'Dataposts from Export-window don't match files ID in FileSetups....ArrayID
        aExportInformation(1, iCounter) = "1151" 'FiletypeID
        aExportInformation(2, iCounter) = True 'PutFileOnServer
        sPrefix = oFilesetup.FileNameOut1 'Must have a value or sPrefix = "" will lead to error in SplitBetweenPayments in runtimeclass
        aExportInformation(3, iCounter) = sPrefix
        aExportInformation(4, iCounter) = "" ' Prefix
        aExportInformation(5, iCounter) = "" ' Suffix
        aExportInformation(6, iCounter) = CStr(oFilesetup.OverWriteOut) ' Overwrite
        aExportInformation(7, iCounter) = CStr(oFilesetup.WarningOut) ' WarningOutputFileExists
        aExportInformation(8, iCounter) = "1" ' FilesetupID
        aExportInformation(9, iCounter) = ""  ' Only transfer selected items in dgImportOverView
        aExportInformation(10, iCounter) = "" ' Import-Format from file
        aExportInformation(11, iCounter) = "" ' Export from application or filter
        aExportInformation(12, iCounter) = "" ' Selected line for export
        aExportInformation(13, iCounter) = "" ' Error_Textfile
        aExportInformation(14, iCounter) = ""
        aExportInformation(15, iCounter) = ""
        aExportInformation(17, iCounter) = ""
        aExportInformation(18, iCounter) = 0 'Added 11.08.2017 - counter for batchfile - all files in one transaction
        aExportInformation(19, iCounter) = "True"
        PrepareExportSpliteFaktura = aExportInformation

    End Function

    Function PrepareExportGeneric(ByVal oProfile As Object, ByVal oFilesetup As valdeNia.FileSetup, ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Short) As String(,)
        Dim aExportInformation(,) As String
        Dim iFileCounter As Integer
        Dim sPrefix As String
        Dim oBabelFile As valdeNia.BabelFile
        Dim iFiletype As Integer
        iFiletype = 0
        iFileCounter = 0

        ' Builds one row per BabelFile. Rows grow along the second dimension because ReDim
        ' Preserve can only extend the last one.
        For Each oBabelFile In oBabelFiles
            ReDim Preserve aExportInformation(19, iFileCounter)
            aExportInformation(0, iFileCounter) = iFileSetup_ID.ToString
            ' Column 1 is set only for ImportFormat 99 or 97. For other formats it stays Nothing.
            If oBabelFile.ImportFormat = 99 Then
                iFiletype = 99
                aExportInformation(1, iFileCounter) = iFiletype.ToString
            ElseIf oBabelFile.ImportFormat = 97 Then
                iFiletype = 97
                aExportInformation(1, iFileCounter) = iFiletype.ToString
            End If
            aExportInformation(2, iFileCounter) = False
            sPrefix = oFilesetup.FileNameOut1
            ' More than one "%" means the name holds a date/time stamp. For example,
            ' "Out_%DDMMYY%.txt" has two.
            If (Len(sPrefix) - Len(Replace(sPrefix, "%", ""))) > 1 Then
                ' For this Special no counter is added to the name. The one-second pause is what
                ' keeps consecutive stamped names apart.
                If oBabelFile.Special = "GALRIVEL_KTL_RENAME" Then
                    ' wait to get a difference in time
                    vb_Utils.Pause(1)
                End If
                sPrefix = vb_Utils.ReplaceDateTimeStamp(sPrefix, True)
                If oBabelFile.Special = "GALRIVEL_KTL_RENAME" Then
                Else
                    ' Otherwise the file counter keeps names apart within the run. "?" is replaced
                    ' by the counter, or "_0", "_1" and so on is appended.
                    If (Len(sPrefix) - Len(Replace(sPrefix, "?", ""))) > 0 Then
                        sPrefix = sPrefix.Replace("?", iFileCounter.ToString)
                    Else
                        sPrefix = sPrefix & "_" & iFileCounter.ToString
                    End If
                End If
            Else
                ' Without a stamp only "?" is replaced. A name with neither keeps the same value
                ' for every file.
                If (Len(sPrefix) - Len(Replace(sPrefix, "?", ""))) > 0 Then
                    sPrefix = sPrefix.Replace("?", iFileCounter.ToString)
                End If
            End If
            ' "#" takes the I_Account of the first payment in the first batch, so each file needs
            ' at least one batch and one payment. With an empty account the "#" stays in the name.
            If (Len(sPrefix) - Len(Replace(sPrefix, "#", ""))) > 0 Then
                'Adding Account from File to Filename
                If Not vb_Utils.EmptyString(oBabelFile.Batches.Item(1).Payments.Item(1).I_Account) Then
                    sPrefix = Replace(sPrefix, "#", oBabelFile.Batches.Item(1).Payments.Item(1).I_Account)
                End If
            End If
            'set EDI_FilenameCONTRLMessage to sPrefix (filename from babelfile)
            oBabelFile.EDI_FilenameCONTRLMessage = sPrefix
            aExportInformation(3, iFileCounter) = sPrefix
            aExportInformation(4, iFileCounter) = "" ' Prefix
            aExportInformation(5, iFileCounter) = "" ' Suffix
            aExportInformation(6, iFileCounter) = CStr(oFilesetup.OverWriteOut) ' Overwrite
            aExportInformation(7, iFileCounter) = CStr(oFilesetup.WarningOut) ' WarningOutputFileExists
            aExportInformation(8, iFileCounter) = "1" ' FilesetupID
            aExportInformation(9, iFileCounter) = ""  ' Only transfer selected items in dgImportOverView
            aExportInformation(10, iFileCounter) = "" ' Import-Format from file
            aExportInformation(11, iFileCounter) = "" ' Export from application or filter
            aExportInformation(12, iFileCounter) = "" ' Selected line for export
            aExportInformation(13, iFileCounter) = "" ' Error_Textfile
            aExportInformation(14, iFileCounter) = ""
            aExportInformation(15, iFileCounter) = ""
            ' Column 17 carries RemoveOldOut here, where the other builders leave it empty.
            aExportInformation(17, iFileCounter) = oFilesetup.RemoveOldOut
            aExportInformation(18, iFileCounter) = 0 'Added 11.08.2017 - counter for batchfile - all files in one transaction
            ' Only the first row is marked True in column 19.
            If iFileCounter = 0 Then
                aExportInformation(19, iFileCounter) = "True"
            Else
                aExportInformation(19, iFileCounter) = "False"
            End If
            iFileCounter = iFileCounter + 1
        Next oBabelFile

        PrepareExportGeneric = aExportInformation

    End Function
    Function PrepareExportMisalioAvtalegiroOnly(ByRef oProfile As valdeNia.Profile, ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bJustKIDTransactions As Boolean, Optional ByRef bKIDTransactionsAlreadyExported As Boolean = False, Optional ByRef bJustAutogiroTransactions As Boolean = False, Optional ByRef bAutogiroTransactionsAlreadyExported As Boolean = False) As String(,)
        Dim aExportInformation(,) As String = Nothing
        Dim oFilesetup As valdeNia.FileSetup
        Dim iFileCounter As Short
        Dim iFiletype As Integer

        ' Builds a table only when the first file is marked "MISALIO" and has no batches. At
        ' least one BabelFile must exist.
        If (oBabelFiles.Item(1).Special = "MISALIO") And (oBabelFiles.Item(1).Batches.Count = 0) Then
            ' New 09.07.2012 - Get the syntax-file as output file for CONTRL-file

            ' Find and use the Avtalegiro-file, see if we have a file containing only Avtalegiro-transactions
            For Each oFilesetup In oProfile.FileSetups
                ' The first FileSetup with Format_ID 5 supplies the single row. The counter is
                ' never raised, so this is always row 0.
                If oFilesetup.Format_ID = 5 Then 'Files to Txt
                    ReDim aExportInformation(19, 0)
                    aExportInformation(0, iFileCounter) = "1"  'Dataposts from Export-window don't match files ID in FileSetups....ArrayID
                    aExportInformation(1, iFileCounter) = "3"  'FiletypeID = EDIFACT, changed 20.03.2013 from 55 to 3
                    aExportInformation(2, iFileCounter) = False 'PutFileOnServer
                    aExportInformation(3, iFileCounter) = oFilesetup.FileNameOut1
                    aExportInformation(4, iFileCounter) = ""  ' Prefix
                    aExportInformation(5, iFileCounter) = ""  ' Suffix
                    aExportInformation(6, iFileCounter) = CStr(oFilesetup.OverWriteOut) ' Overwrite
                    aExportInformation(7, iFileCounter) = CStr(oFilesetup.WarningOut) ' WarningOutputFileExists
                    ' Column 8 carries the input file number instead of the fixed "1" used
                    ' elsewhere.
                    aExportInformation(8, iFileCounter) = CStr(oBabelFiles.Item(1).VB_FilenameInNo) ' FilesetupID
                    aExportInformation(9, iFileCounter) = ""  ' Only transfer selected items in dgImportOverView
                    aExportInformation(10, iFileCounter) = "" ' Import-Format from file
                    aExportInformation(11, iFileCounter) = "" ' Export from application or filter
                    aExportInformation(12, iFileCounter) = "" ' Selected line for export
                    aExportInformation(13, iFileCounter) = "" ' Error_Textfile
                    aExportInformation(14, iFileCounter) = ""
                    aExportInformation(15, iFileCounter) = ""
                    aExportInformation(17, iFileCounter) = ""
                    ' added 11.08.2017
                    aExportInformation(18, iFileCounter) = ""
                    aExportInformation(19, iFileCounter) = "True"
                    Exit For
                End If
            Next
        End If

        PrepareExportMisalioAvtalegiroOnly = VB6.CopyArray(aExportInformation)

    End Function

    Function PrepareExportPrang(ByRef oProfile As valdeNia.Profile, ByRef aImportedFiles(,) As String) As String(,)
        Dim aExportInformation(,) As String
        Dim oFilesetup As valdeNia.FileSetup
        Dim iArrayLineCounter As Short
        Dim iFilesetupID As String
        Dim iArrayUpperBound As Short

        iArrayUpperBound = UBound(aImportedFiles, 2)
        For iArrayLineCounter = 0 To iArrayUpperBound
            For Each oFilesetup In oProfile.FileSetups
                ' aImportedFiles holds the FileSetup ID in row 2 and the file name in row 1. If no
                ' setup matches, the value found for the previous row is reused.
                If oFilesetup.FileSetup_ID = aImportedFiles(2, iArrayLineCounter) Then
                    ' Find FilesetupOutID
                    iFilesetupID = Trim(Str(oFilesetup.FileSetupOut))
                    Exit For
                End If
            Next oFilesetup
            ' Only columns 0, 1, 3 and 19 are filled. The rest stay Nothing.
            ReDim Preserve aExportInformation(19, iArrayLineCounter)

            aExportInformation(0, iArrayLineCounter) = iFilesetupID  ' FilesetupOutID

            aExportInformation(1, iArrayLineCounter) = "15" 'FiletypeID
            aExportInformation(3, iArrayLineCounter) = aImportedFiles(1, iArrayLineCounter) ' Filename in

            aExportInformation(19, iArrayLineCounter) = "True"


        Next iArrayLineCounter

        PrepareExportPrang = aExportInformation

    End Function
    Function PrepareExportBase64(ByRef oProfile As valdeNia.Profile, ByRef aImportedFiles(,) As String) As String(,)
        Dim aExportInformation(,) As String
        Dim oFilesetup As valdeNia.FileSetup
        Dim iArrayLineCounter As Short
        Dim iFilesetupID As String
        Dim iArrayUpperBound As Short

        iArrayUpperBound = UBound(aImportedFiles, 2)
        For iArrayLineCounter = 0 To iArrayUpperBound
            For Each oFilesetup In oProfile.FileSetups
                ' Same lookup as in PrepareExportPrang: with no matching setup, the previous row's
                ' value is reused.
                If oFilesetup.FileSetup_ID = aImportedFiles(2, iArrayLineCounter) Then
                    ' Find FilesetupOutID
                    iFilesetupID = Trim(Str(oFilesetup.FileSetupOut))
                    Exit For
                End If
            Next oFilesetup
            ' Only columns 0, 1, 3 and 19 are filled.
            ReDim Preserve aExportInformation(19, iArrayLineCounter)

            aExportInformation(0, iArrayLineCounter) = iFilesetupID  ' FilesetupOutID

            aExportInformation(1, iArrayLineCounter) = "1106" 'FiletypeID
            aExportInformation(3, iArrayLineCounter) = aImportedFiles(1, iArrayLineCounter) ' Filename in

            aExportInformation(19, iArrayLineCounter) = "True"


        Next iArrayLineCounter

        PrepareExportBase64 = aExportInformation

    End Function
    Function PrepareExportSecureEnvelope(ByRef oProfile As valdeNia.Profile, ByRef aImportedFiles(,) As String) As String(,)
        Dim aExportInformation(,) As String
        Dim oFilesetup As valdeNia.FileSetup = Nothing
        Dim iArrayLineCounter As Short = 0
        Dim iFilesetupID As String = ""
        Dim sFilename As String = ""
        Dim iArrayUpperBound As Short

        iArrayUpperBound = UBound(aImportedFiles, 2)
        iArrayLineCounter = 0
        Do While iArrayLineCounter <= iArrayUpperBound
            For Each oFilesetup In oProfile.FileSetups
                If oFilesetup.FileSetup_ID = aImportedFiles(2, iArrayLineCounter) Then
                    ' Find FilesetupOutID
                    iFilesetupID = Trim(Str(oFilesetup.FileSetupOut))
                    Exit For
                End If
            Next oFilesetup
            ' Find name of outfile from this fileSetup:
            oFilesetup = oProfile.FileSetups(oFilesetup.FileSetupOut)
            sFilename = oFilesetup.FileNameOut1
            ' 08.04.2019 Må ha et sleep på minimum 32 ms
            ' får ugyldig filnavn ellers
            ' funnet i getdatetimstamp
            vb_Utils.Pause(1)
            sFilename = vb_Utils.ReplaceDateTimeStamp(sFilename, False)
            ReDim Preserve aExportInformation(19, iArrayLineCounter)

            aExportInformation(0, iArrayLineCounter) = iFilesetupID  ' FilesetupOutID

            ' Option Strict Off turns the number into the string "149".
            aExportInformation(1, iArrayLineCounter) = 149 'FiletypeID
            aExportInformation(3, iArrayLineCounter) = sFilename ' Outfile setup filename 

            aExportInformation(19, iArrayLineCounter) = "True"
            iArrayLineCounter = iArrayLineCounter + 1

        Loop

        PrepareExportSecureEnvelope = aExportInformation

    End Function
    Function PrepareExportSGFactoringCopyOnly(ByRef oProfile As valdeNia.Profile, ByRef aImportedFiles(,) As String) As String(,)
        Dim aExportInformation(,) As String
        Dim oFilesetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim iArrayLineCounter As Short
        Dim iFilesetupID As String
        Dim iFileCounter As Int32   ' arraycounter is prevoius used as iArrayLineCounter in the loop
        Dim iArrayUpperBound As Short
        Dim aContractArray(,) As String
        Dim sFilenameFaktura As String
        Dim sFilenameKreditnota As String
        Dim sAvtaleNo As String
        Dim sContractNo As String
        Dim bClientFound As Boolean

        aContractArray = TreatSpecial.SGFindRenumberedContractNos()

        ' Starts at -1 and is raised before each use, so the first written row is 0. Rows are
        ' written only for files whose contract is not a client, so the result can be shorter than
        ' the input.
        iFileCounter = -1
        ' Changed 15.06.2014 to the following for-next, as we want an aExportInfoArray
        ' with one line pr importfile
        ' Removed all the arraycounters....
        iArrayUpperBound = UBound(aImportedFiles, 2)
        For iArrayLineCounter = 0 To iArrayUpperBound

            For Each oFilesetup In oProfile.FileSetups
                If oFilesetup.FileSetup_ID = aImportedFiles(2, iArrayLineCounter) Then
                    ' Find FilesetupOutID
                    iFilesetupID = Trim(Str(oFilesetup.FileSetupOut))
                    ' FileSetups is indexed by the FileSetupOut value to reach the names of the
                    ' output setup.
                    sFilenameFaktura = Trim(oProfile.FileSetups(oFilesetup.FileSetupOut).FileNameOut1)
                    sFilenameKreditnota = Trim(oProfile.FileSetups(oFilesetup.FileSetupOut).FileNameOut2)
                    Exit For
                End If
            Next oFilesetup
            ' Check if it is a "Factoring-import"
            ' ClientNo is the 3rd part of filename;
            sContractNo = aImportedFiles(1, iArrayLineCounter)
            ' The contract number is the name of the folder holding the imported file.
            ' "C:\In\1234567\A.SGF" becomes "C:\In\1234567", then "1234567".
            sContractNo = Left(sContractNo, InStrRev(sContractNo, "\") - 1)
            sContractNo = Mid(sContractNo, InStrRev(sContractNo, "\") + 1)
            sAvtaleNo = TreatSpecial.SG_LookupAvtaleNo(sContractNo, aContractArray)
            If sAvtaleNo <> "" Then
                ' "_001" in both names is replaced by "_" and the agreement number only when the
                ' lookup finds one.
                sFilenameFaktura = Replace(sFilenameFaktura, "_001", "_" & sAvtaleNo)
                sFilenameKreditnota = Replace(sFilenameKreditnota, "_001", "_" & sAvtaleNo)
            End If

            ' Changed 11.08.2011 to test for StatusCode, not fileformat for Factoring.
            ' Only for import-formats 13-Scandinavian SEPA-direkteport
            ' Search through fileSetups ClientNo by ClientNo, and connect all ClientNo-StatusCode
            ' combinations to
            ' FileSetupOut, so that copying is possible.

            'StatusCode is probably always empty, as we can't use %  (must always start with
            ' inpayments-customerno

            bClientFound = False
            ' A match among the clients of any FileSetup counts, and the search stops at the first
            ' one.
            For Each oFilesetup In oProfile.FileSetups
                For Each oClient In oFilesetup.Clients
                    If oClient.ClientNo = sContractNo Then
                        ' Client is set up for Faktura
                        bClientFound = True
                        Exit For
                    End If
                Next oClient
                If bClientFound Then
                    Exit For
                End If
            Next oFilesetup
            If Not bClientFound Then
                iFileCounter = iFileCounter + 1
                ReDim Preserve aExportInformation(19, iFileCounter)

                aExportInformation(0, iFileCounter) = iFilesetupID  ' FilesetupOutID
                aExportInformation(1, iFileCounter) = "1064" ' FiletypeOut
                ' A path containing ".SGF" or "WELVONOR", case ignored, is handled as an invoice.
                ' Everything else is handled as a credit note.
                If InStr(UCase(aImportedFiles(1, iArrayLineCounter)), ".SGF") > 0 Or InStr(UCase(aImportedFiles(1, iArrayLineCounter)), "WELVONOR") > 0 Then
                    ' Faktura
                    aExportInformation(3, iFileCounter) = Replace(sFilenameFaktura, "§§§§§§§", "F\§§§§§§§")
                    aExportInformation(3, iFileCounter) = Replace(aExportInformation(3, iFileCounter), "§§§§§§§", sContractNo)
                    aExportInformation(8, iFileCounter) = 1
                Else
                    'Kreditnota = ".SGHF"
                    aExportInformation(3, iFileCounter) = Replace(sFilenameKreditnota, "§§§§§§§", "K\§§§§§§§")
                    aExportInformation(3, iFileCounter) = Replace(aExportInformation(3, iFileCounter), "§§§§§§§", sContractNo)
                    aExportInformation(8, iFileCounter) = 2 ' FilesetupID
                End If
                aExportInformation(9, iFileCounter) = sContractNo
                aExportInformation(16, iFileCounter) = aImportedFiles(1, iArrayLineCounter) 'To put Original filename in loggfile
                aExportInformation(19, iFileCounter) = "True"
            Else
                ' aImportedFiles is ByRef, so the caller sees the blanked export column for files
                ' whose contract is set up as a client.
                aImportedFiles(3, iArrayLineCounter) = "" ' Blank out exportfile
            End If

        Next iArrayLineCounter

        PrepareExportSGFactoringCopyOnly = VB6.CopyArray(aExportInformation)

    End Function

    '-------------------------------------------------------------------------------------------------
    Function CheckJCL(ByRef oProfile As valdeNia.Profile, ByRef aExportInformation(,) As String) As Boolean
        Dim oFileSys As New Scripting.FileSystemObject
        Dim oTbabelFile As Scripting.TextStream
        Dim oTbabelFileTmp As Scripting.TextStream
        Dim iArrayLineCounter As Short
        Dim iInNeedOfPreJCLCounter As Short
        Dim sPreJCL As String = ""
        Dim sPostJCL As String = ""
        Dim bJCLAdded As Boolean
        Dim aAddedPreJCLForFiles() As String
        Dim sOldName As String
        Dim sNewName As String
        Dim lNoOfTotalLines As Long = 0
        Dim sTotalPayment As String = ""

        oFileSys = New Scripting.FileSystemObject

        For iArrayLineCounter = 0 To UBound(aExportInformation, 2)
            ' If there is a JCL attached to the fileSetup, add at start of file :
            If Trim(aExportInformation(3, iArrayLineCounter)) <> "" Then
                ' Rows with filetype 88 and rows with a blank file name are left untouched.
                If CDbl(aExportInformation(1, iArrayLineCounter)) <> 88 Then
                    'XNET 13.03.2015
                    If Len(Trim(oProfile.FileSetups(Val(aExportInformation(0, iArrayLineCounter))).PreJCL)) > 0 Then
                        ' Check up against earlier files with the same fileSetup,
                        ' where the JCL has earlier been added:
                        bJCLAdded = False
                        ' Several rows can name the same output file. The list of already wrapped
                        ' names, compared trimmed, makes each file get the header and trailer only
                        ' once.
                        If Not vb_Utils.Array_IsEmpty(aAddedPreJCLForFiles) Then
                            For iInNeedOfPreJCLCounter = 0 To UBound(aAddedPreJCLForFiles)
                                If aAddedPreJCLForFiles(iInNeedOfPreJCLCounter) = Trim(aExportInformation(3, iArrayLineCounter)) Then
                                    bJCLAdded = True
                                End If
                            Next iInNeedOfPreJCLCounter
                        End If

                        ' If not added JCL to this file earlier, add it here.

                        If Not bJCLAdded Then
                            ' Retrieve PreJCL and PostJCL
                            sPreJCL = oProfile.FileSetups(Val(aExportInformation(0, iArrayLineCounter))).PreJCL
                            ' Date and time stamps are filled in before the CRLF tokens are
                            ' expanded.
                            sPreJCL = vb_Utils.ReplaceDateTimeStamp(sPreJCL, False)

                            ' Added 29.09.2008:
                            ' All JCL-texts are stored on one line in the Administration-module.
                            ' A "CRLF" in the text on the screen, is meant to be replaced by
                            ' a Newline when we add it to the file.
                            ' Added next to lines 18.11.08
                            sPreJCL = Replace(Trim(sPreJCL), "CRLF", Chr(13) & Chr(10))

                            ' PostJCL may contain "%NoOfLines%";
                            sPostJCL = ""
                            If Len(oProfile.FileSetups(Val(aExportInformation(0, iArrayLineCounter))).PostJCL) > 0 Then
                                sPostJCL = Trim(oProfile.FileSetups(aExportInformation(0, iArrayLineCounter)).PostJCL)
                                'Fjern CRLF i SLUTTEN av PostJCL
                                If Right(sPostJCL, 4) = "CRLF" Then
                                    sPostJCL = Left(sPostJCL, Len(sPostJCL) - 4)
                                End If
                                sPostJCL = Replace(sPostJCL, "CRLF", Chr(13) & Chr(10))

                            End If
                            oTbabelFile = oFileSys.OpenTextFile(aExportInformation(3, iArrayLineCounter), Scripting.IOMode.ForReading, False)
                            ' Every file goes through the same tmp.tmp in the application folder.
                            ' It must be renamed away before the next row is handled.
                            oTbabelFileTmp = oFileSys.OpenTextFile(My.Application.Info.DirectoryPath & "\tmp.tmp", Scripting.IOMode.ForAppending, True)
                            ' The count is taken from the file before the header and trailer are
                            ' added, so their own lines are never included in it.
                            If sPostJCL.Contains("%NOOFLINES%") Then
                                ' We add line(s) to the file, so we must calculate the number of lines before we add the JCL
                                sTotalPayment = oTbabelFile.ReadAll()
                                ' Counts CRLF pairs. Each vbCrLf is two characters, so the length
                                ' removed by deleting them, halved, is the line count. "A" CRLF
                                ' "B" CRLF is 6 characters and 2 after removal, so 2 lines. A last
                                ' line with no CRLF is not counted.
                                lNoOfTotalLines = (Len(sTotalPayment) - Len(sTotalPayment.Replace(vbCrLf, Nothing))) / 2
                                ' Str gives a leading space for non-negative numbers, so 2 is
                                ' written into the trailer as " 2".
                                sPostJCL = sPostJCL.Replace("%NOOFLINES%", Str(lNoOfTotalLines))
                                oTbabelFile.Close()
                                ' ReadAll left the stream at its end, so the file is reopened to
                                ' read the content again for the write below.
                                oTbabelFile = oFileSys.OpenTextFile(aExportInformation(3, iArrayLineCounter), Scripting.IOMode.ForReading, False)
                            End If


                            ' XNET 09.03.2015 - Added + sPostJCL below
                            oTbabelFileTmp.Write(sPreJCL & vbCrLf & oTbabelFile.ReadAll() + sPostJCL)
                            oTbabelFile.Close()

                            ' Delete original file, it is replaced by the temporary file below
                            oFileSys.DeleteFile(Trim(aExportInformation(3, iArrayLineCounter)))
                            oTbabelFile = Nothing

                            oTbabelFileTmp.Close()
                            oTbabelFileTmp = Nothing

                            sOldName = My.Application.Info.DirectoryPath & "\tmp.tmp"
                            sNewName = Trim(aExportInformation(3, iArrayLineCounter))
                            Rename(sOldName, sNewName)
                            ' added filename as added preJCL in aAddedPreJCL
                            If vb_Utils.Array_IsEmpty(aAddedPreJCLForFiles) Then
                                ReDim aAddedPreJCLForFiles(0)
                            Else
                                ReDim Preserve aAddedPreJCLForFiles(UBound(aAddedPreJCLForFiles) + 1)
                            End If
                            aAddedPreJCLForFiles(UBound(aAddedPreJCLForFiles)) = Trim(aExportInformation(3, iArrayLineCounter))
                        End If

                    End If
                End If
            End If
        Next iArrayLineCounter

        ' Releases any stream still held when the loop ends.
        If Not oTbabelFile Is Nothing Then
            oTbabelFile.Close()
            oTbabelFile = Nothing
        End If
        If Not oTbabelFileTmp Is Nothing Then
            oTbabelFileTmp.Close()
            oTbabelFileTmp = Nothing
        End If
        If Not oFileSys Is Nothing Then
            oFileSys = Nothing
        End If

    End Function



End Module
