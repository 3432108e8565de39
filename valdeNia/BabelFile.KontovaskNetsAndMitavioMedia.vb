' Reads two kinds of incoming files into new Batch objects on this BabelFile. The XML reader loads
' sFilenameIn, takes header data from the GrpHdr node into the file's fields, and passes the
' verification nodes to a single batch. The spreadsheet reader reads one record ahead into
' sImportLineBuffer and hands it to Batch.Import until the stream ends. Both readers rely on
' oFile, oProfile, iImportFormat and oBatches being set before they are called.
Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia.DataLayer
Imports System.Xml
Imports System.Windows.Forms
Imports Scripting

Partial Public Class BabelFile

    ''' <summary>
    ''' Returns True unless the batch reader returns False. Any error is rethrown with this
    ''' function's name put in front of the message.
    ''' </summary>
    Private Function ReadKAR_kontovask_Nets() As Boolean
        '06.02.2008 - New function that reads the account checking files
        'from Nets. There are two versions of this fileformat, one for
        'accountowner info, and one for account status.

        Dim oBatch As Batch
        Dim oXMLDocument As System.Xml.XmlDocument
        Dim oBabelNode As System.Xml.XmlNode
        Dim oBabelNodes As System.Xml.XmlNodeList
        Dim oHeaderNode As XmlNode

        ' The default stays True when no header node is found or there are no Vrfctn nodes. In
        ' those cases no batch is created.
        ReadKAR_kontovask_Nets = True

        Try

            oCargo.Bank = eBank

            oXMLDocument = New System.Xml.XmlDocument
            oXMLDocument.Load(sFilenameIn)
            'Get the business document
            oBabelNode = oXMLDocument.DocumentElement
            ' The root element name depends on iImportFormat. For any other format oHeaderNode
            ' stays Nothing and the whole read is skipped.
            If iImportFormat = valdeNia.BabelFiles.FileType.KAR_kontovask_Nets_AccountOwner Then
                'QUESTION: Is this a hardcoded value like CC for payment reconciliations?
                oHeaderNode = oXMLDocument.SelectSingleNode("KARVerifyAccountOwnerStatusV01/GrpHdr")
            ElseIf iImportFormat = valdeNia.BabelFiles.FileType.KAR_kontovask_Nets_AccountPayment Then
                oHeaderNode = oXMLDocument.SelectSingleNode("KARVerifyAccountPaymentStatusV01/GrpHdr")
            End If
            If Not oHeaderNode Is Nothing Then
                sEDI_MessageNo = GetInnerText(oHeaderNode, "MsgId", Nothing)
                sIDENT_Sender = GetInnerText(oHeaderNode, "Fr/Othr/Id", Nothing)
                sIDENT_Receiver = GetInnerText(oHeaderNode, "To/Othr/Id", Nothing)
                Dim sProdDateTime As String = GetInnerText(oHeaderNode, "CreDtTm", Nothing)

                ' Only the date part of CreDtTm is kept; for example, "2008-02-06T10:15:00"
                ' becomes "2008-02-06". A value shorter than ten characters makes Substring throw,
                ' and the Catch block rethrows it.
                dDATE_Production = StringToDateConversion(sProdDateTime.Substring(0, 10), "YYYY-MM-DD")


                If iImportFormat = valdeNia.BabelFiles.FileType.KAR_kontovask_Nets_AccountOwner Then
                    'QUESTION: Is this a hardcoded value like CC for payment reconciliations?
                    oBabelNodes = oXMLDocument.SelectNodes("KARVerifyAccountOwnerStatusV01/Rpt/Vrfctn")
                ElseIf iImportFormat = valdeNia.BabelFiles.FileType.KAR_kontovask_Nets_AccountPayment Then
                    oBabelNodes = oXMLDocument.SelectNodes("KARVerifyAccountPaymentStatusV01/Rpt/Vrfctn")
                End If
                ' Inside this branch the format is one of the two handled above, so oBabelNodes
                ' has been assigned.
                If oBabelNodes.Count > 0 Then
                    ' One batch for each file
                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    If bProfileInUse Then
                        oBatch.VB_Profile = oProfile
                    End If
                    oBatch.VB_ProfileInUse = bProfileInUse
                    oBatch.Cargo = oCargo
                    ' All verification nodes go into one batch, which shares this file's Cargo
                    ' and, when in use, its profile.
                    ReadKAR_kontovask_Nets = oBatch.ReadKAR_kontovask_Nets_Batch(oBabelNodes, sFilenameIn, iImportFormat)
                End If
            End If
        Catch ex As Exception
            If Not oXMLDocument Is Nothing Then
                oXMLDocument = Nothing
            End If
            If Not oBabelNode Is Nothing Then
                oBabelNode = Nothing
            End If
            If Not oBabelNodes Is Nothing Then
                oBabelNodes = Nothing
            End If
            Throw New System.Exception("Function: ReadKAR_kontovask_Nets" & vbCrLf & ex.Message)
        Finally
            If Not oXMLDocument Is Nothing Then
                oXMLDocument = Nothing
            End If
            If Not oBabelNode Is Nothing Then
                oBabelNode = Nothing
            End If
            If Not oBabelNodes Is Nothing Then
                oBabelNodes = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Returns whatever is left in the line buffer after the last batch has been imported.
    ''' </summary>
    Private Function ReadMitavioMediaExcelFile() As String
        Dim oBatch As Batch
        Dim bx As Boolean = False
        Dim bBatchExported As Boolean

        ' Read one record, make a new Payment
        sImportLineBuffer = ReadMitavioMediaExcelRecord(oFile)
        ' The end-of-stream test comes after the body, so at least one batch is added even when
        ' the first read reaches the end of the file.
        Do While True
            bx = False
            bFileFromBank = False
            sStatusCode = "00"

            ' New 13.02.2007
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            ' Import uses the record already read and returns the next unconsumed record, which
            ' becomes the input for the next batch.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bx = False
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If
        Loop

        ' Runs once, after every batch has been read.
        bBatchExported = AddInvoiceAmountOnBabelFile() 'Added 25.02.2008

        ReadMitavioMediaExcelFile = sImportLineBuffer

    End Function

End Class
