' Builds an EDIFACT CONTRL acknowledgement from an interchange already parsed into an MSXML
' document, and writes it to a text file. CreateCONTRLMessage builds UNA, UNB and UNH through
' CreateServiceSeg, then UCI and UCM through this class, then UNT and UNZ. Each builder returns
' either a segment or text starting with "ERROR". The first error text is handed back unchanged
' and nothing is written. The translation flag is passed to both UCI and UCM and chooses their
' action codes.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports Scripting

<System.Runtime.InteropServices.ProgId("CONTRL_NET.CONTRL")>
Public Class CONTRL

    ''' <summary>
    ''' Returns a status text rather than the message itself. The segments go only to sFilename, and
    ''' a success text is returned once all seven are written.
    ''' </summary>
    Friend Function CreateCONTRLMessage(ByRef rAppAdmImport As CAppAdmImport, ByRef sFilename As String, ByRef bTranslationOK As Boolean, ByRef lBabelFile_ID As Integer) As String

        ' Make a posting message from data stored in XMLDoc

        Dim sMessageSpecificData As String
        Dim sTmpString, sUNA, sUNB, sUNH, sUCI, sUCM, sUNT, sUNZ As String
        ' Counts the segments from UNH up to UCM. UNH, UCI and UCM make 3, and UNT is given 3 + 1
        ' = 4 so that UNT counts itself.
        Dim nUNTCount As Integer
        ' Set to 1 after UNB and never raised, so UNH, UNT and UNZ all receive 1.
        Dim nUNGCount As Integer
        Dim sApplicationCode As String
        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        nUNTCount = 0
        nUNGCount = 0

        ' ------- Build UNA ------

        sUNA = CreateServiceSeg.CreateUNA(rAppAdmImport.XMLDoc)
        ' Option Compare Text makes this prefix test case-insensitive, so "error" or "Error" also
        ' stops the build.
        If Left$(sUNA, 5) = "ERROR" Then
            CreateCONTRLMessage = sUNA
            Exit Function
        End If

        sMessageSpecificData = sUNA

        ' ------- Build UNB ------
        sApplicationCode = ""
        ' The same empty application code is passed to CreateUNZ later, so the opening and closing
        ' service segments agree.
        sUNB = CreateServiceSeg.CreateUNB(rAppAdmImport.XMLDoc, "CONTRL", lBabelFile_ID, sApplicationCode, "", "")
        If Left$(sUNB, 5) = "ERROR" Then
            CreateCONTRLMessage = sUNB
            Exit Function
        End If
        ' Grouping or not ????
        nUNGCount = nUNGCount + 1

        sUNH = CreateServiceSeg.CreateUNH(rAppAdmImport.XMLDoc, "CONTRL", nUNGCount)
        ' The counter is raised before the error check, but an error exits at once, so a wrong
        ' count is never used.
        nUNTCount = nUNTCount + 1
        If Left$(sUNH, 5) = "ERROR" Then
            CreateCONTRLMessage = sUNH
            Exit Function
        End If

        sUCI = CreateUCI(rAppAdmImport.XMLDoc, bTranslationOK)
        nUNTCount = nUNTCount + 1
        If Left$(sUCI, 5) = "ERROR" Then
            CreateCONTRLMessage = sUCI
            Exit Function
        End If

        ' -------- Loop rest of message------
        ' Pt. xml-data structured with only with level;
        ' Message spcific data not neccessary to loop
        sUCM = CreateUCM(rAppAdmImport.XMLDoc, bTranslationOK)
        nUNTCount = nUNTCount + 1
        If Left$(sUCM, 5) = "ERROR" Then
            CreateCONTRLMessage = sUCM
            Exit Function
        End If

        ' -------- Build end-tag-segments --
        ' UNT
        '-------------------------
        sUNT = CreateServiceSeg.CreateUNT(rAppAdmImport.XMLDoc, nUNGCount, nUNTCount + 1)
        ' UNT has already received its count, so clearing the counter here changes no output.
        nUNTCount = 0
        If Left$(sUNT, 5) = "ERROR" Then
            CreateCONTRLMessage = sUNT
            Exit Function
        End If
        ' UNZ
        '---------------------------
        sUNZ = CreateServiceSeg.CreateUNZ(rAppAdmImport.XMLDoc, nUNGCount, sApplicationCode)
        If Left$(sUNZ, 5) = "ERROR" Then
            CreateCONTRLMessage = sUNZ
            Exit Function
        End If

        ' ----------- Create complete message -------
        ' Nothing more to create
        ' Write to diskfile:
        If CheckFolder(sFilename, vb_Utils.ErrorMessageType.Dont_Show, True, LRS(12005, Nothing, Nothing, Nothing), False, False) < 10 Then
            ' The file is opened for appending below, so an old file must be removed first.
            ' Otherwise the new segments would be added after the old content.
            If oFs.FileExists(sFilename) Then
                oFs.DeleteFile(sFilename, False)
            End If
        Else
            CreateCONTRLMessage = "ERROR, Specified folder does not exist, or is write-protected."
            Exit Function
        End If

        ' The file is opened in append mode, created when missing, and written as ASCII
        ' (TristateFalse).
        oFile = oFs.OpenTextFile(sFilename, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

        ' A segment that came back empty is skipped rather than written as a blank line. Each
        ' segment that is written goes on its own line.
        If Not EmptyString(sUNA) Then
            oFile.WriteLine(sUNA)
        End If
        If Not EmptyString(sUNB) Then
            oFile.WriteLine(sUNB)
        End If
        If Not EmptyString(sUNH) Then
            oFile.WriteLine(sUNH)
        End If
        If Not EmptyString(sUCI) Then
            oFile.WriteLine(sUCI)
        End If
        If Not EmptyString(sUCM) Then
            oFile.WriteLine(sUCM)
        End If
        If Not EmptyString(sUNT) Then
            oFile.WriteLine(sUNT)
        End If
        If Not EmptyString(sUNZ) Then
            oFile.WriteLine(sUNZ)
        End If


        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        CreateCONTRLMessage = "CONTRL-message created sucessfully!"

        Exit Function

    End Function
    ''' <summary>
    ''' Builds the UCI segment from the reference, sender and recipient of the received UNB. The
    ''' loop runs exactly once, so that Exit For can jump straight to the return with the error text
    ''' in sUCI. For example, reference "123", sender "A", recipient "B" and an OK translation give
    ''' "UCI+123+A+B+7'".
    ''' </summary>
    Public Function CreateUCI(ByRef XMLDoc As MSXML2.DOMDocument40, ByRef bTranslationOK As Boolean) As String
        Dim sRef_Num As String
        Dim sSendersId, sSendersCodeQualifier, sRecipientsID, sRecipientsCodeQualifier As String

        Dim sUCI As String

        Dim iCounter As Short ' Iterator

        For iCounter = 0 To 0

            ' Reference number ('Absenders referanse'...)
            '-------------------------
            sRef_Num = CreateServiceSeg.GetValue(XMLDoc, "//UNB/TG050/T0020")
            If Len(sRef_Num) = 0 Then
                sUCI = "ERROR, Not able to create a Interchange Control Reference"
                Exit For
            End If

            ' Senders identification
            '---------------------------
            sSendersId = CreateServiceSeg.GetValue(XMLDoc, "//UNB/TG020/T0004")
            If Len(sSendersId) = 0 Then
                sUCI = "ERROR, Not able to create a sender identification"
                Exit For
            End If


            ' Reciepents identification
            '----------------------------
            sRecipientsID = CreateServiceSeg.GetValue(XMLDoc, "//UNB/TG030/T0010")
            If Len(sRecipientsID) = 0 Then
                sUCI = "ERROR, Not able to create a recipent identification"
                Exit For
            End If
            ' A good translation gives action code "7". Otherwise "4" is written with an extra
            ' "+18" element after it.
            If bTranslationOK Then
                sRecipientsCodeQualifier = "7"
            Else
                sRecipientsCodeQualifier = "4+18"
            End If


            sUCI = "UCI+" & sRef_Num & "+" & sSendersId & "+" & sRecipientsID
            sUCI = sUCI & "+" & sRecipientsCodeQualifier & "'"

        Next iCounter
        ' After an early exit this holds the error text. Otherwise it holds the finished segment
        ' ending in the apostrophe terminator.
        CreateUCI = sUCI


    End Function
    ''' <summary>
    ''' Builds the UCM segment from the received UNH. It uses the message reference, then the
    ''' message type, version, release and agency joined by colons, then the action code. As in
    ''' CreateUCI, the single-pass loop lets each missing field exit with its own error text.
    ''' </summary>
    Public Function CreateUCM(ByRef XMLDoc As MSXML2.DOMDocument40, ByRef bTranslationOK As Boolean) As String
        Dim sRef_Num, sFunctionCode, sErrorCode, sUCM As String
        Dim sMessageNumber, sMessageType, sMessagetypeversion, sMessageTypeRelease, sContollingAgency, sAssociationAssigned As String

        Dim iCounter As Short ' Iterator

        For iCounter = 0 To 0

            ' Reference number ('Absenders referanse'...)
            '-------------------------
            sRef_Num = CreateServiceSeg.GetValue(XMLDoc, "//UNH/TG010/T0062")
            If Len(sRef_Num) = 0 Then
                sUCM = "ERROR, Not able to create the Message Reference Number"
                Exit For
            End If
            sMessageType = CreateServiceSeg.GetValue(XMLDoc, "//UNH/TG020/T0065")
            If Len(sMessageType) = 0 Then
                sUCM = "ERROR, Not able to create the Message Type Identifier"
                Exit For
            End If

            sMessageNumber = CreateServiceSeg.GetValue(XMLDoc, "//UNH/TG020/T0052")
            If Len(sMessageNumber) = 0 Then
                sUCM = "ERROR, Not able to create the Message Type Version Number"
                Exit For
            End If

            sMessageTypeRelease = CreateServiceSeg.GetValue(XMLDoc, "//UNH/TG020/T0054")
            If Len(sMessageTypeRelease) = 0 Then
                sUCM = "ERROR, Not able to create the Message Type Release Number"
                Exit For
            End If

            sContollingAgency = CreateServiceSeg.GetValue(XMLDoc, "//UNH/TG020/T0051")
            If Len(sContollingAgency) = 0 Then
                sUCM = "ERROR, Not able to create the Controlling Agency"
                Exit For
            End If

            ' This field is optional. When it is empty the segment is still built, and the element
            ' is simply left off.
            sAssociationAssigned = CreateServiceSeg.GetValue(XMLDoc, "//UNH/TG020/T0057")
            If Len(sAssociationAssigned) = 0 Then
            End If

            ' Uses the same rule as UCI: "7" when the translation succeeded, "4" when it did not.
            ' Unlike UCI, no extra element follows here.
            If bTranslationOK Then
                sFunctionCode = "7"
            Else
                sFunctionCode = "4"
            End If

            ' Error code ('Betalingstype')
            '---------------------------


            sUCM = "UCM+" & sRef_Num & "+" & sMessageType & ":" & sMessageNumber
            sUCM = sUCM & ":" & sMessageTypeRelease & ":" & sContollingAgency
            ' For example, reference "1", type "T", version "D", release "96A" and agency "UN"
            ' give "UCM+1+T:D:96A:UN+7'". An association code "X" would appear as ":UN:X" before
            ' the "+7".
            If Not EmptyString(sAssociationAssigned) Then
                sUCM = sUCM & ":" & sAssociationAssigned
            End If
            sUCM = sUCM & "+" & sFunctionCode & "'"

        Next iCounter
        CreateUCM = sUCM
    End Function

End Class
