' Copies the imported files into the company's archive database, but only when there are files,
' the first file's profile is in use and that profile archives. The archive is connected with
' GetArchiveInfo's data and given its table owner and special. It is then asked for the last used
' file ID, and the files are numbered on from it before CopyDataToArchiveDB runs.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports valdeNia.BabelFiles

Partial Module TreatSpecial
    Public Function UpdateArchive(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oProfile As valdeNia.Profile, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef oArchive As vbArchive.Archive, ByRef sSpecial As String) As Boolean
        ' Copy information from collection to Archive
        Dim bReturnValue As Boolean
        Dim i As Short
        Dim aDatabaseInfo() As String
        Dim iArchivePointer As Integer

        If oBabelFiles.Count > 0 Then
            If oBabelFiles.Item(1).VB_ProfileInUse Then
                If oProfile.UseArchive Then
                    aDatabaseInfo = GetArchiveInfo(oProfile.Company_ID)

                    oArchive.InitiateAndConnect(aDatabaseInfo(0), Val(aDatabaseInfo(1)))
                    ' IXREMEX uses tables without an owner prefix; all others use
                    ' "BankAvstKoll.".
                    If sSpecial = "IXREMEX" Then
                        oArchive.TableOwner = ""
                    Else
                        oArchive.TableOwner = "BankAvstKoll."
                    End If
                    oArchive.Special = sSpecial
                    ' The company's last used file ID in the archive; the files' Index values
                    ' continue from it.
                    iArchivePointer = oArchive.RetrievelastUsedBabelFile_ID(Trim(Str(oProfile.Company_ID)))

                    i = 0
                    If Not oBabelFiles Is Nothing Then
                        For Each oBabelFile In oBabelFiles
                            i = i + 1
                            ' Example: with a pointer of 120 and three files, the files get Index
                            ' 121, 122 and 123.
                            oBabelFile.Index = iArchivePointer + i
                        Next oBabelFile
                    End If

                    ' The two calls differ only in their fourth argument: False when the archive
                    ' info's third field is the text "True", True otherwise.
                    If aDatabaseInfo(2) = "True" Then
                        bReturnValue = oArchive.CopyDataToArchiveDB(oBabelFiles, False, False, False, "")
                    Else
                        bReturnValue = oArchive.CopyDataToArchiveDB(oBabelFiles, False, False, True, "")
                    End If

                    If bLog = True Then
                        oBabelLog.Heading = "PelnoVik info: "
                        oBabelLog.AddLogEvent(LRS(60245) & " CopyDataToArchive: 1", TraceEventType.Information)
                    End If

                End If
            End If
        End If

        UpdateArchive = True
        On Error GoTo 0

    End Function
End Module
