Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports vb_Utils
Imports valdeNia.BabelFiles.FileType
Imports valdeNia.BabelFiles.CodePage
Imports valdeNia.BabelFiles.BankEnum
Imports valdeNia.BabelFiles.MatchType
Imports Scripting
Imports System.IO

Partial Module Start
    ''' <summary>
    ''' Tags each export entry in row 14 with DO (outgoing) or IN (incoming) and renames incoming
    ''' files; row 3 holds the file name. Works on a copy of aFromPrepareExport, and with empty
    ''' input the copy is returned unchanged. Row index 14 must exist.
    ''' </summary>
    Public Function PrepareExportTelepayDOIN(ByRef oProfile As valdeNia.Profile, ByRef oBabelFiles As valdeNia.BabelFiles, ByRef aFromPrepareExport(,) As String, ByVal sSpecial As String) As String(,)

        ' XokNET - 17.07.2012
        ' Added next function
        ' In InvoiceData use opposite sign as found in Payment
        '------------------------------------------------------------------------------------------------
        ' -> Create additional records with opposite sign

        Dim aPrepareExportArray(,) As String
        Dim i As Integer, y As Short, x As Short, z As Short, j As Short
        Dim sText As String
        Dim oBabelFile As valdeNia.BabelFile, oBatch As valdeNia.Batch, oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice, oFileSetup As valdeNia.FileSetup
        Dim bAllOut As Boolean = False
        Dim bAllIn As Boolean = False
        Dim sFilename As String

        ' 16.01.2011
        ' DnBNOR and TelePayPlussDO are not allowed in same file, the sees it as File-Enhting - so we have to
        ' split in two files, one for IN, one for DO

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Any PayType other than "I" counts as outgoing. Exit For leaves only the
                    ' payment loop; the outer loops run on, but the flags can only become True.
                    If oPayment.PayType = "I" Then
                        ' Incoming payment !!!
                        bAllIn = True
                        If bAllOut Then
                            Exit For
                        Else
                            ' not allready found both DO and IN within the file
                        End If
                    Else
                        ' Outgoing payment !!!
                        bAllOut = True
                        If bAllIn Then
                            ' Mixed file;
                            Exit For
                        Else
                            ' do nothing
                        End If
                    End If
                Next
            Next
        Next

        y = -1

        aPrepareExportArray = (CType(VB6.CopyArray(aFromPrepareExport), String(,)))

        If Not vb_Utils.Array_IsEmpty(aFromPrepareExport) Then
            x = aFromPrepareExport.GetUpperBound(0)
            z = aFromPrepareExport.GetUpperBound(1)
            j = 0
            If bAllOut Then
                If bAllIn Then
                    ' MIXED
                    ' Can contain both incoming/outgoing payments
                    For y = 1 To z + 1
                        ' resize array:
                        ReDim Preserve aPrepareExportArray(x, z + y)
                        ' Loop and set all values:
                        For i = 0 To x
                            aPrepareExportArray(i, z + y) = aFromPrepareExport(i, y - 1)
                        Next i
                        ' Rename first exportfile=DO
                        sFilename = aPrepareExportArray(3, z + y)
                        If Not vb_Utils.EmptyString(sFilename) And sSpecial = "SISMO_SIAN" Then
                            If sFilename.Contains("TBAI") Then
                                sFilename = sFilename.Replace("TBAI", "TBAU")
                            ElseIf sFilename.Contains("TBRI") Then
                                sFilename = sFilename.Replace("TBRI", "TBRU")
                            ElseIf sFilename.Contains("TBMI") Then
                                sFilename = sFilename.Replace("TBMI", "TBMU")
                            Else
                                sFilename = vb_Utils.AddTextToFilename(sFilename, "_IN", True, False)
                            End If
                        Else
                            sFilename = vb_Utils.AddTextToFilename(sFilename, "_IN", True, False)
                        End If
                        aPrepareExportArray(3, z + y) = sFilename

                        ' Redim preserve UB...
                        aPrepareExportArray(14, y - 1) = "DO"
                        aPrepareExportArray(14, z + y) = "IN"
                    Next y

                Else
                    ' All Outgoing - OK as usual
                    For y = 0 To z
                        aPrepareExportArray(14, y) = "DO"
                    Next y
                End If

            Else
                'All incoming
                If bAllIn Then
                    ' When all payments are incoming, entries are tagged and renamed in place
                    ' without copies. All outgoing keeps the names as they are. If neither kind is
                    ' found, row 14 is left untouched.
                    For y = 0 To z
                        aPrepareExportArray(14, y) = "IN"
                        ' Rename first exportfile=DO
                        sFilename = aPrepareExportArray(3, y)
                        If Not vb_Utils.EmptyString(sFilename) And sSpecial = "SISMO_SIAN" Then
                            If sFilename.Contains("TBAI") Then
                                sFilename = sFilename.Replace("TBAI", "TBAU")
                            ElseIf sFilename.Contains("TBRI") Then
                                sFilename = sFilename.Replace("TBRI", "TBRU")
                            ElseIf sFilename.Contains("TBMI") Then
                                sFilename = sFilename.Replace("TBMI", "TBMU")
                            Else
                                sFilename = vb_Utils.AddTextToFilename(sFilename, "_IN", True, False)
                            End If
                        Else
                            sFilename = vb_Utils.AddTextToFilename(sFilename, "_IN", True, False)
                        End If
                        aPrepareExportArray(3, y) = sFilename

                    Next y
                Else
                    ' No outgoing or incoming !!!
                End If
            End If
        End If
        PrepareExportTelepayDOIN = aPrepareExportArray

    End Function
    ''' <summary>
    ''' Always produces four entries, each a copy of input entry 0; further input entries are
    ''' ignored. Empty input returns Nothing, because the array is never created.
    ''' </summary>
    Public Function PrepareExportTelepayDOINTBRITBMI(ByRef oProfile As valdeNia.Profile, ByRef oBabelFiles As valdeNia.BabelFiles, ByRef aFromPrepareExport(,) As String, ByVal sSpecial As String) As String(,)

        ' Called during PostExport for TBRI and TBMI
        ' If Telepay (BETFOR90-filetype, oExportaBabelObj contains more than 1 entry
        ' we must loop and create 4 exports, divided into DO/IN and TBRI/TBMI
        ' For every entry in oExport:
        ' copy into new object;
        ' Create new export, new "rerun" for this object
        ' Export

        Dim aPrepareExportArray(,) As String
        Dim i As Short, y As Integer, x As Short, z As Short, j As Short
        Dim sText As String
        Dim oBabelFile As valdeNia.BabelFile, oBatch As valdeNia.Batch, oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice, oFileSetup As valdeNia.FileSetup
        Dim bAllOut As Boolean = False
        Dim bAllIn As Boolean = False
        Dim sFilename As String

        If Not vb_Utils.Array_IsEmpty(aFromPrepareExport) Then
            i = -1

            x = aFromPrepareExport.GetUpperBound(0)
            z = aFromPrepareExport.GetUpperBound(1)

            j = 0

            ' "XXXX" in the file name is replaced per entry: 0 TBRI/TBRIDO, 1 TBRU/TBRIIN, 2
            ' TBMI/TBMIDO, 3 TBMU/TBMIIN.
            For i = 0 To 3
                ReDim Preserve aPrepareExportArray(x, i)
                For y = 0 To x
                    aPrepareExportArray(y, i) = aFromPrepareExport(y, 0)
                Next y

                sFilename = aPrepareExportArray(3, i)
                ' With an empty file name the entry keeps the copied row 14 value and is not
                ' tagged.
                If Not EmptyString(sFilename) Then
                    If i = 0 Then
                        sFilename = sFilename.Replace("XXXX", "TBRI")
                        aPrepareExportArray(14, i) = "TBRIDO"
                    ElseIf i = 1 Then
                        sFilename = sFilename.Replace("XXXX", "TBRU")
                        aPrepareExportArray(14, i) = "TBRIIN"
                    ElseIf i = 2 Then
                        sFilename = sFilename.Replace("XXXX", "TBMI")
                        aPrepareExportArray(14, i) = "TBMIDO"
                    ElseIf i = 3 Then
                        sFilename = sFilename.Replace("XXXX", "TBMU")
                        aPrepareExportArray(14, i) = "TBMIIN"
                    End If

                    aPrepareExportArray(3, i) = sFilename
                End If
            Next i
        End If
        PrepareExportTelepayDOINTBRITBMI = aPrepareExportArray

    End Function
    ''' <summary>
    ''' Builds one AUTACK message as a single string with ' as segment terminator; sKey is placed in
    ''' the USY segment.
    ''' </summary>
    Private Function CreateAutack(ByRef sKey As String, ByRef sService As String, ByRef sSenderID As String, ByRef sRecipientID As String) As String
        Dim sTxt As String = ""
        Dim sUnique As String

        ' Date and time, 14 digits, serve as the message reference in both UNH and UNT.
        sUnique = VB6.Format(Date.Today, "YYYYMMDD") & VB6.Format(VB.TimeOfDay, "hhmmss")

        sTxt = sTxt & "UNH+" & sUnique & "+AUTACK:4:1:UN'"
        sTxt = sTxt & "USH+7+1+3+2+1+1++++1:" & VB6.Format(Date.Today, "YYYYMMDD") & ":" & VB6.Format(VB.TimeOfDay, "hhmmss") & "'"
        sTxt = sTxt & "USA+1:16:1:16:1'"
        ' 2+5 = MANAGEMENT SERVICE REQUEST
        ' SenderID = your BIC
        ' Recipient = the service you like to logon to
        sTxt = sTxt & "USB+2+5:" & VB6.Format(Date.Today, "YYYYMMDD") & ":" & VB6.Format(VB.TimeOfDay, "hhmmss") & "+" & sSenderID & "+" & sRecipientID & "'"
        sTxt = sTxt & "USX+" & VB6.Format(Date.Today, "YYYYMMDD") & VB6.Format(VB.TimeOfDay, "hhmmss") & "'"
        ' 1+1 - Signature on or off
        sTxt = sTxt & "USY+1+1:" & sKey & "'"
        sTxt = sTxt & "UST+1'"
        ' The 8 is the number of segments in this message, UNH through UNT, and must change if a
        ' segment is added or removed. The reference must equal the one in UNH.
        sTxt = sTxt & "UNT+8+" & sUnique & "'"
        CreateAutack = sTxt

    End Function
    Private Function AddAutackToPaymul(ByRef aExportInformation(,) As String, ByRef iRun As Short) As Boolean
        Dim sFileName As String
        Dim sTmpFileName As String
        Dim sExtract As String
        Dim sSender As String
        Dim iFilenum As Short
        Dim iFileLength As Integer
        Dim sFileString As String
        Dim sKey As String
        Dim iFormatID As Short
        Dim sPublicKey As String
        Dim sHeader As String
        Dim sFooter As String
        Dim sUNZ As String
        Dim sAutack As String
        Dim sOtherInfo As String
        Dim fs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim i As Integer
        Dim sLeft As String = ""
        Dim sSign As String
        Dim sPKey As String

        iFormatID = CShort(aExportInformation(8, iRun))
        sFileName = aExportInformation(3, iRun)

        ' First - do we have file?
        If Dir(sFileName) <> "" Then

            ' rename file
            If InStrRev(sFileName, ".") > InStrRev(Replace(sFileName, "/", "\"), "\") Then
                ' "tmp" goes before the file name's last dot, so "PAY.EDI" becomes "PAYtmp.EDI". Renaming
                ' the original frees its name for the rewritten file below.
                sTmpFileName = Left(sFileName, InStrRev(sFileName, ".") - 1) & "tmp" & Mid(sFileName, InStrRev(sFileName, "."))
            Else
                sTmpFileName = sFileName & ".tmp"
            End If
            If Dir(sTmpFileName) <> "" Then
                Kill(sTmpFileName)
            End If
            Rename(sFileName, sTmpFileName)

            ' Open file and read to sFileString
            iFilenum = FreeFile()
            iFileLength = FileLen(sTmpFileName)
            FileOpen(iFilenum, sTmpFileName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
            ' The buffer must be as long as the file so FileGet reads the whole file into the
            ' string.
            sFileString = Space(iFileLength)
            FileGet(iFilenum, sFileString)
            FileClose(iFilenum)

            ' XNET - 05.02.2014
            ' Have in mind that that there could be a "left" ("girokode 50" or "girokode 70") preceeding the "UNA";
            ' It is a ";" in the chars between $N and UNA
            If Left(sFileString, 3) <> "UNA" And InStr(sFileString, "UNA") > 0 Then
                ' A prefix before "UNA" is cut off here and written back unchanged at the start of
                ' the new file. A file with no "UNA" is left as it is.
                sLeft = Left(sFileString, InStr(sFileString, "UNA") - 1)
                sFileString = Replace(sFileString, sLeft, "")
            End If

            ' Extract Header
            sHeader = Left(sFileString, InStr(sFileString, "'UNH+"))

            sFileString = Replace(sFileString, sHeader, "")

            ' Remember final gets removed here !
            sFooter = Mid(sFileString, InStrRev(sFileString, "'") + 1)
            sFileString = Replace(sFileString, sFooter, "")

            ' Extract Sender/Recipient from UNB
            sExtract = Mid(sHeader, InStr(sHeader, "UNB+") + 4)
            ' UNB is UNB+syntax+sender+recipient+...; this line skips the syntax field. Example:
            ' "UNB+UNOC:3+AAA+BBB+..." leaves sExtract = "AAA" (sender) and sSender = "BBB"
            ' (recipient) after the next three lines.
            sExtract = Mid(sExtract, InStr(sExtract, "+") + 1)
            sSender = Mid(sExtract, InStr(sExtract, "+") + 1)
            sExtract = Left(sExtract, InStr(sExtract, "+") - 1)
            sSender = Left(sSender, InStr(sSender, "+") - 1)

            ' Next - remove RowFeed/LF from FileString;
            sFileString = Replace(Replace(sFileString, vbLf, ""), vbCr, "")

            ' Extract UNZ (footer), remove from bottom and create new
            sUNZ = Mid(sFileString, InStr(sFileString, "'UNZ+") + 1)
            sFileString = Replace(sFileString, sUNZ, "")
            ' The message count between "UNZ+" and the next "+" is read and raised by one.
            ' Example: UNZ+1+REF' becomes UNZ+2+REF', which counts the AUTACK message added below.
            sUNZ = Left(sUNZ, 4) & Trim(Str(Val(Mid(sUNZ, 5, InStr(5, sUNZ, "+") - 5)) + 1)) & Mid(sUNZ, InStr(5, sUNZ, "+"))

            ' Create new AUTACK-record.
            sSign = "<PRIVATE_KEY_PASSPHRASE>"

            ' ADDED X-NET 5/7-2014
            ' New encrypted XML files!!!!!!!!!!!!!!!!!
            ' Decrypt file
            sPKey = basModExp.rsaReadPrivateKey(My.Application.Info.DirectoryPath & "\BB_Privatekey.epk", sSign)
            sPublicKey = basModExp.rsaReadPublicKey(My.Application.Info.DirectoryPath & "\BB_Publickey.epk")

            ' The signature covers only the text from the first UNH to the end of the last
            ' message, with line breaks removed. Header, footer and UNZ are already cut off, so
            ' this step must stay after those removals and before AUTACK and UNZ are appended.
            sKey = basModExp.Create_Autack_Signature(sFileString, sPKey, "")

            ' sExtract, the UNB sender, becomes the sender of the USB segment, and sSender, the
            ' UNB recipient, becomes its recipient.
            sAutack = CreateAutack(sKey, "PAYMUL", sExtract, sSender)

            ' Finally - add header and footer;
            sFileString = sHeader & sFileString & sAutack & sUNZ

            ' Write to new file with old name
            fs = New Scripting.FileSystemObject
            oFile = fs.OpenTextFile(sFileName, Scripting.IOMode.ForWriting, True)
            ' XokNET 05.02.2014
            ' Add sLeft aht the beginning of the string;
            If Not EmptyString((sLeft)) Then
                ' Written without a line break, so the prefix stays directly in front of UNA.
                For i = 1 To Len(sLeft)
                    oFile.Write(Mid(sLeft, i, 1))
                Next i
            End If

            ' Have to split into lines
            Do
                ' The whole interchange, header included, is rewritten in lines of at most 80
                ' characters.
                If Len(sFileString) > 80 Then
                    sOtherInfo = Left(sFileString, 80)
                    oFile.WriteLine(sOtherInfo)
                    sFileString = Mid(sFileString, 81)
                Else
                    sOtherInfo = sFileString
                    If Left(sOtherInfo, 2) = vbCrLf Then
                        sOtherInfo = Mid(sOtherInfo, 3)
                    End If
                    oFile.WriteLine(sOtherInfo)
                    Exit Do
                End If
            Loop

            If Not vb_Utils.EmptyString(sFooter) Then
                ' WriteLine already ended the last line, so leading CR/LF in the footer are
                ' dropped before it is written.
                Do While Left(sFooter, 1) = vbLf Or Left(sFooter, 1) = vbCr
                    sFooter = Mid(sFooter, 2)
                Loop
                Do
                    oFile.Write(Left(sFooter, 1))
                    If Len(sFooter) <= 1 Then
                        Exit Do
                    Else
                        sFooter = Mid(sFooter, 2)
                    End If
                Loop
            End If

            oFile.Close()
            oFile = Nothing
            fs = Nothing

            ' Kill tempfil;
            If Dir(sTmpFileName) <> "" Then
                Kill(sTmpFileName)
            End If
        End If

        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not fs Is Nothing Then
            fs = Nothing
        End If

    End Function
    ''' <summary>
    ''' Same steps as AddAutackToPaymul, except that line breaks are removed before the header is
    ''' cut, no prefix before UNA is kept, and no separate footer is taken; anything after UNZ stays
    ''' in sUNZ.
    ''' </summary>
    Private Function OldAddAutackToPaymul(ByRef aExportInformation(,) As String, ByRef iRun As Short) As Boolean
        Dim sTmpFileName As String
        Dim sExtract As String
        Dim sSender As String
        Dim iFilenum As Short
        Dim iFileLength As Integer
        Dim sFileString As String
        Dim sKey As String
        Dim iFormatID As Short
        Dim sPublicKey As String
        Dim sHeader As String
        Dim sUNZ As String
        Dim sAutack As String
        Dim fs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        iFormatID = CShort(aExportInformation(8, iRun))
        Dim sFileName As String = aExportInformation(3, iRun)

        ' First - do we have file?
        If Dir(sFileName) <> "" Then

            ' rename file
            If InStr(sFileName, ".") > 0 Then
                sTmpFileName = Replace(sFileName, ".", "tmp.")
            Else
                sTmpFileName = sFileName & ".tmp"
            End If
            If Dir(sTmpFileName) <> "" Then
                Kill(sTmpFileName)
            End If
            Rename(sFileName, sTmpFileName)

            ' Open file and read to sFileString
            iFilenum = FreeFile()
            iFileLength = FileLen(sTmpFileName)
            FileOpen(iFilenum, sTmpFileName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
            sFileString = Space(iFileLength)
            FileGet(iFilenum, sFileString)
            FileClose(iFilenum)
            ' Next - remove Rowfeed from FileString;
            sFileString = Replace(Replace(sFileString, vbLf, ""), vbCr, "")

            ' Extract Header
            sHeader = Left(sFileString, InStr(sFileString, "'UNH+"))
            sFileString = Replace(sFileString, sHeader, "")

            ' Extract Sender/Recipient from UNB
            sExtract = Mid(sHeader, InStr(sHeader, "UNB+") + 4)
            sExtract = Mid(sExtract, InStr(sExtract, "+") + 1)
            sSender = Mid(sExtract, InStr(sExtract, "+") + 1)
            sExtract = Left(sExtract, InStr(sExtract, "+") - 1)
            sSender = Left(sSender, InStr(sSender, "+") - 1)

            ' Extract UNZ (footer), remove from bottom and create new
            sUNZ = Mid(sFileString, InStr(sFileString, "'UNZ+") + 1)
            sFileString = Replace(sFileString, sUNZ, "")
            sUNZ = Left(sUNZ, 4) & Trim(Str(Val(Mid(sUNZ, 5, 1)) + 1)) & Mid(sUNZ, 6)

            ' Create new AUTACK-record.
            sPublicKey = "<RSA_KEY_PAIR>"
            Dim sSign As String = "<PRIVATE_KEY_PASSPHRASE>"
            Dim sPKey As String = basModExp.rsaReadPrivateKey(My.Application.Info.DirectoryPath & "\BB_Privatekey.epk", sSign)
            sKey = basModExp.Create_Autack_Signature(sFileString, sPKey, "")

            sAutack = CreateAutack(sKey, "PAYMUL", sExtract, sSender)

            ' Finally - add header and footer;
            sFileString = sHeader & sFileString & sAutack & sUNZ

            ' Write to new file with old name
            fs = New Scripting.FileSystemObject
            oFile = fs.OpenTextFile(sFileName, Scripting.IOMode.ForWriting, True)

            ' Have to split into lines
            Do
                oFile.WriteLine(Left(sFileString, 80))
                If Len(sFileString) > 80 Then
                    sFileString = Mid(sFileString, 81)
                Else
                    sFileString = ""
                    Exit Do
                End If
            Loop

            oFile.Close()
            oFile = Nothing
            fs = Nothing

            ' Kill tempfil;
            If Dir(sTmpFileName) <> "" Then
                Kill(sTmpFileName)
            End If
        End If

        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not fs Is Nothing Then
            fs = Nothing
        End If

    End Function

    ''' <summary>
    ''' Reads OriginalPath and NewPath for Company_ID 1 and moves all configured folders from the
    ''' old root to the new one. Only the first returned row is used. If either path is empty, a
    ''' message is shown and nothing is changed.
    ''' </summary>
    Private Sub ChangeFilePaths()
        Dim oDALMaster As valdeNia.DAL = Nothing
        Dim sSQLMaster As String = ""
        Dim sCompany_ID As String
        Dim sOldPath As String = ""
        Dim sNewPath As String = ""

        Try

            sCompany_ID = "1"
            ' Create a new connection
            oDALMaster = New valdeNia.DAL
            oDALMaster.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB


            If Not oDALMaster.ConnectToDB() Then
                Throw New System.Exception(oDALMaster.ErrorMessage)
            End If

            sSQLMaster = "SELECT OriginalPath, NewPath FROM Company WHERE Company_ID = " & sCompany_ID

            oDALMaster.SQL = sSQLMaster
            If oDALMaster.Reader_Execute(-1) Then

                Do While oDALMaster.Reader_ReadRecord()

                    sOldPath = oDALMaster.Reader_GetString("OriginalPath", True)
                    sNewPath = oDALMaster.Reader_GetString("NewPath", True)

                    ' Don't run if either path is missing!
                    If vb_Utils.EmptyString(sOldPath) Or vb_Utils.EmptyString(sNewPath) Then
                        MsgBox(LRS(15024, Nothing, Nothing, Nothing), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, LRS(15025, Nothing, Nothing, Nothing)) '"Du mangler orginal eller ny sti."
                        Exit Do
                    End If

                    ' Change all settings in Setup, FilesSetup, CLientFormats 
                    ChangeAllFoldersInPelnoVik(sOldPath, sNewPath, False)

                    Exit Do

                Loop
            Else
                Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDALMaster.ErrorMessage)
            End If

        Catch ex As Exception
            ' On error the connection is closed here and the error is rethrown with the function
            ' name in front; on success it is closed after the Try block.
            If Not oDALMaster Is Nothing Then
                oDALMaster.Close()
                oDALMaster = Nothing
            End If

            Throw New System.Exception("Function: ChangeFilePaths" & vbCrLf & ex.Message)

        End Try
        If Not oDALMaster Is Nothing Then
            oDALMaster.Close()
            oDALMaster = Nothing
        End If

    End Sub

End Module
