' Builds a fixed-width payment export file of 80-character records from a BabelFiles collection:
' one MH00 header, then for each selected payment a PI00 record, a BA00 record, optional name,
' address and BM99 text records, and finally an MT00 trailer with the record count and amount sum.
' WriteGiroDirektFile walks files, batches and payments, picks what to write, calls the record
' builders in a fixed order and writes each returned line. The builders share module-level totals:
' MH00 zeroes them, each PI00 adds one record and the absolute amount, and MT00 reads them, so the
' header must be built before the payments and the trailer last. PI00 also hands back through its
' ByRef argument the two-character code it chose, and that code decides which name, address and
' text records follow. Option Compare Text makes the string comparisons in this module
' case-insensitive, including the own-reference match.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Module WriteGiroDirekt
    Private sLine As String
    ''' <summary>
    ''' Running sum of absolute payment amounts since the last MH00. MH00 zeroes it, PI00 adds to it
    ''' and MT00 writes it into the trailer.
    ''' </summary>
    Private nFileSumAmount As Double
    ''' <summary>
    ''' Count of PI00 records built since the last MH00, kept as a Double. The trailer prints it as
    ''' its record count.
    ''' </summary>
    Private nFileNoRecords As Double
    Private iPayNumber As Integer
    ''' <summary>
    ''' True once the output file has a header, or when the file already existed at the start of the
    ''' call. It blocks a second header and gates the trailer.
    ''' </summary>
    Private bFileStartWritten As Boolean


    ''' <summary>
    ''' Writes every payment that matches iFormat_ID and is not cancelled. When bMultiFiles is set,
    ''' the payment must also match sI_Account and the own reference after "&amp;?". The file is
    ''' opened for appending and created if missing. A header is written when this call starts the
    ''' file, a trailer is written at the end once the file has a header, and each written payment is marked exported.
    ''' </summary>
    Function WriteGiroDirektFile(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sAdditionalID As String, ByVal sCompanyNo As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim lCounter As Double
        Dim bExportoBabel As Boolean
        Dim bExportBatch, bExportPayment As Boolean
        Dim sTmp As String
        Dim sOldnum As String
        Dim sOwnRefFromBabel As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sInvoiceInfoText As String
        Dim sStrukturertInfo As String = ""

        ' The Finally block closes the stream whether the loops finish or throw. The Catch wraps
        ' any error together with the payment being processed at that moment.
        Try
            oFs = New Scripting.FileSystemObject

            ' Dir returns an empty string for a missing file. An existing file is appended to
            ' without a new header, but the trailer is still written at the end because the flag
            ' is already True.
            If Len(Dir(sFilenameOut)) > 0 Then
                ' File already exists, will be ammended
                bFileStartWritten = True
            Else
                bFileStartWritten = False
            End If
            ' ForAppending with create set to True opens an existing file at its end, or creates a
            ' new empty file.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' Do we have anything to export?
            ' Set .Exported = True for all others

            For Each oBabelFile In oBabelFiles
                ' This first pass decides only whether this BabelFile holds at least one payment
                ' to write. It stops scanning at the first match, so the header is written only
                ' when there is real content.
                bExportoBabel = False
                ' And binds tighter than Or, so this reads (status "00" And not from bank) Or
                ' status "02". A status "02" file qualifies even when it came from the bank.
                If oBabelFile.StatusCode = "00" And Not oBabelFile.FileFromBank Or oBabelFile.StatusCode = "02" Then
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' The same three-step filter (format ID, not cancelled, then account
                            ' and own reference when bMultiFiles is set) is repeated at file,
                            ' batch and payment level. A change to the rule must be made in all
                            ' three places.
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Cancel = False Then
                                    If bMultiFiles = False Then
                                        bExportoBabel = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            ' Added 09.05.2005, comparing also on REF_Own
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                ' Takes everything after the first "&?". Example:
                                                ' REF_Own "ABC&?XYZ" has length 8 and "&?" at
                                                ' position 4, so Right keeps 8 - 4 - 1 = 3
                                                ' characters, giving "XYZ".
                                                sOwnRefFromBabel = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOwnRefFromBabel = ""
                                            End If
                                            If sOwnRefFromBabel = sOwnRef Then
                                                bExportoBabel = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bExportoBabel Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oBatch
                Else
                    ' NOT exported already
                    ' set exported to True
                    For Each oBatch In oBabelFile.Batches
                        ' A BabelFile with any other status is not written at all, but all of its
                        ' payments are still marked exported.
                        For Each oPayment In oBatch.Payments
                            oPayment.Exported = True
                        Next oPayment
                    Next oBatch
                End If

                If bExportoBabel Then

                    ' The header is built only once per output file, from the first BabelFile that
                    ' has something to write. Later BabelFiles append their payments under that
                    ' same header.
                    If Not bFileStartWritten Then
                        ' MH00 also zeroes the module totals, so the trailer counts only the
                        ' payments written after this header.
                        sLine = WriteGiroDirekt_MH00(oBabelFile, sCompanyNo)
                        oFile.WriteLine(sLine)
                        iPayNumber = 0
                        bFileStartWritten = True
                    End If

                    lCounter = 0
                    For Each oBatch In oBabelFile.Batches

                        ' This second pass picks the batches that hold at least one matching
                        ' payment. Batches with no match are skipped, and their payments are left
                        ' unmarked.
                        bExportBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Cancel = False Then
                                    If bMultiFiles = False Then
                                        bExportBatch = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            ' Added 09.05.2005, comparing also on REF_Own
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sOwnRefFromBabel = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOwnRefFromBabel = ""
                                            End If
                                            If sOwnRefFromBabel = sOwnRef Then
                                                bExportBatch = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bExportBatch Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportBatch Then
                            lCounter = lCounter + 1

                            ' This third pass decides payment by payment. Only payments that pass
                            ' the full filter get records.
                            For Each oPayment In oBatch.Payments
                                bExportPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If oPayment.Cancel = False Then
                                        If bMultiFiles = False Then
                                            bExportPayment = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                ' Added 09.05.2005, comparing also on REF_Own
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sOwnRefFromBabel = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sOwnRefFromBabel = ""
                                                End If
                                                If sOwnRefFromBabel = sOwnRef Then
                                                    bExportPayment = True
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' A cancelled payment with this format ID, inside a batch
                                        ' that is being written, is marked exported without any
                                        ' records being written for it.
                                        oPayment.Exported = True
                                    End If
                                End If

                                If bExportPayment Then
                                    'Type of betaling
                                    sOldnum = ""
                                    ' sOldnum is passed ByRef and comes back as the code PI00
                                    ' chose ("00" to "09"). The final Else branch in PI00 writes
                                    ' and returns "09". The name, address and short-text rules
                                    ' keyed on "09" then apply to that payment as well.
                                    sLine = WriteGiroDirekt_PI00(oPayment, sOldnum)
                                    oFile.WriteLine(sLine)

                                    'Some info about the receiver of the payment
                                    sLine = WriteGiroDirekt_BA00(oPayment)
                                    ' BA00 always comes straight after PI00, so every written
                                    ' payment has at least these two lines.
                                    oFile.WriteLine(sLine)

                                    ' Name records appear only when a receiver name exists. BE01
                                    ' goes out for codes 02, 06, 07, 08 and 09. The zip/city
                                    ' (BE02) and address (BE03) lines follow only for code 02, in
                                    ' that order.
                                    If Not EmptyString(oPayment.E_Name) Then
                                        If sOldnum = "02" Or sOldnum = "06" Or sOldnum = "07" Or sOldnum = "08" Or sOldnum = "09" Then
                                            sLine = WriteGiroDirekt_BE01(oPayment)
                                            oFile.WriteLine(sLine)
                                        End If

                                        If sOldnum = "02" Then
                                            sLine = WriteGiroDirekt_BE02(oPayment)
                                            oFile.WriteLine(sLine)

                                            sLine = WriteGiroDirekt_BE03(oPayment)
                                            oFile.WriteLine(sLine)
                                        End If
                                    End If

                                    sInvoiceInfoText = ""
                                    sStrukturertInfo = ""
                                    ' The free texts of all invoices are joined into one string.
                                    ' sStrukturertInfo ends up holding the Unique_Id of the last
                                    ' invoice only, because each pass of the loop overwrites it.
                                    For Each oInvoice In oPayment.Invoices
                                        sStrukturertInfo = oInvoice.Unique_Id
                                        For Each oFreetext In oInvoice.Freetexts
                                            sInvoiceInfoText = sInvoiceInfoText & oFreetext.Text
                                        Next oFreetext
                                    Next oInvoice

                                    ' BM99 text records are written only when there is free text
                                    ' and the last invoice has no Unique_Id. If the structured
                                    ' reference is present, the free text is not written at all.
                                    If Len(sInvoiceInfoText) > 0 And Len(sStrukturertInfo) = 0 Then
                                        ' Code 05 puts only 25 characters in the first text field.
                                        ' Example: with 80 characters of text, the first BM99
                                        ' holds characters 1-25 and 26-60, and characters 61-80
                                        ' are left for the loop below.
                                        If sOldnum = "05" Then
                                            If Len(sInvoiceInfoText) > 25 Then
                                                sLine = WriteGiroDirekt_BM99(oPayment, Left(sInvoiceInfoText, 25), Mid$(sInvoiceInfoText, 26, 35))
                                                oFile.WriteLine(sLine)
                                                sInvoiceInfoText = Mid$(sInvoiceInfoText, 61)
                                            Else
                                                sLine = WriteGiroDirekt_BM99(oPayment, Left(sInvoiceInfoText, 25), "")
                                                oFile.WriteLine(sLine)
                                                sInvoiceInfoText = ""
                                            End If
                                        Else
                                            ' For code 09, text shorter than 13 characters is
                                            ' dropped completely and no BM99 is written. Clearing
                                            ' the string also makes the loop below exit on its
                                            ' first check.
                                            If Len(sInvoiceInfoText) < 13 And sOldnum = "09" Then
                                                sInvoiceInfoText = ""
                                            Else
                                                ' Example: with 100 characters of text, the first
                                                ' BM99 holds characters 1-35 and 36-70. Characters
                                                ' 71-100 are left over and become one more record in
                                                ' the loop, with an empty second field.
                                                If Len(sInvoiceInfoText) > 35 Then
                                                    sLine = WriteGiroDirekt_BM99(oPayment, Left(sInvoiceInfoText, 35), Mid$(sInvoiceInfoText, 36, 35))
                                                    oFile.WriteLine(sLine)
                                                    sInvoiceInfoText = Mid$(sInvoiceInfoText, 71)
                                                Else
                                                    sLine = WriteGiroDirekt_BM99(oPayment, Left(sInvoiceInfoText, 35), "")
                                                    oFile.WriteLine(sLine)
                                                    sInvoiceInfoText = ""
                                                End If
                                            End If
                                        End If
                                        ' The batch counter is reused here as the loop bound. The
                                        ' loop runs with values 2 to 5, so it writes at most four
                                        ' more BM99 lines, five in all. Any text after that is not
                                        ' written.
                                        lCounter = 2
                                        Do
                                            ' Text that is only spaces ends the loop, just as
                                            ' empty text does, so no blank BM99 line is written.
                                            If Len(Trim(sInvoiceInfoText)) > 0 Then
                                                If Len(sInvoiceInfoText) > 35 Then
                                                    sLine = WriteGiroDirekt_BM99(oPayment, Left(sInvoiceInfoText, 35), Mid$(sInvoiceInfoText, 36, 35))
                                                    oFile.WriteLine(sLine)
                                                    sInvoiceInfoText = Mid$(sInvoiceInfoText, 71)
                                                Else
                                                    sLine = WriteGiroDirekt_BM99(oPayment, Left(sInvoiceInfoText, 35), "")
                                                    oFile.WriteLine(sLine)
                                                    sInvoiceInfoText = ""
                                                End If
                                            Else
                                                Exit Do
                                            End If
                                            lCounter = lCounter + 1
                                        Loop Until lCounter > 5
                                    End If
                                    ' The payment is marked exported only after all of its records
                                    ' have been written.
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If

            Next oBabelFile

            'Write the endrecord
            If bFileStartWritten Then
                ' The trailer takes the first BabelFile of the collection and the module totals.
                ' It is written whenever this call wrote a header or the file already existed,
                ' even if no payment was added in this call.
                sLine = WriteGiroDirekt_MT00(oBabelFiles.Item(1), sAdditionalID, sCompanyNo)
                oFile.WriteLine(sLine)
            End If

        Catch exCamt As Exception

            ' oPayment is the last payment the loops reached. It is Nothing if the failure
            ' happened before any payment was visited.
            Throw New Payment.PaymentException("Function: WriteGiroDirektFile" & vbCrLf & exCamt.Message, exCamt, oPayment, "", sFilenameOut)


        Finally
            ' Closing the stream here flushes the appended lines, whether the export ended
            ' normally or with an exception.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' This is reached only when nothing was thrown. A failure leaves through the rethrown
        ' PaymentException instead of returning False.
        Return True

    End Function

    Public Function WriteGiroDirekt_MH00(ByVal oBabelFile As BabelFile, ByVal sCompanyNo As String) As String
        ' Layout HEADER RECORD
        ' **************************************************************************************************************
        '       Pos             Length          Format          Description
        '       1 - 4           4                               "MH00"
        '       5 - 15          11              A               ID
        '       16 - 25         10              A               ID kunde
        '       26 - 37         12              Blanc
        '       38 - 47         10              N               kontonummer
        '       39 - 50         3               A               Valuta
        '       51 - 52         2               Blank
        '       53 - 55         3               A               Valuta
        '       56 - 80         25              Blanc

        Dim sTmp As String

        ' The totals are zeroed here so that PI00 counts and sums only the payments written after
        ' this header.
        nFileSumAmount = 0
        nFileNoRecords = 0

        sTmp = "MH00"

        ' ID (11pos)
        sTmp = sTmp & "PAYEXT"
        ' "PAYEXT" plus two spaces takes eight characters. The customer ID then follows directly
        ' after them.
        sTmp = sTmp & "  "

        ' ID kunde (10 pos)
        If sCompanyNo <> "" Then
            ' A non-empty company number takes priority over the sender ID from the BabelFile.
            ' Either value is padded to 10 characters.
            sTmp = sTmp & PadRight(sCompanyNo, 10, " ")
        Else
            sTmp = sTmp & PadRight(oBabelFile.IDENT_Sender, 10, " ")
        End If

        ' 12 pos
        sTmp = sTmp & Space(12)

        ' konto (10 pos)
        ' valuta (3 pos)

        If oBabelFile.Batches.Count > 0 Then
            ' Account and currency come from the first payment of the first batch. Hyphens and
            ' spaces are removed first. Example: "1234-56 789" becomes "123456789", then
            ' "123456789 " after padding to 10.
            If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
                sTmp = sTmp & PadRight(Replace(Replace(oBabelFile.Batches.Item(1).Payments.Item(1).I_Account, "-", ""), " ", ""), 10, " ")
                ' The currency is written, then six spaces, then the currency again. When there is
                ' no batch or payment, none of these fields are added, and PadLine fills the line
                ' with blanks up to 80.
                sTmp = sTmp & oBabelFile.Batches.Item(1).Payments.Item(1).MON_InvoiceCurrency
                ' 6 pos
                sTmp = sTmp & Space(6)
                ' valuta (3pos)
                sTmp = sTmp & oBabelFile.Batches.Item(1).Payments.Item(1).MON_InvoiceCurrency
            End If
        End If

        ' Pad to 80 pos
        sTmp = PadLine(sTmp, 80, " ")

        WriteGiroDirekt_MH00 = sTmp

    End Function
    Public Function WriteGiroDirekt_PI00(ByVal oPayment As Payment, ByRef sTmp As String) As String
        ' Layout TOTALS
        ' **************************************************************************************************************
        '       Pos             Length          Format          Description
        '	    1 - 4           4               A               Identifikation, ”PI00”
        '	    5 - 6		    2		        A	            Kodkarta
        '                                                       00 = plusgiro (49 77 60-7)
        '                                                               Bankkonto plusgiro=9962 xxxxxx-x
        '                                                       01 = plusgiro (33 00) transittrafik
        '                                                               Mottagaren plusgiro: x xx xx xx-x
        '                                                               Avsändaren plusgiro: 33 00 xx-x
        '                                                       02 = autogiro (plusgiro)
        '                                                               Mottagare av autogirobetalning kontonummer 49 77 60-7
        '                                                               kund plusgiro xxx xxx xxx-x
        '                                                       04 = autogiro (bankgiro)
        '                                                               Mottagare av autogirobetalning 86 34 xx-x
        '                                                               Kund bankgironummer: xx xx xx-x
        '                                                       05 = inbetalning (bankgiro)
        '                                                               Betalarens bankgironummer: xx xx xx-x
        '                                                       06 = inbetalning (bankkonto)
        '                                                               Mottagarens bankkonto xxxx-xxxxxx, xxx xxx xxx, xxxxxxxxx
        '                                                       07 = utbetalning (bankgiro); Lönbetalningar
        '                                                               Mottagarens bankkonto xxxx-xxxxxx, xxx xxx xxx, xxxxxxxxx
        '                                                       08 = utbetalning (bankgiro); leverantörsbetalningar
        '                                                               Mottagarens bankkonto xxxx-xxxxxx, xxx xxx xxx, xxxxxxxxx
        '                                                       09 = Återkallande av autogir><

        '	    7 - 11		    5		        A	            Blank
        '	    12 - 24 	    13		        A	            nummerti PlusGiro (Kodkarta = 00/01)
        '	                                                    numeriskt PlusGiro om Kodkarta = 02)
        '	                                                    numeriskt Bankgiro om Kodkarta = 04)
        '	                                                    Bankkonto nummer om Kodkarta = 06/07/08)
        '	    25 – 30     6		        N	            Günstig datum
        '                                                   Format ÅÅMMDD
        '	    31 - 43	    13		        An	            Betalningsbelopp
        '	                                                    Format 9999999999.99
        '	    44 - 67		24		        A	            Referens till fakturan, utdelare eller inbetalning
        '	    Komma 44 - 52	    9	        A	           Fakturanummer utdelare
        '	    Komma 44 - 52	    9	        A	           Kundnummer Autogirakunden = 02/Autogirater
        '	                                                   Medeltingen om Kodkarta = 06])
        '	    68 - 67		12		        A	            nummer Fakturanummer utdelare
        '	    68 - 67		12		        A	            Agremangsnummer (Kodkarta = 04)
        '	    68 - 67		12		        A	            Betalarreferens EG (Kodkarta = 00/01)
        '	    68 - 67		12		        A	            Oregelundna Felloritog Emlating (Kodkarta = 02])
        '	                                                   Eller kön av betalmedel
        '	    80 – 76		12		        Blank

        Dim sRecord As String

        ' Totals grow once per PI00 record, so the trailer's count is the number of payments
        ' written. The sum adds the absolute amount, matching the amount field below, which is
        ' written with Abs and carries no sign.
        nFileSumAmount = nFileSumAmount + System.Math.Abs(oPayment.MON_InvoiceAmount)
        nFileNoRecords = nFileNoRecords + 1

        ' 1 - 4           4               A               Identifikation, ”PI00”
        sRecord = "PI00"

        ' 5 - 6       2       A
        'Type of betaling
        If oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Or oPayment.PayCode = "190" Then
            ' The branches are tested in order and the first match wins. A PlusGiro account type
            ' or PayCode "190" gives "00" even when the account starts with "3300".
            sTmp = "00"
            sRecord = sRecord & "00"
            ' An account starting with "9962" and longer than 8 characters is split. Example:
            ' "99621234567" becomes "9962 " followed by "1234567" padded to 13.
            If Left(oPayment.E_Account, 4) = "9962" And Len(oPayment.E_Account) > 8 Then
                sRecord = sRecord & Left(oPayment.E_Account, 4) & " "
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(Mid(oPayment.E_Account, 5), 13, " ")
            Else
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & "9962 "
                ' Any other account gets "9962 " put in front and is written whole in the
                ' 13-character field.
                sRecord = sRecord & PadRight(oPayment.E_Account, 13, " ")
            End If
            ' Mottagerkonto
        ElseIf Left(oPayment.E_Account, 4) = "3300" Then
            ' The "3300" prefix is checked only when the account was not classed as "00". Accounts
            ' of 8 characters or fewer get five blanks instead of a split prefix.
            sTmp = "01"
            sRecord = sRecord & "01"
            If Len(oPayment.E_Account) > 8 Then
                sRecord = sRecord & Left(oPayment.E_Account, 4) & " "
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(Mid(oPayment.E_Account, 5), 13, " ")
            Else
                ' 5          1          Blank
                sRecord = sRecord & Space(5)
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(oPayment.E_Account, 13, " ")
            End If

        ElseIf EmptyString(oPayment.E_AccountType) Or oPayment.PayCode = "160" Then
            ' When EmptyString reports the account type empty, or PayCode is "160", the code is
            ' "02". Both account fields are then left blank.
            sTmp = "02"
            sRecord = sRecord & "02"
            ' 5          1          Blank
            sRecord = sRecord & Space(5)
            ' 12 - 24        13          A   numeriskt PlusGiro
            sRecord = sRecord & Space(13)
        ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro And oPayment.PayCode = "301" Then
            ' For Bankgiro accounts, PayCode "301" gives "04" and any other PayCode gives "05".
            ' Both write the account unsplit after five blanks.
            sTmp = "04"
            sRecord = sRecord & "04"
            ' 5          1          Blank
            sRecord = sRecord & Space(5)
            ' 12 - 24        13          A   numeriskt Bankgiro
            sRecord = sRecord & PadRight(oPayment.E_Account, 13, " ")
        ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro And oPayment.PayCode <> "301" Then
            sTmp = "05"
            sRecord = sRecord & "05"
            ' 5          1          Blank
            sRecord = sRecord & Space(5)
            ' 12 - 24        13          A   numeriskt Bankgiro
            sRecord = sRecord & PadRight(oPayment.E_Account, 13, " ")
        ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount And oPayment.PayCode = "201" Then
            ' Bank accounts use the same split as above: more than 8 characters gives the first
            ' four, a space, and the rest padded to 13. PayCode "201" gives "06" here.
            sTmp = "06"
            sRecord = sRecord & "06"

            If Len(oPayment.E_Account) > 8 Then
                sRecord = sRecord & Left(oPayment.E_Account, 4) & " "
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(Mid(oPayment.E_Account, 5), 13, " ")
            Else
                ' 5          1          Blank
                sRecord = sRecord & Space(5)
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(oPayment.E_Account, 13, " ")
            End If
        ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount And oPayment.PayCode = "250" Then
            ' PayCode "250" on a bank account gives "07".
            sTmp = "07"
            sRecord = sRecord & "07"

            If Len(oPayment.E_Account) > 8 Then
                sRecord = sRecord & Left(oPayment.E_Account, 4) & " "
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(Mid(oPayment.E_Account, 5), 13, " ")
            Else
                ' 5          1          Blank
                sRecord = sRecord & Space(5)
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(oPayment.E_Account, 13, " ")
            End If
        ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount And oPayment.PayType = "S" Then
            '08 jan 2014
            sTmp = "08"
            ' The PayType test comes before the PayCode "150" test. A bank-account payment with
            ' PayType "S" and PayCode "150" therefore gets "08", not "09".
            sRecord = sRecord & "08"

            If Len(oPayment.E_Account) > 8 Then
                sRecord = sRecord & Left(oPayment.E_Account, 4) & " "
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(Mid(oPayment.E_Account, 5), 13, " ")
            Else
                ' 5          1          Blank
                sRecord = sRecord & Space(5)
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(oPayment.E_Account, 13, " ")
            End If
        ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount And oPayment.PayCode = "150" Then
            'Merk at Aksjeutbytte ser ut til å komme inn som autogiro
            sTmp = "09"
            ' A bank account with PayCode "150" gives "09". BM99 later cuts the first text field
            ' to 12 characters for this same type and PayCode pair.
            sRecord = sRecord & "09"

            If Len(oPayment.E_Account) > 8 Then
                sRecord = sRecord & Left(oPayment.E_Account, 4) & " "
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(Mid(oPayment.E_Account, 5), 13, " ")
            Else
                ' 5          1          Blank
                sRecord = sRecord & Space(5)
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(oPayment.E_Account, 13, " ")
            End If

        Else
            ' Every payment that fits no earlier branch also gets "09". The caller then applies
            ' the "09" rules for name records and short free text to it.
            sTmp = "09"
            sRecord = sRecord & "09"

            If Len(oPayment.E_Account) > 8 Then
                sRecord = sRecord & Left(oPayment.E_Account, 4) & " "
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(Mid(oPayment.E_Account, 5), 13, " ")
            Else
                ' 5          1          Blank
                sRecord = sRecord & Space(5)
                ' 12 - 24        13          A   numeriskt PlusGiro
                sRecord = sRecord & PadRight(oPayment.E_Account, 13, " ")
            End If

        End If
        ' 25 - 30     6   N   günstig datum
        sRecord = sRecord & oPayment.DATE_Payment

        ' 31 - 43	13 N (Format 9999999999V99)
        sRecord = sRecord & PadLeft(Str(System.Math.Abs(oPayment.MON_InvoiceAmount)), 13, "0")

        ' 44 - 67		24		        A	            Referens till fakturan, utdelare eller inbetalning
        ' 44 - 52	    9        A	    Fakturanummer utdelare
        '           ELLER
        ' 44 - 52	    9        A	    Kundnummer Autogirakunden = 02/Autogirater
        '                               Medeltingen om Kodkarta = 06])
        '           ELLER
        ' 44 - 55		12		A	fritekst avdelare (Kodkarta = 09)
        If sTmp = "00" Or sTmp = "04" Then
            ' plusgiro + bankgiro
            If oPayment.Invoices.Count > 0 Then
                ' For codes 00 and 04, the first invoice's Unique_Id is padded to 25 characters. A
                ' payment with no invoices gets no reference, and the final padding fills that
                ' space.
                sRecord = sRecord & PadRight(oPayment.Invoices.Item(1).Unique_Id, 25, " ")
            End If
        ElseIf sTmp = "09" Then
            If oPayment.Invoices.Count > 0 Then
                If oPayment.Invoices.Item(1).Freetexts.Count > 0 Then
                    ' For code 09, only the first 12 characters of the first invoice's first free
                    ' text are used. All other codes leave the reference area blank.
                    sRecord = sRecord & PadRight(Left$(oPayment.Invoices.Item(1).Freetexts.Item(1).Text, 12), 12, " ")
                End If
            End If
        End If

        ' 44 - 80		37		A	Blank
        sRecord = PadRight(sRecord, 80, " ")

        WriteGiroDirekt_PI00 = sRecord

    End Function
    ''' <summary>
    ''' Builds the line that follows every PI00. It holds REF_Bank1 at 5-22 and nine blanks at
    ''' 23-31, so REF_Own starts at position 32.
    ''' </summary>
    Public Function WriteGiroDirekt_BA00(ByVal oPayment As Payment) As String
        ' Some Bankinfo about creditor

        Dim sTmp As String

        ' REF_Own is written whole, including any "&?" part that the caller uses for matching.
        sTmp = "BA00"

        '   6 - 23          18          A   BIC, valgfri
        sTmp = sTmp & PadRight(oPayment.REF_Bank1, 18, " ")

        ' 	24 - 32	    9		        A	            Blank
        sTmp = sTmp & Space(9)

        '   33 - 80	        47	            A	        Kvitteringstext
        sTmp = sTmp & PadRight(oPayment.REF_Own, 35, " ")

        ' 33 - 80	        48	        A	            Blank
        sTmp = PadRight(sTmp, 80, " ")

        WriteGiroDirekt_BA00 = sTmp

    End Function
    ''' <summary>
    ''' Builds the receiver name line. Four characters of ID plus 18 blanks put the name at
    ''' positions 23-57.
    ''' </summary>
    Public Function WriteGiroDirekt_BE01(ByVal oPayment As Payment) As String
        ' Name of creditor

        Dim sTmp As String

        ' 1 - 4           4               A   test "BE01"
        sTmp = "BE01"

        ' 5 - 22          18          Blanc
        sTmp = sTmp & Space(18)

        '   23 - 57	        35	            A	   Mottakers navn
        sTmp = sTmp & PadRight(oPayment.E_Name, 35, " ")

        ' 33 - 80	        48	        A	            Blank
        sTmp = PadRight(sTmp, 80, " ")

        WriteGiroDirekt_BE01 = sTmp

    End Function
    ''' <summary>
    ''' Builds the postal line: zip at 5-13, city at 14-38, and blanks to 80. The caller writes it
    ''' only for code 02.
    ''' </summary>
    Public Function WriteGiroDirekt_BE02(ByVal oPayment As Payment) As String
        ' Zipcode/cit of creditor

        Dim sTmp As String

        ' 1 - 4           4               A   test "BE02"
        sTmp = "BE02"

        ' 5 - 13          9               A   postnr
        sTmp = sTmp & PadRight(oPayment.E_Zip, 9, " ")

        ' Poststed
        sTmp = sTmp & PadRight(oPayment.E_City, 25, " ")

        ' 33 - 80	        48	        A	            Blank
        sTmp = PadRight(sTmp, 80, " ")

        WriteGiroDirekt_BE02 = sTmp

    End Function
    ''' <summary>
    ''' Builds the address line: two 35-character fields at 5-39 and 40-74, with blanks at 75-80.
    ''' The caller writes it only for code 02.
    ''' </summary>
    Public Function WriteGiroDirekt_BE03(ByVal oPayment As Payment) As String
        ' Addresse 2nd and 3rd of creditor

        Dim sTmp As String

        ' 1 - 4           4               A   test "BE03"
        sTmp = "BE03"

        ' 5 - 39          35              A   adresse 1
        sTmp = sTmp & PadRight(oPayment.E_Adr1, 35, " ")

        ' Adresse 2
        sTmp = sTmp & PadRight(oPayment.E_Adr2, 35, " ")

        ' 33 - 80	        48	        A	            Blank
        sTmp = PadRight(sTmp, 80, " ")

        WriteGiroDirekt_BE03 = sTmp

    End Function
    Public Function WriteGiroDirekt_BM99(ByVal oPayment As Payment, ByVal sTxt1 As String, ByVal sTxt2 As String) As String
        ' Extra payment info

        Dim sTmp As String

        ' 1 - 4           4               A   test "BM99"
        sTmp = "BM99"

        ' This test checks only the account type and PayCode, not the code PI00 chose, so it
        ' applies even when PI00 gave "08". Example: sTxt1 "ABCDEFGHIJKLMNOP" becomes
        ' "ABCDEFGHIJKL" padded to 35, and sTxt2 is replaced by 35 blanks.
        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount And oPayment.PayCode = "150" Then
            sTmp = sTmp & PadRight(Left$(sTxt1, 12), 35, " ")
            sTmp = sTmp & Space(35)
        Else
            ' Both text fields are padded to 35 characters. The caller already cuts them to at
            ' most 35 (or 25 for the first line of code 05).
            sTmp = sTmp & PadRight(sTxt1, 35, " ")
            sTmp = sTmp & PadRight(sTxt2, 35, " ")
        End If
        ' 33 - 80	        48	        A	            Blank
        sTmp = PadRight(sTmp, 80, " ")


        WriteGiroDirekt_BM99 = sTmp

    End Function
    ''' <summary>
    ''' The field widths add up to exactly 80: 4 + 25 + 7 + 15 + 8 + 6 + 8 + 6 + 1. The count and
    ''' sum come from the module totals, not from the BabelFile passed in.
    ''' </summary>
    Public Function WriteGiroDirekt_MT00(ByVal oBabelFile As BabelFile, ByVal sAdditionalID As String, ByVal sVB_CompanyNo As String) As String
        Dim sTmp As String

        ' Position 1-4
        ' ------------
        sTmp = "MT00"

        ' Position 5-29
        ' -------------
        sTmp = sTmp & Space(25)

        ' Position 30-36, 7 pos
        sTmp = sTmp & PadLeft(Str(nFileNoRecords), 7, "0")
        ' Position 37-51, 15 pos
        sTmp = sTmp & PadLeft(Str(nFileSumAmount), 15, "0")

        ' Position 52-59 Transmisjonsnummer, 8pos
        If sAdditionalID <> "" Then
            ' The transmission ID is right-aligned with spaces in 8 characters. Without one, the
            ' field is eight blanks.
            sTmp = sTmp & PadLeft(sAdditionalID, 8, " ")
        Else
            sTmp = sTmp & Space(8)
        End If

        ' Position 60-65 Date, 6 pos
        sTmp = sTmp & Space(6)

        ' Position 66-73 Time, 8 pos
        sTmp = sTmp & Space(8)

        ' Position 74-79 Kvitteringsdatum, 6 pos
        sTmp = sTmp & Space(6)

        'Position 80 Filler, 1 pos
        sTmp = sTmp & Space(1)

        WriteGiroDirekt_MT00 = sTmp

    End Function

End Module
