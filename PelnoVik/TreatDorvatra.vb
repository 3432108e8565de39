' Runs per-customer passes over the parsed payment files, each walking every file, batch and
' payment, and changing pay codes, KIDs (Unique_Id), client numbers or accounts, or splitting and
' rebuilding batches. All the functions share the module-level object variables below as loop
' variables. When any step throws, the catch block wraps the error in a PaymentException, passing
' the payment and file name held in those variables when a file is set. Each function returns True
' on success; failures only surface as the thrown exception.
Option Strict Off
Option Explicit On

Imports valdeNia
#If Not vb14 Then
Imports Microsoft.VisualBasic.Compatibility
#End If
Imports System.Security.Cryptography
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Partial Module TreatDorvatra

    ''' <summary>
    ''' These loop variables are shared by every function in the module, and each loop reassigns
    ''' them. If a function fails before its own loop assigns oBabelFile, the catch block can still
    ''' see a file and payment left over from an earlier call.
    ''' </summary>
    Dim oBabelFile As BabelFile
    Dim oBatches As Batches
    Dim oBatch As Batch
    Dim oPayment As Payment
    Dim oInvoice As Invoice
    Dim oFreeText As Freetext
    Dim oProfile As Profile
    Dim oFilesetup As FileSetup
    Dim oClient As Client
    Dim oaccount As Account
    Const InternalStatusNOTSET As Integer = 0
    Const InternalStatusIGNORE As Integer = 1
    Const InternalStatusREPORT As Integer = 2
    Const InternalStatusSTOP As Integer = 3
    ' ------------------------------------------------------------------------------------------------------------------------------
    ' - TreatNorlevelBilglass
    ' ------------------------------------------------------------------------------------------------------------------------------
    Public Function TreatNorlevelBilglass(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Object) As Boolean

        'Variables to be used for the creation of the ReportOnScreen
        Dim oReport As valdeNia.Report
        Dim oBabelReport As valdeNia.BabelReport
        Dim i As Integer
        Dim oEnumProfile As valdeNia.Profile
        Dim bClientExists As Boolean
        Dim sClientNo As String = ""

        'Variables to use for the matching of accounts
        Dim sMyLastI_Account As String
        Dim sDateString As String
        Dim bReplaceStatus As Boolean
        Dim sIOldReportFileName As String
        Dim sIOldReportFileheading As String

        Try

            ' The client lookup is cached by account. It is redone only when a payment's I_Account
            ' differs from the previous payment's, and the cache carries across batches and files.
            sMyLastI_Account = ""

            For Each oBabelFile In oBabelFiles
                With oBabelFile
                    oEnumProfile = .VB_Profile
                End With

                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If IsOCR(oPayment.PayCode) Then

                            ' Use I_Account to find correct client
                            '-------------------------------------
                            If sMyLastI_Account <> oPayment.I_Account Then
                                ' Consecutive payments on the same account reuse bClientExists and
                                ' sClientNo from the last lookup. They do not search the current
                                ' file's profile again.
                                sMyLastI_Account = oPayment.I_Account
                                bClientExists = False
                                sClientNo = ""

                                ' Searches every client account in every file setup of this file's
                                ' profile for the payment account. Each Exit For ends only its own
                                ' loop, so the flag is checked again after each level to stop the
                                ' outer loops at the first match.
                                For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                    For Each oClient In oFilesetup.Clients
                                        For Each oaccount In oClient.Accounts
                                            If sMyLastI_Account = oaccount.Account Then
                                                bClientExists = True
                                                Exit For
                                            End If
                                        Next oaccount
                                        If bClientExists Then
                                            sClientNo = oClient.ClientNo
                                            Exit For
                                        End If
                                    Next oClient
                                    If bClientExists Then
                                        Exit For
                                    End If
                                Next oFilesetup
                            End If

                            ' Sjekker:
                            If Not bClientExists Then
                                ' Err.Raise throws here inside the Try. The Catch below rewraps it
                                ' as a PaymentException carrying the payment and file name, so an
                                ' unknown account stops the whole treatment.
                                Err.Raise(6284, "TreatNorlevelBilglass", "Kontonummer " & oPayment.I_Account & " ikke funnet i klientoppsettet" & vbCrLf & "Vennligst legg inn dette i klientoppsettet i PelnoVik." & vbCrLf & vbCrLf & "Program avbrytes!")
                            End If

                            For Each oInvoice In oPayment.Invoices
                                ' check if the clientpart of the KID matches the client found from the account
                                '--------------------------------------------------------
                                If Not EmptyString(oInvoice.Unique_Id) Then
                                    ' Characters 4 to 6 of the trimmed KID must equal the client
                                    ' number. For example, "0012340000" yields "234", which must
                                    ' match ClientNo "234". Invoices with an empty Unique_Id are
                                    ' not checked.
                                    If Mid(Trim(oInvoice.Unique_Id), 4, 3) <> sClientNo Then
                                        oPayment.ToSpecialReport = True
                                        Exit For
                                    End If
                                End If
                            Next oInvoice
                            ' A payment whose flag is set, whether by the check above or already
                            ' on input, has the flag cleared and keeps its pay code. Only payments
                            ' whose KIDs all match are marked 599, and they end up as 510 below.
                            If oPayment.ToSpecialReport Then
                                oPayment.ToSpecialReport = False
                            Else
                                oPayment.PayCode = "599"
                            End If

                        End If
                    Next oPayment
                Next oBatch

            Next oBabelFile

            ' oEnumProfile holds the profile of the last file walked above. If no file was walked
            ' it is Nothing, and this line fails into the Catch.
            oFilesetup = oEnumProfile.FileSetups.Item(iFileSetup_ID)

            oBabelReport = New valdeNia.BabelReport
            oReport = New valdeNia.Report

            ' Looks for the first report with ReportNo 4 in the chosen file setup. It changes that
            ' report's heading and, when an export type is set, its export file name.
            For i = 1 To oFilesetup.Reports.Count
                If oFilesetup.Reports.Item(i).ReportNo = 4 Then
                    oReport = oFilesetup.Reports.Item(i)
                    sIOldReportFileheading = oReport.Heading
                    oReport.Heading = "Innbetalt til feil konto"
                    sIOldReportFileName = oReport.ExportFilename

                    If Len(oReport.ExportType) > 0 Then
                        sDateString = oReport.ExportFilename
                        ' Keeps the folder part up to and including the last backslash and builds
                        ' a new stamped name there. For example, "C:\rep\old.pdf" with type "pdf"
                        ' becomes "C:\rep\Feilinnbetalt_%YMD_hms%.pdf" before the stamp is filled
                        ' in. If there is no backslash, Left returns "" and only the new name
                        ' remains.
                        sDateString = Left(sDateString, InStrRev(sDateString, "\")) & "Feilinnbetalt_%YMD_hms%." & oReport.ExportType
                        bReplaceStatus = False
                        sDateString = vb_Utils.ReplaceDateTimeStamp(sDateString, bReplaceStatus)
                        ' %YMD_hms% -> YYYYMMDD + "_" + TT "-" MM "-" SS
                        oReport.ExportFilename = sDateString
                    End If
                    oBabelReport = Nothing
                    oReport = Nothing
                    Exit For
                End If
            Next i

            ' Set all 599 to 510 for the totals to be correct
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Any payment carrying 599 at this point becomes 510, across every file.
                        If oPayment.PayCode = "599" Then oPayment.PayCode = "510"
                    Next
                Next
            Next

        Catch exceptionError As Exception
            ' The payment passed on is whichever one the loops last assigned to the shared
            ' variable, so it may not be the one being processed when the error struck.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError)
            End If

        Finally
            If Not oReport Is Nothing Then
                oReport = Nothing
            End If
            If Not oBabelReport Is Nothing Then
                oBabelReport = Nothing
            End If

        End Try

        TreatNorlevelBilglass = True

    End Function
    ''' <summary>
    ''' Trims the surrounding blanks from each non-empty Unique_Id on OCR and Autogiro payments, in
    ''' place. The profile, setup, log, form and silent parameters are not read here.
    ''' </summary>
    Function TreatRalnebexKID(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oProfile As valdeNia.Profile, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef oOwnerForm As System.Windows.Forms.Form, ByRef bSilent As Boolean) As Boolean

        Try

            For Each oBabelFile In oBabelFiles
                With oBabelFile
                    For Each oBatch In .Batches
                        For Each oPayment In oBatch.Payments
                            If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Then
                                ' Trim trailing and heading blankspaces from Unique_id
                                For Each oInvoice In oPayment.Invoices
                                    If Not EmptyString(oInvoice.Unique_Id) Then
                                        oInvoice.Unique_Id = Trim(oInvoice.Unique_Id)
                                    End If
                                Next oInvoice
                            End If

                        Next oPayment
                    Next oBatch
                End With
            Next oBabelFile

        Catch exceptionError As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError)
            End If

        End Try

        TreatRalnebexKID = True

    End Function
    ''' <summary>
    ''' Works in four passes. It moves qualifying OCR payments to a fixed account, then splits each
    ''' original batch into a normal batch and a Ralvinex batch. Next it drops the originals and any
    ''' empty batches and recomputes the totals, and finally it renumbers Index. Later passes find
    ''' the Ralvinex payments only by the account string written in the first pass.
    ''' </summary>
    Public Function TreatRalvinex_KID(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile, ByVal iFileSetup_ID As Integer) As Boolean
        Dim lBatchCounter As Long
        Dim iPayCounter As Integer
        Dim sREF As String
        Dim bRalvinex As Boolean
        Dim oBatchRalvinex As valdeNia.Batch
        Dim oPayRalvinex As valdeNia.Payment
        Dim oPay1st As valdeNia.Payment
        ' fix Summering:
        Dim dAmount As Double
        Dim lPayBatch1st As Batch
        Dim i As Integer

        Try
            ' OCR-payments where all final matched KID's are 25 digits and below the limit
            ' are moved to the Ralvinex account
            ' ---------------------------------------
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If IsOCR(oPayment.PayCode) Then
                            ' The flag starts True, so an OCR payment with no final-matched
                            ' invoice is also moved to the Ralvinex account.
                            bRalvinex = True
                            For Each oInvoice In oPayment.Invoices
                                ' Only final-matched invoices are checked. A single final-matched
                                ' invoice that fails the length or limit test keeps the whole
                                ' payment on its original account.
                                If oInvoice.MATCH_Final Then

                                    sREF = Trim(oInvoice.Unique_Id)
                                    If Not Len(Trim(sREF)) = 25 Then
                                        ' not a Ralvinex KID
                                        bRalvinex = False
                                    Else
                                        ' Positions 15 to 24 are taken from the trimmed value
                                        ' and read with Val, which returns a Double, so ten digits
                                        ' cannot overflow. For example, "12345678901234" &
                                        ' "2000012345" & "7" gives 2000012345, which is below the
                                        ' limit.
                                        If Val(Mid(sREF, 15, 10)) < 2000024951# Then
                                            ' OK
                                        Else
                                            bRalvinex = False
                                        End If
                                    End If
                                End If
                            Next ' Final Invoice

                            ' The account string set here is exactly the one the batch-splitting
                            ' pass tests for, so the two literals must stay equal.
                            If bRalvinex Then
                                ' Change I_Account;
                                oPayment.I_Account = "60490529988"
                            End If
                        End If
                    Next

                Next 'Batch
            Next 'File

            For Each oBabelFile In oBabelFiles
                ' The upper bound of a For loop is read once when the loop starts, so the two
                ' batches appended for each original are not themselves split again.
                For lBatchCounter = 1 To oBabelFile.Batches.Count
                    oBatch = oBabelFile.Batches(lBatchCounter)
                    ' Create a new Batch for the "normal" account
                    lPayBatch1st = New valdeNia.Batch
                    CopyBatchObject(oBatch, lPayBatch1st)
                    ' remove all payments from this temp batch
                    For iPayCounter = lPayBatch1st.Payments.Count To 1 Step -1
                        oPay1st = lPayBatch1st.Payments.Item(iPayCounter)
                        lPayBatch1st.Payments.Remove(iPayCounter)
                    Next
                    ' The emptied copy is appended to the same file, and the variable is rebound
                    ' to the object the collection returns. Later payments are added through this
                    ' reference.
                    lPayBatch1st = oBabelFile.Batches.VB_AddWithObject(lPayBatch1st)

                    ' And also one for Ralvinex:
                    oBatchRalvinex = New valdeNia.Batch
                    ' This copy is made from the already emptied batch, so the Ralvinex batch also
                    ' starts without payments.
                    CopyBatchObject(lPayBatch1st, oBatchRalvinex)
                    oBatchRalvinex = oBabelFile.Batches.VB_AddWithObject(oBatchRalvinex)
                    ' loop trough original batch to add the payments to one of the new batches
                    For Each oPayment In oBatch.Payments
                        ' Each payment from the original batch goes into exactly one of the two
                        ' new batches, chosen by the account set in the first pass.
                        If oPayment.I_Account = "60490529988" Then
                            ' RALVINEX:
                            ' Force Ralvinex as ClientNo
                            oPayment.VB_ClientNo = "DEK"
                            oPayRalvinex = oBatchRalvinex.Payments.VB_AddWithObject(oPayment)
                        Else
                            ' normal:
                            oPay1st = lPayBatch1st.Payments.VB_AddWithObject(oPayment)
                        End If
                    Next oPayment
                    ' Marks the original batch so the next pass removes it. Its payments now live
                    ' in the new batches.
                    oBatch.BGMString = "DELETE"
                Next 'Batch
            Next

            ' remove the original batches and the empty ones
            For Each oBabelFile In oBabelFiles
                ' Runs backwards so that removing a batch does not shift the batches still to be
                ' checked. A Ralvinex or normal batch that received no payments is dropped here.
                For lBatchCounter = oBabelFile.Batches.Count To 1 Step -1
                    oBatch = oBabelFile.Batches(lBatchCounter)
                    If oBatch.BGMString = "DELETE" Or oBatch.Payments.Count = 0 Then
                        oBabelFile.Batches.Remove(lBatchCounter)
                    Else
                        ' Traverse all Payments and sum them, and enter the amount into the Batch-object
                        ' Must do this, because we remove Payments from the original Batch. The Control-object will
                        ' have too large amounts if we dont do this!

                        dAmount = 0
                        For Each oPayment In oBatch.Payments
                            dAmount = dAmount + oPayment.MON_InvoiceAmount
                        Next
                        ' Both the invoice and the transferred batch totals are set to the sum of
                        ' the payment invoice amounts. For example, payments of 100 and 250 give
                        ' 350 for each.
                        oBatch.MON_InvoiceAmount = dAmount
                        oBatch.MON_TransferredAmount = dAmount

                    End If
                Next 'Batch
            Next

            ' Also need to re-index the Batches;
            For Each oBabelFile In oBabelFiles
                ' After the removals, Index is renumbered 1..n in collection order. Later code may
                ' look batches up by this value.
                i = 0
                For Each oBatch In oBabelFile.Batches
                    i = i + 1
                    oBatch.Index = i
                Next oBatch
            Next

        Catch exceptionError As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError)
            End If

        End Try

        TreatRalvinex_KID = True

    End Function
    ''' <summary>
    ''' Splits each batch that holds both "I" payments and other payments into two batches: the
    ''' original keeps the "I" payments, and an appended copy keeps the rest. Any PayType other than
    ''' "I", including empty, counts as domestic.
    ''' </summary>
    Public Function OrganizeBatchesInDomesticAndOriginal(oBabelFiles As BabelFiles) As Boolean
        Dim bHasDomestic As Boolean
        Dim bHasInternational As Boolean
        Dim lpaycounter As Long
        Dim iDomesticBatchIndex As Integer
        Dim iInternationalBatchIndex As Integer
        Dim oNewBatch As Batch
        Dim oOrigBatch As Batch

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    bHasDomestic = False
                    bHasInternational = False
                    ' Batches appended during this loop are marked "ADDED" so they are skipped if
                    ' the enumeration reaches them.
                    If Not oBatch.BGMString = "ADDED" Then 'To avoid controlling new batches
                        iInternationalBatchIndex = oBatch.Index
                        For Each oPayment In oBatch.Payments
                            If oPayment.PayType = "I" Then
                                bHasInternational = True
                            Else
                                bHasDomestic = True
                            End If
                        Next oPayment
                        If bHasDomestic And bHasInternational Then
                            oOrigBatch = oBabelFile.Batches(iInternationalBatchIndex)
                            oNewBatch = New Batch
                            CopyBatchObject(oOrigBatch, oNewBatch)
                            oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)
                            iDomesticBatchIndex = oNewBatch.Index
                            oNewBatch.BGMString = "ADDED"
                            oNewBatch.PayType = "D"
                            ' Removes non-"I" payments from the original, going backwards so the
                            ' indexes still to be visited stay valid.
                            For lpaycounter = oBabelFile.Batches(iInternationalBatchIndex).Payments.Count To 1 Step -1
                                oPayment = oBabelFile.Batches(iInternationalBatchIndex).Payments(lpaycounter)
                                If oPayment.PayType <> "I" Then
                                    oBabelFile.Batches(iInternationalBatchIndex).Payments.Remove(lpaycounter)
                                End If
                            Next

                            ' Removes "I" payments from the copy. The copy is expected to carry
                            ' the payments as well, since only the non-international ones are
                            ' meant to remain there.
                            For lpaycounter = oBabelFile.Batches(iDomesticBatchIndex).Payments.Count To 1 Step -1
                                oPayment = oBabelFile.Batches(iDomesticBatchIndex).Payments(lpaycounter)
                                If oPayment.PayType = "I" Then
                                    oBabelFile.Batches(iDomesticBatchIndex).Payments.Remove(lpaycounter)
                                End If
                            Next

                        End If
                    End If
                Next oBatch
            Next oBabelFile

            ' Clears the "ADDED" markers and recalculates the batch amounts after payments have
            ' moved.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    oBatch.BGMString = Nothing
                    oBatch.AddInvoiceAmountOnBatch()
                    If oBatch.Payments.Count > 0 Then
                        ' A batch takes its PayType from its first payment. An empty batch keeps
                        ' the type it already had.
                        oBatch.PayType = oBatch.Payments.Item(1).PayType
                    End If
                Next
            Next oBabelFile
        Catch exceptionError As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError)
            End If
        End Try

        OrganizeBatchesInDomesticAndOriginal = True

    End Function
    ''' <summary>
    ''' Sets VB_ClientNo on OCR payments and on pay codes 530, 531 and 532 from the length and
    ''' prefix of each trimmed Unique_Id.
    ''' </summary>
    Public Function TreatBratator(oBabelFiles As valdeNia.BabelFiles) As Boolean

        Try

            For Each oBabelFile In oBabelFiles
                With oBabelFile
                    For Each oBatch In .Batches
                        For Each oPayment In oBatch.Payments
                            If IsOCR(oPayment.PayCode) Or oPayment.PayCode = "530" Or oPayment.PayCode = "531" Or oPayment.PayCode = "532" Then
                                For Each oInvoice In oPayment.Invoices
                                    ' Every invoice overwrites the payment's client number, so the
                                    ' last invoice decides. A 21-character KID, or a 25-character
                                    ' KID starting "0000", gives "NEW". Any other KID, such as a
                                    ' 25-character one starting "1234" or one of 10 characters,
                                    ' gives "OLD". A payment with no invoices keeps its value.
                                    If Len(Trim(oInvoice.Unique_Id)) = 21 Then
                                        oPayment.VB_ClientNo = "NEW"
                                    ElseIf Len(Trim(oInvoice.Unique_Id)) = 25 Then
                                        If Left(Trim(oInvoice.Unique_Id), 4) = "0000" Then
                                            oPayment.VB_ClientNo = "NEW"
                                        Else
                                            oPayment.VB_ClientNo = "OLD"
                                        End If
                                    Else
                                        oPayment.VB_ClientNo = "OLD"
                                    End If
                                Next oInvoice
                            End If
                        Next oPayment
                    Next oBatch
                End With
            Next oBabelFile

        Catch exceptionError As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError)
            End If
        End Try

        TreatBratator = True

    End Function

    ''' <summary>
    ''' Turns payments of any pay code into KID payments when every invoice carries a REF_Own, and
    ''' moves that reference into Unique_Id.
    ''' </summary>
    Public Function TreatZenririoEntrance(oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim bDelete As Boolean
        Try

            For Each oBabelFile In oBabelFiles
                With oBabelFile
                    For Each oBatch In .Batches
                        For Each oPayment In oBatch.Payments
                            ' Payments with REF_Own in all invoices are changed to KID-payments (paycode 301)
                            bDelete = True
                            For Each oInvoice In oPayment.Invoices
                                If EmptyString(oInvoice.REF_Own) Then
                                    bDelete = False
                                End If
                            Next oInvoice
                            If bDelete Then
                                oPayment.PayCode = "301"
                                ' use REF_Own as Unique_Id, empty invoiceno, customerno and date
                                For Each oInvoice In oPayment.Invoices
                                    ' The trimmed REF_Own becomes the KID. The invoice number,
                                    ' customer number and invoice date are blanked so only the KID
                                    ' identifies the invoice.
                                    oInvoice.Unique_Id = Trim(oInvoice.REF_Own)
                                    oInvoice.InvoiceNo = ""
                                    oInvoice.CustomerNo = ""
                                    oInvoice.InvoiceDate = ""
                                Next oInvoice
                            End If
                        Next oPayment
                    Next oBatch
                End With
            Next oBabelFile

        Catch exceptionError As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError)
            End If
        End Try

        TreatZenririoEntrance = True

    End Function
    Public Function TreatZendelor(oBabelFiles As BabelFiles) As Boolean
        ' Make changes to Zendelor files
        ' changes in paycode 629 -
        ' 1. paycode =510 and
        ' 2. Use InvoiceNo for an empty Unique_Id
        Dim bDelete As Boolean
        Try

            For Each oBabelFile In oBabelFiles
                With oBabelFile
                    For Each oBatch In .Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.PayCode = "629" Then
                                ' The flag is set True and never cleared, so every 629 payment is
                                ' changed to 510. Empty KIDs take the invoice number untrimmed.
                                bDelete = True
                                For Each oInvoice In oPayment.Invoices
                                    If EmptyString(oInvoice.Unique_Id) Then
                                        oInvoice.Unique_Id = oInvoice.InvoiceNo
                                    End If
                                Next oInvoice
                                If bDelete Then
                                    oPayment.PayCode = "510"
                                End If
                            End If
                        Next oPayment
                    Next oBatch
                End With
            Next oBabelFile

        Catch exceptionError As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exceptionError.Message, exceptionError)
            End If
        End Try

        TreatZendelor = True

    End Function

End Module
