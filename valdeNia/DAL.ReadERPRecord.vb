' Reads the current ERP query one row per call into the shared sBBRET_* fields. It keeps one row
' of look-ahead in the matching sTemp_* fields, so it can tell when the row it hands back is the
' last one. Rows come from readerWCF or readerERP, chosen by eProviderType. Each column is located
' through aReturnValues(constBBRET_..., iYIndex) and fetched as text by GetWCFReaderItemAsString
' or GetReaderItemAsString. The state carried between calls (bFirstRecordRead,
' lNumberOfRecordsRead, bLastRecordRead and the sTemp_* buffer) lives in class fields, so for a
' fresh query the flags must be False and the counter zero, and the caller keeps calling until
' False comes back.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports valdeNia.BabelFiles
Imports valdeNia.DAL

Partial Public Class DAL

#Region " Filewrite functions "

    ''' <summary>
    ''' Returns True when a row has been placed in sBBRET_* and False when none is left. Trace for
    ''' rows A, B, C: call 1 puts A in sBBRET_* and B in sTemp_* (count 2); call 2 moves B up and
    ''' reads C (count 3); call 3 moves C up, Read finds nothing so bLastRecordRead is set, yet it
    ''' still returns True; call 4 returns False at the early exit. With no rows the first call
    ''' returns False; with one row it returns True once, then False.
    ''' </summary>
    Public Function Reader_ReadERPRecord() As Boolean
        ' Holds a column's text before numeric or date conversion; it is reused for every
        ' converted field in turn.
        Dim sReturnValue As String
        ' Becomes True when this call leaves a row in sBBRET_*, either by promoting the look-ahead
        ' or by reading the first row, and is what the function returns.
        Dim bSetRecordRead As Boolean = False
        ' Becomes True only when a further row was read into the sTemp_* look-ahead; if it stays
        ' False the reader had no more rows this call.
        Dim bGetNewRead As Boolean = False

        Try
            ' With bDebug set, every MsgBox in this routine blocks until the user closes it, so a
            ' run pauses at each step.
            If bDebug Then MsgBox("QWQW - I rutinen Reader_ReadERPRecord.")
            ' Returns False when neither reader exists; otherwise the branch below picks exactly
            ' one reader by eProviderType and reads only from that one.
            If readerERP Is Nothing And readerWCF Is Nothing Then
                Reader_ReadERPRecord = False
                Exit Function
            End If
            If bDebug Then MsgBox("QWQW - readerERP/WCF er noe")

            ' New code 29.11.2018
            If bLastRecordRead = True Then
                ' The look-ahead came up empty on an earlier call, so the row in sBBRET_* has
                ' already been returned and nothing remains.
                If bDebug Then MsgBox("QWQW - LastrecordRead er sann")
                Reader_ReadERPRecord = False
                Exit Function
            End If

            ' After the first call, the row waiting in sTemp_* becomes the current row before the
            ' reader is advanced, because the reads below overwrite sTemp_*. On the very first
            ' call the counter is zero and this step is skipped.
            If lNumberOfRecordsRead > 0 Then
                If bDebug Then MsgBox("QWQW - lnumberofrecordsread > 0, skal fylle inn variabler")

                ' Each sTemp_* field maps to the sBBRET_* field with the same suffix. A field
                ' added to the record must be added here and in all four read blocks below, or it
                ' would carry a value from another row.
                sBBRET_CustomerNo = sTemp_CustomerNo
                sBBRET_ClientNo = sTemp_ClientNo
                sBBRET_InvoiceNo = sTemp_InvoiceNo
                nBBRET_Amount = nTemp_Amount
                sBBRET_Currency = sTemp_Currency
                sBBRET_MatchID = sTemp_MatchID
                sBBRET_MyField = sTemp_MyField
                sBBRET_MyField2 = sTemp_MyField2
                sBBRET_MyField3 = sTemp_MyField3
                sBBRET_Dim1 = sTemp_Dim1
                sBBRET_Dim2 = sTemp_Dim2
                sBBRET_Dim3 = sTemp_Dim3
                sBBRET_Dim4 = sTemp_Dim4

                '09.12.2016 - Added
                sBBRET_Dim5 = sTemp_Dim5
                sBBRET_Dim6 = sTemp_Dim6
                sBBRET_Dim7 = sTemp_Dim7
                sBBRET_Dim8 = sTemp_Dim8
                sBBRET_Dim9 = sTemp_Dim9
                sBBRET_Dim10 = sTemp_Dim10


                sBBRET_Name = sTemp_Name
                sBBRET_Address = sTemp_Address
                sBBRET_Address2 = sTemp_Address2
                sBBRET_ZIP = sTemp_ZIP
                sBBRET_Freetext = sTemp_Freetext
                nBBRET_DiscountAmount = nTemp_DiscountAmount
                sBBRET_DiscountDate = sTemp_DiscountDate
                sBBRET_AKontoID = sTemp_AKontoID
                sBBRET_GLID = sTemp_GLID
                sBBRET_VATCode = sTemp_VATCode
                sBBRET_String1 = sTemp_String1
                sBBRET_String2 = sTemp_String2
                sBBRET_String3 = sTemp_String3
                nBBRET_Double1 = nTemp_Double1
                nBBRET_Double2 = nTemp_Double2
                dBBRET_Date1 = dTemp_Date1
                If bDebug Then MsgBox("QWQW - variabler fyllt inn")
                ' A row is now current, so the call returns True even if the reader yields nothing
                ' further below.
                bSetRecordRead = True
            End If

            ' Both branches run the same steps and differ only in the reader and the getter. Three
            ' of the four date reads rely on Option Strict Off to convert the text implicitly; the
            ' ERP look-ahead uses CDate.
            If eProviderType = ProviderType.WCF Then
                ' The loop handles at most two rows per call. On the first call it reads the first
                ' row and then the look-ahead row; on later calls it reads only the look-ahead
                ' row, leaving at Exit While.
                While readerWCF.Read
                    If bDebug Then MsgBox("QWQW - Leser ny post")

                    ' 08.09.2020
                    ' Reinitiate the query array, normally done in Initreader.
                    ' Must happen once, and only once
                    If iYIndex > -1 Then
                        ' A -1 in row 0 of the current query's column marks an array that
                        ' PopulateQueryArray has not filled, so it runs before any column lookup
                        ' uses the array. The test is repeated for every row read, so it runs
                        ' again on any row where that cell still holds -1.
                        If aReturnValues(0, iYIndex) = -1 Then
                            If bDebug Then MsgBox("QWQW - Skal initiere denne spørringen")
                            PopulateQueryArray()
                            If bDebug Then MsgBox("QWQW - Ferdig med initiering")
                        End If
                    End If
                    ' 08.09.2020
                    If bFirstRecordRead = False Then
                        ' The first row of the query goes straight into sBBRET_*, because no
                        ' earlier look-ahead exists to promote.
                        If bDebug Then
                            MsgBox("QWQW - Leser første record")
                            MsgBox("QWQW - iYIndex = " & iYIndex.ToString)
                            MsgBox("QWQW - aReturnValues(0, iYIndex) = " & aReturnValues(0, iYIndex).ToString)
                            MsgBox("QWQW - constBBRET_CustomerNo = " & constBBRET_CustomerNo.ToString)
                        End If
                        ' aReturnValues(constBBRET_CustomerNo, iYIndex) gives the column reference
                        ' for this field in query iYIndex; the getter returns that column's value
                        ' as text.
                        sBBRET_CustomerNo = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_CustomerNo, iYIndex))
                        If bDebug Then MsgBox("QWQW - Lest kundenummer")
                        sBBRET_ClientNo = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_ClientNo, iYIndex))
                        If bDebug Then MsgBox("QWQW - Lest klientnummer")
                        sBBRET_InvoiceNo = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_InvoiceNo, iYIndex))
                        If bDebug Then MsgBox("QWQW - Leser fakturanummer")
                        sReturnValue = ""
                        ' An empty value counts as 0. Otherwise CDbl parses the text with the
                        ' current culture, so "1234,50" becomes 1234.5 under a comma-decimal
                        ' culture. Text that does not parse throws and ends in the Catch.
                        sReturnValue = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Amount, iYIndex))
                        If sReturnValue = "" Then
                            nBBRET_Amount = 0
                        Else
                            nBBRET_Amount = CDbl(sReturnValue)
                        End If
                        If bDebug Then MsgBox("QWQW - Lest beløp")
                        sBBRET_Currency = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Currency, iYIndex))
                        sBBRET_MatchID = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_MatchID, iYIndex))
                        sBBRET_MyField = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_MyField, iYIndex))
                        sBBRET_MyField2 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_MyField2, iYIndex))
                        sBBRET_MyField3 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_MyField3, iYIndex))
                        sBBRET_Dim1 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim1, iYIndex))
                        sBBRET_Dim2 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim2, iYIndex))
                        sBBRET_Dim3 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim3, iYIndex))
                        sBBRET_Dim4 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim4, iYIndex))

                        '09.12.2016 - Added 
                        sBBRET_Dim5 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim5, iYIndex))
                        sBBRET_Dim6 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim6, iYIndex))
                        sBBRET_Dim7 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim7, iYIndex))
                        sBBRET_Dim8 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim8, iYIndex))
                        sBBRET_Dim9 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim9, iYIndex))
                        sBBRET_Dim10 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim10, iYIndex))

                        sBBRET_Name = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Name, iYIndex))
                        sBBRET_Address = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Address, iYIndex))
                        sBBRET_Address2 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Address2, iYIndex))
                        sBBRET_ZIP = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_ZIP, iYIndex))
                        sBBRET_Freetext = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Freetext, iYIndex))
                        sReturnValue = ""
                        sReturnValue = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_DiscountAmount, iYIndex))
                        If sReturnValue = "" Then
                            nBBRET_DiscountAmount = 0
                        Else
                            nBBRET_DiscountAmount = CDbl(sReturnValue)
                        End If
                        sBBRET_DiscountDate = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_DiscountDate, iYIndex))
                        sBBRET_AKontoID = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_AKontoID, iYIndex))
                        sBBRET_GLID = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_GLID, iYIndex))
                        sBBRET_VATCode = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_VATCode, iYIndex))
                        sBBRET_String1 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_String1, iYIndex))
                        sBBRET_String2 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_String2, iYIndex))
                        sBBRET_String3 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_String3, iYIndex))
                        If bDebug Then MsgBox("QWQW - Lest string 3")
                        sReturnValue = ""
                        ' Double1 and Double2 follow the same empty-means-0 rule as the amount.
                        sReturnValue = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Double1, iYIndex))
                        If sReturnValue = "" Then
                            nBBRET_Double1 = 0
                        Else
                            nBBRET_Double1 = CDbl(sReturnValue)
                        End If
                        sReturnValue = ""
                        sReturnValue = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Double2, iYIndex))
                        If sReturnValue = "" Then
                            nBBRET_Double2 = 0
                        Else
                            nBBRET_Double2 = CDbl(sReturnValue)
                        End If
                        sReturnValue = ""
                        sReturnValue = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Date1, iYIndex))
                        ' An empty date becomes the current date and time rather than a blank
                        ' value.
                        If sReturnValue = "" Then
                            dBBRET_Date1 = Now()
                        Else
                            ' With Option Strict Off the string is converted to Date implicitly,
                            ' under the same culture rules as CDate; text that is not a date
                            ' throws.
                            dBBRET_Date1 = sReturnValue
                        End If
                        ' Marks the first row as taken, so every later row goes to the look-ahead
                        ' branch; the raised counter makes the next call promote sTemp_*.
                        bFirstRecordRead = True
                        lNumberOfRecordsRead = lNumberOfRecordsRead + 1
                        If bDebug Then MsgBox("QWQW - Ferdig med å lese første record")
                    Else
                        If bDebug Then MsgBox("QWQW - Leser nok en record")

                        ' Look-ahead row: the same columns and conversions as the first-row block,
                        ' but stored in sTemp_* so the next call can promote it.
                        sTemp_CustomerNo = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_CustomerNo, iYIndex))
                        sTemp_ClientNo = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_ClientNo, iYIndex))
                        sTemp_InvoiceNo = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_InvoiceNo, iYIndex))
                        sReturnValue = ""
                        sReturnValue = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Amount, iYIndex))
                        If sReturnValue = "" Then
                            nTemp_Amount = 0
                        Else
                            nTemp_Amount = CDbl(sReturnValue)
                        End If
                        sTemp_Currency = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Currency, iYIndex))
                        sTemp_MatchID = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_MatchID, iYIndex))
                        sTemp_MyField = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_MyField, iYIndex))
                        sTemp_MyField2 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_MyField2, iYIndex))
                        sTemp_MyField3 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_MyField3, iYIndex))
                        sTemp_Dim1 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim1, iYIndex))
                        sTemp_Dim2 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim2, iYIndex))
                        sTemp_Dim3 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim3, iYIndex))
                        sTemp_Dim4 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim4, iYIndex))

                        '09.12.2016 - Added
                        sTemp_Dim5 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim5, iYIndex))
                        sTemp_Dim6 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim6, iYIndex))
                        sTemp_Dim7 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim7, iYIndex))
                        sTemp_Dim8 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim8, iYIndex))
                        sTemp_Dim9 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim9, iYIndex))
                        sTemp_Dim10 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Dim10, iYIndex))

                        sTemp_Name = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Name, iYIndex))
                        sTemp_Address = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Address, iYIndex))
                        sTemp_Address2 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Address2, iYIndex))
                        sTemp_ZIP = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_ZIP, iYIndex))
                        sTemp_Freetext = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Freetext, iYIndex))
                        sReturnValue = ""
                        sReturnValue = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_DiscountAmount, iYIndex))
                        If sReturnValue = "" Then
                            nTemp_DiscountAmount = 0
                        Else
                            nTemp_DiscountAmount = CDbl(sReturnValue)
                        End If
                        sTemp_DiscountDate = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_DiscountDate, iYIndex))
                        sTemp_AKontoID = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_AKontoID, iYIndex))
                        sTemp_GLID = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_GLID, iYIndex))
                        sTemp_VATCode = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_VATCode, iYIndex))
                        sTemp_String1 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_String1, iYIndex))
                        sTemp_String2 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_String2, iYIndex))
                        sTemp_String3 = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_String3, iYIndex))
                        sReturnValue = ""
                        sReturnValue = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Double1, iYIndex))
                        If sReturnValue = "" Then
                            nTemp_Double1 = 0
                        Else
                            nTemp_Double1 = CDbl(sReturnValue)
                        End If
                        sReturnValue = ""
                        sReturnValue = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Double2, iYIndex))
                        If sReturnValue = "" Then
                            nTemp_Double2 = 0
                        Else
                            nTemp_Double2 = CDbl(sReturnValue)
                        End If
                        sReturnValue = GetWCFReaderItemAsString(readerWCF, aReturnValues(constBBRET_Date1, iYIndex))
                        If sReturnValue = "" Then
                            ' An empty date in the look-ahead also becomes Now(), which is the
                            ' time this row was read, not the later time it is promoted.
                            dTemp_Date1 = Now()
                        Else
                            dTemp_Date1 = sReturnValue
                        End If
                        ' Shows that the reader still had a row, so bLastRecordRead stays False
                        ' for this call.
                        bGetNewRead = True
                        lNumberOfRecordsRead = lNumberOfRecordsRead + 1
                        If bDebug Then MsgBox("QWQW - Ferdig med å lese en ny record")
                        ' Stops after one look-ahead row so the reader stays positioned just past
                        ' the buffered row.
                        Exit While
                    End If
                    ' Reached only after the first-row branch, since the look-ahead branch leaves
                    ' the loop before this line.
                    bSetRecordRead = True
                End While
            Else
                ' The same sequence as the WCF branch, reading through GetReaderItemAsString from
                ' readerERP.
                While readerERP.Read
                    If bDebug Then MsgBox("QWQW - Leser ny post")
                    ' The same query-array setup check as in the WCF branch, repeated for each row
                    ' read.
                    If iYIndex > -1 Then
                        If aReturnValues(0, iYIndex) = -1 Then
                            If bDebug Then MsgBox("QWQW - Skal initiere denne spørringen")
                            PopulateQueryArray()
                            If bDebug Then MsgBox("QWQW - Ferdig med initiering")
                        End If
                    End If

                    ' First ERP row goes directly into sBBRET_*, with the same field order and
                    ' conversions as the WCF first-row block.
                    If bFirstRecordRead = False Then
                        If bDebug Then
                            MsgBox("QWQW - Leser første record")
                            MsgBox("QWQW - iYIndex = " & iYIndex.ToString)
                            MsgBox("QWQW - aReturnValues(0, iYIndex) = " & aReturnValues(0, iYIndex).ToString)
                            MsgBox("QWQW - constBBRET_CustomerNo = " & constBBRET_CustomerNo.ToString)
                        End If
                        sBBRET_CustomerNo = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_CustomerNo, iYIndex))
                        If bDebug Then MsgBox("QWQW - Lest kundenummer")
                        sBBRET_ClientNo = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_ClientNo, iYIndex))
                        If bDebug Then MsgBox("QWQW - Lest klientnummer")
                        sBBRET_InvoiceNo = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_InvoiceNo, iYIndex))
                        If bDebug Then MsgBox("QWQW - Leser fakturanummer")
                        sReturnValue = ""
                        ' Same rule as the WCF amount: empty gives 0, otherwise a
                        ' culture-dependent CDbl that may throw.
                        sReturnValue = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Amount, iYIndex))
                        If sReturnValue = "" Then
                            nBBRET_Amount = 0
                        Else
                            nBBRET_Amount = CDbl(sReturnValue)
                        End If
                        If bDebug Then MsgBox("QWQW - Lest beløp")
                        sBBRET_Currency = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Currency, iYIndex))
                        sBBRET_MatchID = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_MatchID, iYIndex))
                        sBBRET_MyField = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_MyField, iYIndex))
                        sBBRET_MyField2 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_MyField2, iYIndex))
                        sBBRET_MyField3 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_MyField3, iYIndex))
                        sBBRET_Dim1 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim1, iYIndex))
                        sBBRET_Dim2 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim2, iYIndex))
                        sBBRET_Dim3 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim3, iYIndex))
                        sBBRET_Dim4 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim4, iYIndex))

                        '09.12.2016 - Added
                        sBBRET_Dim5 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim5, iYIndex))
                        sBBRET_Dim6 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim6, iYIndex))
                        sBBRET_Dim7 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim7, iYIndex))
                        sBBRET_Dim8 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim8, iYIndex))
                        sBBRET_Dim9 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim9, iYIndex))
                        sBBRET_Dim10 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim10, iYIndex))


                        sBBRET_Name = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Name, iYIndex))
                        sBBRET_Address = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Address, iYIndex))
                        sBBRET_Address2 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Address2, iYIndex))
                        sBBRET_ZIP = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_ZIP, iYIndex))
                        sBBRET_Freetext = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Freetext, iYIndex))
                        sReturnValue = ""
                        sReturnValue = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_DiscountAmount, iYIndex))
                        If sReturnValue = "" Then
                            nBBRET_DiscountAmount = 0
                        Else
                            nBBRET_DiscountAmount = CDbl(sReturnValue)
                        End If
                        sBBRET_DiscountDate = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_DiscountDate, iYIndex))
                        sBBRET_AKontoID = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_AKontoID, iYIndex))
                        sBBRET_GLID = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_GLID, iYIndex))
                        sBBRET_VATCode = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_VATCode, iYIndex))
                        sBBRET_String1 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_String1, iYIndex))
                        sBBRET_String2 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_String2, iYIndex))
                        sBBRET_String3 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_String3, iYIndex))
                        If bDebug Then MsgBox("QWQW - Lest string 3")
                        sReturnValue = ""
                        sReturnValue = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Double1, iYIndex))
                        If sReturnValue = "" Then
                            nBBRET_Double1 = 0
                        Else
                            nBBRET_Double1 = CDbl(sReturnValue)
                        End If
                        sReturnValue = ""
                        sReturnValue = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Double2, iYIndex))
                        If sReturnValue = "" Then
                            nBBRET_Double2 = 0
                        Else
                            nBBRET_Double2 = CDbl(sReturnValue)
                        End If
                        sReturnValue = ""
                        sReturnValue = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Date1, iYIndex))
                        If sReturnValue = "" Then
                            ' An empty date becomes Now(), as in the other branch.
                            dBBRET_Date1 = Now()
                        Else
                            ' The date text is converted to Date implicitly, as in the WCF branch.
                            dBBRET_Date1 = sReturnValue
                        End If
                        ' Marks the first row as taken and counts it, so the next iteration fills
                        ' the look-ahead instead.
                        bFirstRecordRead = True
                        lNumberOfRecordsRead = lNumberOfRecordsRead + 1
                        If bDebug Then MsgBox("QWQW - Ferdig med å lese første record")
                    Else
                        If bDebug Then MsgBox("QWQW - Leser nok en record")

                        ' Look-ahead row for the ERP reader, stored in sTemp_* to be promoted on
                        ' the next call.
                        sTemp_CustomerNo = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_CustomerNo, iYIndex))
                        sTemp_ClientNo = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_ClientNo, iYIndex))
                        sTemp_InvoiceNo = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_InvoiceNo, iYIndex))
                        sReturnValue = ""
                        sReturnValue = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Amount, iYIndex))
                        If sReturnValue = "" Then
                            nTemp_Amount = 0
                        Else
                            nTemp_Amount = CDbl(sReturnValue)
                        End If
                        sTemp_Currency = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Currency, iYIndex))
                        sTemp_MatchID = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_MatchID, iYIndex))
                        sTemp_MyField = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_MyField, iYIndex))
                        sTemp_MyField2 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_MyField2, iYIndex))
                        sTemp_MyField3 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_MyField3, iYIndex))
                        sTemp_Dim1 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim1, iYIndex))
                        sTemp_Dim2 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim2, iYIndex))
                        sTemp_Dim3 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim3, iYIndex))
                        sTemp_Dim4 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim4, iYIndex))

                        '09.12.2016 - Added
                        sTemp_Dim5 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim5, iYIndex))
                        sTemp_Dim6 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim6, iYIndex))
                        sTemp_Dim7 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim7, iYIndex))
                        sTemp_Dim8 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim8, iYIndex))
                        sTemp_Dim9 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim9, iYIndex))
                        sTemp_Dim10 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Dim10, iYIndex))


                        sTemp_Name = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Name, iYIndex))
                        sTemp_Address = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Address, iYIndex))
                        sTemp_Address2 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Address2, iYIndex))
                        sTemp_ZIP = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_ZIP, iYIndex))
                        sTemp_Freetext = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Freetext, iYIndex))
                        sReturnValue = ""
                        sReturnValue = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_DiscountAmount, iYIndex))
                        If sReturnValue = "" Then
                            nTemp_DiscountAmount = 0
                        Else
                            nTemp_DiscountAmount = CDbl(sReturnValue)
                        End If
                        sTemp_DiscountDate = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_DiscountDate, iYIndex))
                        sTemp_AKontoID = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_AKontoID, iYIndex))
                        sTemp_GLID = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_GLID, iYIndex))
                        sTemp_VATCode = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_VATCode, iYIndex))
                        sTemp_String1 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_String1, iYIndex))
                        sTemp_String2 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_String2, iYIndex))
                        sTemp_String3 = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_String3, iYIndex))
                        sReturnValue = ""
                        sReturnValue = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Double1, iYIndex))
                        If sReturnValue = "" Then
                            nTemp_Double1 = 0
                        Else
                            nTemp_Double1 = CDbl(sReturnValue)
                        End If
                        sReturnValue = ""
                        sReturnValue = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Double2, iYIndex))
                        If sReturnValue = "" Then
                            nTemp_Double2 = 0
                        Else
                            nTemp_Double2 = CDbl(sReturnValue)
                        End If
                        sReturnValue = GetReaderItemAsString(readerERP, aReturnValues(constBBRET_Date1, iYIndex))
                        If sReturnValue = "" Then
                            dTemp_Date1 = Now()
                        Else
                            ' Explicit CDate here; it gives the same result as the implicit
                            ' conversion used in the other three date reads.
                            dTemp_Date1 = CDate(sReturnValue)
                        End If
                        ' Shows a look-ahead row exists, which keeps bLastRecordRead False for
                        ' this call.
                        bGetNewRead = True
                        lNumberOfRecordsRead = lNumberOfRecordsRead + 1
                        If bDebug Then MsgBox("QWQW - Ferdig med å lese en ny record")
                        ' Leaves after buffering one row so the next call can promote it without
                        ' reading ahead twice.
                        Exit While
                    End If
                    bSetRecordRead = True
                End While
            End If
            ' No look-ahead row came back this call, either because the query was empty or because
            ' the row just promoted was the last. The next call then returns False at the early
            ' exit.
            If bGetNewRead = False Then
                bLastRecordRead = True
            End If
            ' True whenever sBBRET_* holds a row from this call, including the final row, so the
            ' caller should process the record on every True result.
            Reader_ReadERPRecord = bSetRecordRead

        Catch ex As Exception
            ' Fields assigned before the failure keep their new values, and the reader has already
            ' advanced, but the counter and flags are not updated for the failing row.
            If bDebug Then MsgBox("QWQW - Feil i Reader_ReadERPRecord: " & ex.Message)

            ' Rethrows as error 11104 with this routine as the source. The message quotes
            ' sTemp_InvoiceNo and nTemp_Amount, which describe the look-ahead buffer. A failure
            ' while filling sBBRET_* therefore reports values left from an earlier look-ahead, not
            ' from the failing row.
            Err.Raise(11104, "DAL.Reader_ReadERPRecord", "Errormessage:" & ex.Message & vbCrLf & _
            "sTemp_InvoiceNo: " & sTemp_InvoiceNo & " nTemp_Amount: " & nTemp_Amount.ToString)
        End Try
    End Function
#End Region


End Class
