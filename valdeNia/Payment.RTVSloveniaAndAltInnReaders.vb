' Reads two import layouts into the current Payment, each function consuming records from oFile
' through the shared sImportLineBuffer until a total record closes the payment. ReadRTVFile2
' handles fixed-column lines whose record type sits in columns 18-23, while ReadRTVFileAltInn
' handles semicolon-separated lines whose type is the first character. Both start from the record
' the caller has already placed in sImportLineBuffer. For each detail line they add one Invoice
' with freetext and MATCH_Final set, then run AddInvoiceAmountOnPayment and
' AddTransferedAmountOnInvoice before checking file totals. Each returns the line left in the
' buffer and raises an error when counts, totals or amount characters do not fit.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Xml.Serialization

Partial Public Class Payment

#Region " Declarations "

    'New 03.12.2014

#End Region
#Region " Read import files "

    ''' <summary>
    ''' Loops over header, detail and total records of one enterprise; bNewPayment decides whether a
    ''' new line is read at the bottom of the loop, and the exit branches leave the closing line in
    ''' the buffer as the return value.
    ''' </summary>
    Private Function ReadRTVFile2() As String

        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bLastOK As Boolean = False
        Dim bNewPayment As Boolean
        Dim lPayment As Short
        Dim sTmp As String
        Dim bOK As Boolean
        Dim bFirstPayment As Boolean
        Dim sKID As String
        Dim sPaymentCode As String
        Dim nPaymentAmount As Double
        Dim sEnterprise As String

        'Place Posts for the same payment into one payment
        While True

            ' Columns 18-23 hold the record type; detail lines have none of the listed types and
            ' fall to Case Else.
            Select Case Mid$(sImportLineBuffer, 18, 6)

                Case "0000  ", "000008", "000009", "000010", "000011"

                    '0000  000412120100460012015031000215369358522 32082800506                               000000000000
                    If Mid$(sImportLineBuffer, 18, 6) = "0000  " Then
                        ' Header 0000 holds the date as ddmmyy in columns 6-11, so it is rebuilt
                        ' as yyyymmdd: 311015 in columns 6-11 becomes 20151031.
                        dDate_Payment = StringToDate("20" & Mid$(sImportLineBuffer, 10, 2) & Mid$(sImportLineBuffer, 8, 2) & Mid$(sImportLineBuffer, 6, 2))
                        dDATE_Value = dDate_Payment
                        ' Columns 14-17 identify the enterprise; the value is kept for error texts
                        ' and becomes the payment's sE_Account.
                        sEnterprise = Mid$(sImportLineBuffer, 14, 4)
                        sE_Account = sEnterprise

                        bNewPayment = True
                    Else
                        ' The other header types already hold yymmdd in columns 22-27, so
                        ' those are read in order.
                        ' Their types 000008-000011 are record 0000 followed by this date's year, 08-11.
                        dDate_Payment = StringToDate("20" & Mid$(sImportLineBuffer, 22, 2) & Mid$(sImportLineBuffer, 24, 2) & Mid$(sImportLineBuffer, 26, 2))
                        dDATE_Value = dDate_Payment
                        sEnterprise = Mid$(sImportLineBuffer, 14, 4)
                        sE_Account = sEnterprise

                        bNewPayment = True
                    End If

                Case "0002  ", "0008  " 'Total for kommunen - 0008 31.10.2014

                    ' Columns 1-5 of the total record hold a count that must be one more than the
                    ' invoices read: 00051 passes only with 50 invoices.
                    If Val(Left$(sImportLineBuffer, 5)) - 1 <> Invoices.Count Then
                        Err.Raise(27004, "ReadRTVFile2", "Avvik i antall poster i fil for kommune: " & sEnterprise & vbCrLf & "Antall lest inn:          " & Trim$(Str(Invoices.Count)) & vbCrLf & "Antall spesifisert i fil: " & RemoveLeadingCharacters(Left$(sImportLineBuffer, 5), "0") & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                    End If

                    ' Both sums run before the amount check below, which compares against
                    ' nMON_InvoiceAmount.
                    bOK = AddInvoiceAmountOnPayment()
                    bOK = AddTransferedAmountOnInvoice()

                    ' Columns 41-51 hold the enterprise total in the same digit-only form as the
                    ' detail amounts; any difference stops the import with error 27004.
                    If Val(Mid$(sImportLineBuffer, 41, 11)) <> nMON_InvoiceAmount Then
                        Err.Raise(27004, "ReadRTVFile2", "Avvik i antall poster i fil for kommune: " & sEnterprise & vbCrLf & "Antall lest inn:          " & Trim$(Str(Invoices.Count)) & vbCrLf & "Antall spesifisert i fil: " & RemoveLeadingCharacters(Left$(sImportLineBuffer, 5), "0") & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                    End If

                    ' The total line stays in sImportLineBuffer and becomes the return value.
                    Exit While

                Case "0003  " 'Not yet found - will be

                    ' A 0003 record met through the normal read path is rejected; only the
                    ' rewritten NAV line carries that type out of this function.
                    Err.Raise(27004, "ReadRTVFile2", "Uventet record i fil." & vbCrLf & "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & "Pelnovik avbrytes!")

                Case Else
                    ' A line with NAV at column 72 or 73 closes the payment instead of adding an
                    ' invoice.
                    If Mid$(sImportLineBuffer, 73, 3) = "NAV" Or Mid$(sImportLineBuffer, 72, 3) = "NAV" Then
                        'OK once in a while
                        'Last line looks like this
                        'Error Strange "NAV"-Record
                        'D0005BT0037 0009699000201517734C0003  NAV      ABCBEFGHIJKLMNOPQRSTUVWXYIJK  000000000000000
                        bNewPayment = False
                        ' The line is recast as a type 0003 record with 99999 in columns 1-5,
                        ' keeping columns 6-17 and everything from column 24 onward, and this
                        ' rewritten line is what the function returns.
                        sImportLineBuffer = "99999" & Mid$(sImportLineBuffer, 6, 12) & "0003  " & Mid$(sImportLineBuffer, 24)
                        bOK = AddInvoiceAmountOnPayment()
                        bOK = AddTransferedAmountOnInvoice()
                        Exit While
                    Else
                        oInvoice = oInvoices.Add()
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.StatusCode = sStatusCode

                        '05005  237250 010703 49.87 0000000 23410700003                 23410600028                                          0000000000  00000000 0                    00087365791809194987                  008400000101000000000000251        00000
                        sTmp = Mid$(sImportLineBuffer, 41, 11)
                        ' Only digits are accepted, so a sign or decimal point in columns 41-51
                        ' aborts with error 27002; 00000012345 is read by Val as 12345.
                        If Not vbIsNumeric(sTmp, "0123456789") Then
                            Err.Raise(27002, "ReadRTVFile", "Beløpsfeltet inneholder ugyldige tegn." & vbCrLf & "Kommunenavn:      " & sEnterprise & vbCrLf & "Personnummer:     " & Mid(sImportLineBuffer, 30, 11) & vbCrLf & "Beløp:            " & sTmp & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                            bLastOK = True
                        Else
                            'Amount is in NOK
                            oInvoice.MON_InvoiceAmount = Val(sTmp)
                            oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                        End If
                        ' Columns 30-40 serve as both the unique id and the customer number; the
                        ' error text above labels them a person number.
                        oInvoice.Unique_Id = Mid$(sImportLineBuffer, 30, 11)
                        oInvoice.CustomerNo = Mid$(sImportLineBuffer, 30, 11)
                        oInvoice.MyField = "00"
                        'Added 23.09.2011
                        'Insert PersonNo in freetext
                        oFreetext = oInvoice.Freetexts.Add()
                        ' The freetext pairs the id with the raw amount field, for example
                        ' 12345678901:00000012345.
                        oFreetext.Text = oInvoice.Unique_Id & ":" & sTmp
                        'Set final in Match to avoid automatching of groups in PelnoVik
                        oInvoice.MATCH_Final = True

                        bNewPayment = True
                    End If

            End Select

            ' The loop stops here only when the stream is exhausted and the buffer is empty, so a
            ' final line read at end of stream is still processed on the next pass.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit While
                End If
            End If

            ' Every branch that keeps looping sets bNewPayment, so each processed line is replaced
            ' by the next record.
            If bNewPayment Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

        End While

        ReadRTVFile2 = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads semicolon-separated E lines as invoices until a D line gives the total; the payment
    ''' date and the account and name come from oCargo rather than the file.
    ''' </summary>
    Private Function ReadRTVFileAltInn() As String

        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bLastOK As Boolean
        Dim bNewPayment As Boolean = False
        Dim lInvoiceCounter As Integer
        Dim sTmp As String
        Dim bOK As Boolean
        Dim nInvoiceAmount As Double
        Dim sRejectCodeText As String
        Dim sREF_Own As String
        Dim sEnterprise As String

        'Place Posts for the same payment into one payment
        While True

            ' The first character selects E for an invoice line and D for the enterprise total.
            Select Case Mid$(sImportLineBuffer, 1, 1)
                Case "E"

                    ' Fields 2, 3, 4 and 6 overwrite payment-level values on every E line, so the
                    ' values of the last E line remain.
                    sREF_Bank1 = xDelim(sImportLineBuffer, ";", 2, "", "", "")
                    sI_Adr1 = Trim$(xDelim(sImportLineBuffer, ";", 3, "", "", ""))
                    sI_Name = Trim$(xDelim(sImportLineBuffer, ";", 4, "", "", ""))
                    sI_Adr3 = Trim$(xDelim(sImportLineBuffer, ";", 6, "", "", ""))

                    dDate_Payment = StringToDate(oCargo.DATE_Payment)
                    dDATE_Value = dDate_Payment
                    sI_Account = oCargo.E_Account

                    sE_Name = oCargo.E_Name

                    oInvoice = oInvoices.Add()
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.StatusCode = sStatusCode

                    sTmp = Trim$(xDelim(sImportLineBuffer, ";", 11, "", "", ""))
                    ' Digits and minus are allowed because a negative amount is written with a
                    ' trailing minus.
                    If Not vbIsNumeric(sTmp, "0123456789-") Then
                        Err.Raise(27002, "ReadRTVFile", "Beløpsfeltet inneholder ugyldige tegn." & vbCrLf & "Kommunenavn:      " & sEnterprise & vbCrLf & "Personnummer:     " & xDelim(sImportLineBuffer, ";", 7, "", "", "") & vbCrLf & "Beløp:            " & sTmp & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                        bNewPayment = True
                    Else
                        'Amount ends with - - Changed 21.12.2016
                        If Right(sTmp, 1) = "-" Then
                            ' The trailing minus is stripped and the value negated: 1250- becomes
                            ' -1250.
                            sTmp = Left(sTmp, Len(sTmp) - 1)
                            oInvoice.MON_InvoiceAmount = Val(sTmp) * -1
                        Else
                            oInvoice.MON_InvoiceAmount = Val(sTmp)
                        End If
                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    End If
                    ' Field 5 fills both the unique id and the customer number; field 7 becomes
                    ' REF_Bank and field 8 REF_Own.
                    oInvoice.Unique_Id = xDelim(sImportLineBuffer, ";", 5, "", "", "")
                    oInvoice.CustomerNo = xDelim(sImportLineBuffer, ";", 5, "", "", "")
                    oInvoice.REF_Bank = xDelim(sImportLineBuffer, ";", 7, "", "", "")
                    oInvoice.MyField = "00"
                    oInvoice.REF_Own = xDelim(sImportLineBuffer, ";", 8, "", "", "")
                    sREF_Own = ""
                    sREF_Own = oInvoice.REF_Own
                    ' The amount text is passed to PadLeft with width 40 minus the length of
                    ' REF_Own, so for a 10-character REF_Own the width is 30.
                    sREF_Own = sREF_Own & PadLeft(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ","), 40 - Len(oInvoice.REF_Own), " ")
                    'Added 23.09.2011
                    oFreetext = oInvoice.Freetexts.Add()
                    oFreetext.Text = sREF_Own

                    'Insert own_ref and PersonNo in freetext
                    oFreetext = oInvoice.Freetexts.Add()
                    ' The second freetext is a leading space, REF_Bank, a dash and the id, cut to
                    ' 40 characters.
                    oFreetext.Text = Left$(" " & oInvoice.REF_Bank & " - " & oInvoice.Unique_Id, 40)

                    'Set final in Match to avoid automatching of groups in PelnoVik
                    oInvoice.MATCH_Final = True

                    ' bLastOK is set only here, so only E lines cause the next record to be read.
                    bLastOK = True

                Case "D"
                    ' 1/ Check the Totalamount for the company
                    bOK = AddInvoiceAmountOnPayment()
                    bOK = AddTransferedAmountOnInvoice()

                    sTmp = xDelim(sImportLineBuffer, ";", 2, "", "", "")
                    ' Only digits are accepted in the total, so a negative total aborts with error
                    ' 27002 even though negative invoice amounts pass.
                    If Not vbIsNumeric(sTmp, "0123456789") Then
                        Err.Raise(27002, "ReadRTVFileAltInn", "Totalbeløp kommune inneholder ugyldige tegn." & vbCrLf & "Beløp:            " & sTmp & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                    Else
                        nInvoiceAmount = Val(sTmp)

                        If nInvoiceAmount <> nMON_InvoiceAmount Then
                            Err.Raise(27003, "ReadRTVFileAltInn", "Totalbeløp kommune angitt i fil," & vbCrLf & " avviker fra sum av alle poster importert." & vbCrLf & "Totalbeløp i fil:     " & Trim$(Str(nInvoiceAmount)) & vbCrLf & "Totalbeløp importert: " & Trim$(Str(nMON_InvoiceAmount)) & vbCrLf & vbCrLf & "Pelnovik avbrytes!")
                        Else
                            ' OK
                        End If
                    End If

                    ' The D line is left in the buffer and returned to the caller.
                    Exit While

                Case Else
                    ' A line starting with neither E nor D stops the import.
                    Err.Raise(27004, "ReadRTVFile2", "Uventet record i fil." & vbCrLf & "Linje lest:     " & sImportLineBuffer & vbCrLf & vbCrLf & "Pelnovik avbrytes!")

            End Select

            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit While
                End If
            End If

            If bLastOK Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

        End While

        ReadRTVFileAltInn = sImportLineBuffer

    End Function

#End Region

End Class
