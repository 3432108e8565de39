Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports valdeNia

Partial Module TreatZaldeVia


    Public Function TreatZenmeTro_Excel_ISO20022(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        'Get message no and BatchID from the file

        Try

            For Each oBabelFile In oBabelFiles
                ' The file timestamp suffix makes each run's message number differ. Repeated runs
                ' of this function append another suffix each time.
                oBabelFile.EDI_MessageNo = oBabelFile.EDI_MessageNo & "_" & Format(Now, "MMddHHmmmm")
                For Each oBatch In oBabelFile.Batches
                    ' The batch reference is extended before its payments are visited, so every
                    ' payment reference below carries the suffixed batch reference.
                    oBatch.REF_Own = oBatch.REF_Own & "_" & Format(Now, "MMddHHmm")
                    For Each oPayment In oBatch.Payments
                        ' Need to make sure whole strught is unique for the bank (or scheme)
                        ' Add Batch, Payment and Invoice ID
                        '<pmtid>
                        oPayment.REF_Own = oPayment.REF_Own & "_" & oBatch.REF_Own & "_" & Format(oPayment.Index, "#######") & "_<InstrId>"
                        ' <endtoendid>
                        oPayment.REF_EndToEnd = oPayment.REF_EndToEnd & "_" & oBatch.REF_Own & "_" & Format(oPayment.Index, "#######") & "_<EndToEndId>"
                    Next
                Next
            Next
        Catch ex As Exception
            ' oBabelFile and oPayment are module-level, so they may still hold the file and
            ' payment from an earlier loop or an earlier call. The exception then names whatever
            ' was visited last.
            If oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            End If
        End Try

        Return True

    End Function
    Public Function TreatCalteTia(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim bTreatThis As Boolean

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Only EUR payments to accounts starting with "FI" are changed. An empty
                        ' account is tested first, because Substring(0, 2) throws on it. A
                        ' one-character account still throws and ends up as a PaymentException.
                        If oPayment.MON_InvoiceCurrency = "EUR" Then
                            If EmptyString(oPayment.E_Account) Then
                            ElseIf oPayment.E_Account.Substring(0, 2) = "FI" Then
                                '28.02.2017 added if to only treat euro payments to Finland
                                bTreatThis = True
                                ' First pass only checks. Freetexts starting with "*" are accepted
                                ' as they are, and every other freetext must pass
                                ' IsModulusReference. One failure keeps bTreatThis False for the
                                ' whole payment, because nothing sets it back to True.
                                For Each oInvoice In oPayment.Invoices
                                    For Each oFreeText In oInvoice.Freetexts
                                        If Left(oFreeText.Text, 1) = "*" Then
                                            'Only treat Kreditnotat (*)
                                        Else
                                            If IsModulusReference(Trim(oFreeText.Text)) Then
                                                'OK, do nothing
                                            Else
                                                'Not OK, the freetext is not only numeric. Don't treat then.
                                                'Change 13.02.2017 - don't treath *-notes
                                                bTreatThis = False
                                                ' This leaves only the freetext loop, but the False
                                                ' value already decides the payment.
                                                Exit For
                                            End If
                                        End If
                                    Next oFreeText
                                Next oInvoice
                                If bTreatThis Then
                                    ' Second pass: each freetext becomes the invoice's Unique_Id,
                                    ' with a leading "*" removed, and is then blanked. Where an
                                    ' invoice has several freetexts, the last one ends up in
                                    ' Unique_Id.
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreeText In oInvoice.Freetexts
                                            If Left(oFreeText.Text, 1) = "*" Then
                                                oFreeText.Text = Mid(oFreeText.Text, 2)
                                                oPayment.PayCode = "301"
                                                oInvoice.Unique_Id = Trim(oFreeText.Text)
                                                'Not sure if treatment is correct, but let's try
                                                oFreeText.Text = ""
                                            Else
                                                oPayment.PayCode = "301"
                                                oInvoice.Unique_Id = Trim(oFreeText.Text)
                                                'Not sure if treatment is correct, but let's try
                                                oFreeText.Text = ""
                                            End If
                                        Next oFreeText
                                    Next oInvoice
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        Catch ex As Exception
            If oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            End If
        End Try

        Return True

    End Function

    Public Function TreatRALNOVIA(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim i As Integer
        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Only payments with PayType "I" get the prefix.
                        If oPayment.PayType = "I" Then
                            For Each oInvoice In oPayment.Invoices
                                ' XNET 10.10.2012 - Changed next line
                                For i = 1 To oInvoice.Freetexts.Count Step 1
                                    ' Only the first freetext is changed. Invoices without
                                    ' freetexts are left as they are. Each run adds the "On behalf
                                    ' of" prefix again.
                                    If i = 1 Then
                                        oInvoice.Freetexts.Item(i).Text = "On behalf of " & oInvoice.MyField & " " & oInvoice.Freetexts.Item(1).Text
                                    End If

                                Next i

                            Next    ' invoice
                        End If

                    Next    'payment
                Next    'batch
            Next    'babelfile

        Catch ex As Exception
            If oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            End If
        End Try

        Return True

    End Function


    Public Function TreatGalsaTix(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        'This treatment is for ZENMETRO TBW
        'I_Account is part of the filename which is given to BB by the client. If not set up, give an error-msg from here, otherwise
        'there will not be given any errormessage, only all KID are flagged missing in the screenreview

        'Verify that every Iaccount-number in the batch is known
        Dim sI_Account As String
        Dim bAccountExists As Boolean
        Dim bReturnValue As Boolean
        Try
            bReturnValue = True

            For Each oBabelFile In oBabelFiles
                bAccountExists = False
                For Each oBatch In oBabelFile.Batches
                    ' The sentinel differs from any real account, so the first payment of each
                    ' batch always triggers a lookup.
                    sI_Account = "zzzzzzzzzzzzzzzzzzzz"
                    bAccountExists = False
                    For Each oPayment In oBatch.Payments
                        If oPayment.I_Account <> sI_Account Then
                            sI_Account = oPayment.I_Account
                            ' The first matching account across all file setups and clients wins.
                            ' If the same account is set up twice, the earlier client's Division
                            ' is used.
                            For Each oFilesetup In oProfile.FileSetups
                                For Each oClient In oFilesetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        If oaccount.Account = oPayment.I_Account Then
                                            'Find your account ?
                                            bAccountExists = True
                                            oBatch.I_Branch = oClient.Division
                                            Exit For
                                        End If
                                    Next
                                    If bAccountExists Then
                                        Exit For
                                    End If
                                Next
                                If bAccountExists Then
                                    Exit For
                                End If
                            Next
                            If Not bAccountExists Then
                                ' Err.Raise jumps straight to the Catch, so the caller gets a
                                ' PaymentException rather than a False return.
                                Err.Raise(10001, "TreatGalsaTix", "Finner ikke konto " & oPayment.I_Account & " i klientoppsettet." & vbCrLf & vbCrLf & "Kontakt ZenlaFen!")
                                bReturnValue = False
                            Else
                                ' Once one account in the batch is found, the remaining payments
                                ' of that batch are not looked up.
                                Exit For
                            End If
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception
            If oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            End If
        End Try

        Return bReturnValue

    End Function

    Public Function TreatGalsaTixReturn(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        'This treatment is for ZENMETRO TBW
        'I_Account is part of the filename which is given to BB by the client. If not set up, give an error-msg from here, otherwise
        'there will not be given any errormessage, only all KID are flagged missing in the screenreview
        'sget I_Enterpriseno from clientsetup and send via the returnobjects

        'Verify that every Iaccount-number in the batch is known
        Dim sI_Account As String
        Dim bAccountExists As Boolean
        Dim bReturnValue As Boolean
        Try
            bReturnValue = True

            For Each oBabelFile In oBabelFiles
                bAccountExists = False
                For Each oBatch In oBabelFile.Batches
                    sI_Account = "zzzzzzzzzzzzzzzzzzzz"
                    bAccountExists = False
                    For Each oPayment In oBatch.Payments
                        If oPayment.I_Account <> sI_Account Then
                            sI_Account = oPayment.I_Account
                            For Each oFilesetup In oProfile.FileSetups
                                For Each oClient In oFilesetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        If oaccount.Account = oPayment.I_Account Then
                                            'Find your account ?
                                            bAccountExists = True
                                            ' Same lookup as TreatGalsaTix. Here the batch gets
                                            ' the client's ClientNo as enterprise number, and the
                                            ' branch is cleared.
                                            oBatch.I_EnterpriseNo = oClient.ClientNo
                                            oBatch.I_Branch = ""
                                            Exit For
                                        End If
                                    Next
                                    If bAccountExists Then
                                        Exit For
                                    End If
                                Next
                                If bAccountExists Then
                                    Exit For
                                End If
                            Next
                            If Not bAccountExists Then
                                Err.Raise(10001, "TreatGalsaTixReturn", "Finner ikke konto " & oPayment.I_Account & " i klientoppsettet." & vbCrLf & vbCrLf & "Kontakt ZenlaFen!")
                                bReturnValue = False
                            Else
                                Exit For
                            End If
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception
            If oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            End If
        End Try

        Return bReturnValue

    End Function

    Public Function TreatZallevioSalaryXML(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim oXml As System.Xml.XmlDocument
        Dim oXmlNsMgr As XmlNamespaceManager
        Dim oBabelFile As valdeNia.BabelFile

        Dim oOrgLvlEl As XmlElement
        Dim oIdentificationTypeEl As XmlElement

        Dim sOwnAccount As String

        Dim oAccountEl As XmlElement
        Dim bAccountProblems As Boolean
        Dim sOurAccountNumber As String, sOurBIC As String

        ' 07.02.2019 - Zallevio Sweden TMF_TBW
        ' Need to send to Zallevio Finland with their BBAN! (this countrycode.)
        ' Possible needs to change account number also in Finland (no, in ClientSetup we can add more than one accnumber,
        ' because the ZallevioDK add Finish account no to the xml file.)
        ' so we have to :
        ' 1. Remove IBAN-tag and add BBAn No.
        ' 2. Change BIC
        ' For TBWvof Zallevio Denmark treatment is done in BBPreCustomizations.vb
        Try

            For Each oBabelFile In oBabelFiles
                oXml = oBabelFile.GenericXML

                oXmlNsMgr = New XmlNamespaceManager(oXml.NameTable)
                ' The namespace of the root element is bound to the prefix "ISO", so the XPath
                ' queries match whatever pain.001 namespace the file declares.
                oXmlNsMgr.AddNamespace("ISO", oXml.DocumentElement.NamespaceURI)

                'Get the node with iD=dbtr
                'This where the dbtr node is located.
                'v.05 Document/CstmrCdtTrfInitn/GrpHdr/InitgPty/Id/OrgId/Othr/Issr 
                oOrgLvlEl = oXml.SelectSingleNode("//ISO:Document/ISO:CstmrCdtTrfInitn/ISO:GrpHdr/ISO:InitgPty/ISO:Id/ISO:OrgId/ISO:Othr", oXmlNsMgr)
                oIdentificationTypeEl = oXml.SelectSingleNode("//ISO:Document/ISO:CstmrCdtTrfInitn/ISO:GrpHdr/ISO:InitgPty/ISO:Id/ISO:OrgId/ISO:Othr/ISO:Issr", oXmlNsMgr)

                ' If Othr or Issr is missing, SelectSingleNode returns Nothing and the removal
                ' is skipped.
                If Not oOrgLvlEl Is Nothing AndAlso Not oIdentificationTypeEl Is Nothing Then
                    oOrgLvlEl.RemoveChild(oIdentificationTypeEl)
                End If

                ' and also get the Debtor account no 
                oAccountEl = oXml.SelectSingleNode("//ISO:Document/ISO:CstmrCdtTrfInitn/ISO:PmtInf/ISO:DbtrAcct/ISO:Id/ISO:IBAN", oXmlNsMgr)
                sOwnAccount = oAccountEl.InnerText

                bAccountProblems = False
                For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                    For Each oClient In oFilesetup.Clients
                        For Each oaccount In oClient.Accounts
                            ' The IBAN from the file must equal the Account in the client setup
                            ' exactly. In this loop, bAccountProblems being True means the account
                            ' was found.
                            If sOwnAccount = oaccount.Account Then
                                sOurAccountNumber = Trim$(oaccount.ConvertedAccount)
                                sOurBIC = Trim$(oaccount.SWIFTAddress)
                                bAccountProblems = True
                                Exit For
                            End If
                        Next oaccount
                        If bAccountProblems Then
                            Exit For
                        End If
                    Next oClient
                    If bAccountProblems Then
                        Exit For
                    End If
                Next oFilesetup
                If Not bAccountProblems Then
                    ' The message box is shown before the error is raised. The raised error is
                    ' then caught below, and the function returns False without rethrowing.
                    MsgBox("AccountNumber " & sOwnAccount & " is unknown to PelnoVik." & vbCrLf & "Please add the accountnumber in PelnoVik's Clientsetup'" & vbCrLf & vbCrLf & "PelnoVik terminates!", MsgBoxStyle.Exclamation, "Account not found!")
                    Err.Raise(34234, "TreatZallevioSalaryXML", "AccountNumber " & sOwnAccount & " is unknown to PelnoVik." & vbCrLf & "Please add the accountnumber in PelnoVik's Clientsetup'" & vbCrLf & vbCrLf & "PelnoVik terminates!")
                End If

                ' Set BBAN
                oAccountEl.InnerText = sOurAccountNumber

                ' Set new BIC
                oAccountEl = oXml.SelectSingleNode("//ISO:Document/ISO:CstmrCdtTrfInitn/ISO:PmtInf/ISO:DbtrAgt/ISO:FinInstnId/ISO:BIC", oXmlNsMgr)
                oAccountEl.InnerText = sOurBIC

            Next oBabelFile

            oXml = Nothing

            TreatZallevioSalaryXML = True

        Catch ex As Exception
            TreatZallevioSalaryXML = False
        End Try

    End Function

    Public Function TreatZallevioGermany(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oBabelFile As valdeNia.BabelFile
        Dim sReplacedCharacters As String

        ' 02.05.2022
        ' Treat from Germany to SvenskHandel
        ' Remove characters like – that gives Fel 50060, Felaktiga tecken i betaltext/-referens (from Reg 1950)
        Try

            For Each oBabelFile In oBabelFiles
                ' Besides the default characters, only ". - / + ," are allowed to stay in the
                ' text.
                oBabelFile.GenericText = bb_utils.CheckForValidCharacters(oBabelFile.GenericText, True, True, False, True, ".-/+,", False, sReplacedCharacters, False)
                If Len(sReplacedCharacters) > 0 Then
                    sReplacedCharacters = sReplacedCharacters
                End If
            Next
            TreatZallevioGermany = True

        Catch ex As Exception
            TreatZallevioGermany = False
        End Try

    End Function
    Public Function TreatWelrorixBil(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        ' Added 21.10.2013
        ' Treat Welrorix Bil.
        ' Changes E_Account
        ' Changes Payment Date
        ' CustomXX0Value holds "old" E_Account
        ' CustomXX1Value holds "new" E_Account
        ' CustomXX2Value holds nombers of days to add to pay date
        ' as "end to end reference
        Dim fsFs As Scripting.FileSystemObject
        Dim oTextStream As Scripting.TextStream
        Dim i As Integer
        Dim sLine As String
        Dim iLines As Integer
        Dim aChangingAccounts(3, 0) As String
        Dim bIsFound As Boolean

        Try

            fsFs = New Scripting.FileSystemObject
            ' With no control file set in Custom1Value, nothing is changed and the function
            ' returns True.
            If Not EmptyString(oProfile.Custom1Value) Then
                If Not fsFs.FileExists(oProfile.Custom1Value) Then
                    Err.Raise(13457, "TreatWelrorixData", "Kan ikke finne filen " & oProfile.Custom1Value & vbCrLf & "som benyttes for å finne riktige kontonumre og betalingsdatoer!")
                End If

                ' The file is opened read-only without creating it, and read as ASCII
                ' (TristateFalse).
                oTextStream = fsFs.OpenTextFile(oProfile.Custom1Value, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                iLines = -1
                Do While Not oTextStream.AtEndOfStream   ' Run while not end of file.
                    iLines = iLines + 1
                    ' ReDim Preserve can only grow the last dimension, which is why each control
                    ' line is a column, not a row.
                    ReDim Preserve aChangingAccounts(3, iLines)
                    sLine = oTextStream.ReadLine()   ' Line of text.
                    ' Fixed columns: positions 1-8 hold the account to match, 11-23 the new
                    ' account, 26-27 the days to add and 31-60 a text. Example: "1234.56.78901" in
                    ' the new-account column becomes "12345678901".
                    aChangingAccounts(0, iLines) = Trim$(Left$(sLine, 8))  'Accountnumer in the control file
                    aChangingAccounts(1, iLines) = Replace(Replace(Trim(Mid(sLine, 11, 13)), ".", ""), " ", "")  ' Accountnumber to change to
                    aChangingAccounts(2, iLines) = Trim$(Mid(sLine, 26, 2))  ' number of days to add to paydate
                    aChangingAccounts(3, iLines) = Trim(Mid(sLine, 31, 30))
                Loop

                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            bIsFound = False
                            ' The first matching control line wins. With an empty control file the
                            ' array keeps its single blank column, so only a payment with an empty
                            ' E_Account can match.
                            For i = 0 To UBound(aChangingAccounts, 2)
                                If oPayment.E_Account = aChangingAccounts(0, i) Then
                                    oPayment.E_Account = aChangingAccounts(1, i)
                                    ' Val gives 0 for blank or non-numeric days, which leaves the
                                    ' date unchanged. Example: payment date 2024-01-10 with "14"
                                    ' becomes 2024-01-24.
                                    oPayment.DATE_Payment = DateToString(DateAdd(DateInterval.Day, Val(aChangingAccounts(2, i)), StringToDate(oPayment.DATE_Payment)))
                                    bIsFound = True
                                    Exit For
                                End If
                            Next i
                            If Not bIsFound Then
                                ' Payments changed before this error keep their new account and
                                ' date.
                                Err.Raise(13457, "TreatWelrorixData", "Finner ikke " & vbCrLf & oPayment.E_Account & " " & oPayment.E_Name & vbCrLf & " i styringsfilen!")
                            End If
                        Next
                    Next
                Next
            End If

        Catch ex As Exception
            If oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            End If
        Finally
            ' The stream is closed here so it is released on both the normal and the error path.
            If Not oTextStream Is Nothing Then
                oTextStream.Close()
            End If
            oTextStream = Nothing
            fsFs = Nothing
        End Try

        Return True

    End Function

    Public Function TreatDalravio(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        ' Added 25.06.2014

        Dim bReturnValue As Boolean

        Try
            bReturnValue = True

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            'XOKNET 05.10.2016 - added next line
                            If Not EmptyString(oInvoice.Unique_Id) Then
                                ' Takes characters 3 to 7. Example: "AB12345XY" becomes
                                ' "Fakturanr. 12345". A Unique_Id shorter than 7 characters throws
                                ' and surfaces as a PaymentException.
                                oInvoice.Unique_Id = "Fakturanr. " & oInvoice.Unique_Id.Substring(2, 5)
                            End If
                        Next oInvoice 'Next Invoice
                    Next
                Next
            Next

        Catch ex As Exception
            If oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            End If
        End Try

        Return bReturnValue

    End Function

    End Module
    
