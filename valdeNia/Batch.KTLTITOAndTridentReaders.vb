' Reads three fixed-width import formats (KTL, TITO and Trident salary) into this batch. Each
' reader starts from the line already held in the shared sImportLineBuffer and branches on the
' record-type prefix. Header and summary records fill batch fields here. Payment lines are handed
' to a new payment's Import, which consumes lines from oFile and returns the first line it did not
' use. Once the loop ends, the batch totals are rebuilt from the payments, and the leftover line
' is returned so the caller can start the next batch with it.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports System.Runtime.InteropServices.Marshal
Partial Public Class Batch

  Private Function ReadKTL() As String
    Dim bFileEndReached As Boolean
    Dim sI_Account As String
    ' Once a sum record or a payment has been read, a further "0" header ends this batch and stays
    ' in the buffer for the next one.
    Dim bPaymentsRead As Boolean = False

    Do While True

      Dim bNewBatch As Boolean

      bNewBatch = False

      Select Case Left$(sImportLineBuffer, 1)

        Case "0"

          If bPaymentsRead Then
            Exit Do
          End If
          ' Positions 2-7 are read as YYMMDD with "20" prefixed, so "0240315" gives 15 March 2024.
          dDATE_Production = DateSerial("20" & Mid$(sImportLineBuffer, 2, 2), Mid$(sImportLineBuffer, 4, 2), Mid$(sImportLineBuffer, 6, 2))
          sI_EnterpriseNo = Mid$(sImportLineBuffer, 14, 9)

          sFormatType = "KTL"
          bNewBatch = True
          ' Here the flag means a payment import follows, not that the file has ended.
          bFileEndReached = True

        ' The line is not read ahead here, so Import receives this "3" or "5" line itself.
        Case "3", "5"

          bNewBatch = False
          bFileEndReached = True

        Case "9"
          'SUMHEADER

          nNo_Of_Records = Val(Mid$(sImportLineBuffer, 2, 6)) ' Antall enkeltposter i filen
          ' The sum record holds two count/amount pairs (positions 2-7 with 8-18, and 19-24 with
          ' 25-35), which are added together. Leading zeros are stripped before Val, so
          ' "00000012345" becomes 12345.
          nMON_InvoiceAmount = Val(RemoveLeadingCharacters(Mid$(sImportLineBuffer, 8, 11), "0"))
          nNo_Of_Records = nNo_Of_Records + Val(Mid$(sImportLineBuffer, 19, 6)) ' Antall enkeltposter i filen
          nMON_InvoiceAmount = nMON_InvoiceAmount + Val(RemoveLeadingCharacters(Mid$(sImportLineBuffer, 25, 11), "0"))
          nMON_TransferredAmount = nMON_InvoiceAmount
          bAmountSetInvoice = True
          bAmountSetTransferred = True
          bNewBatch = True
          bFileEndReached = False
          bPaymentsRead = True
          ' The loop ends without reading ahead, so the "9" line is what this function returns.
          Exit Do

        Case Else

          ' A line with more than five non-space characters is reported as an import error. A
          ' shorter line is treated as trailing filler: the rest of the file is read and dropped,
          ' and the loop ends.
          If Len(Replace(sImportLineBuffer, " ", "")) > 5 Then
            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)
          Else
            sImportLineBuffer = sImportLineBuffer
            Do While Not oFile.AtEndOfStream
              sImportLineBuffer = ReadRecords.ReadKTLRecord(oFile)
            Loop
            Exit Do
          End If

      End Select

      ' Only header lines handled in this function are read past here. Payment lines stay in the
      ' buffer for Import.
      If oFile.AtEndOfStream Then
        Exit Do
      Else
        If bNewBatch Then
          sImportLineBuffer = ReadRecords.ReadKTLRecord(oFile)
        End If
      End If

      If bFileEndReached Then
        With oPayments.Add("")
          .objFile = oFile
          .VB_Profile = oProfile
          .I_Account = sI_Account
          .I_Name = sI_EnterpriseNo
          .ImportFormat = iImportFormat
          .StatusCode = sStatusCode
          ' Import returns the first line it did not consume, and the next pass dispatches on that
          ' line.
          sImportLineBuffer = .Import(sImportLineBuffer)
        End With
        bPaymentsRead = True
      End If
    Loop
    ' Both balance dates come from the first payment's payment date. With no payments they keep
    ' their earlier values.
    If oPayments.Count > 0 Then
      dDATE_BalanceIN = StringToDate(oPayments.Item(1).DATE_Payment)
      dDATE_BalanceOUT = StringToDate(oPayments.Item(1).DATE_Payment)
    End If

    sREF_Bank = "NOREF"

    ' 20.10.2020
    ' Fix to ensure correct invoice-amounts on batch
    ' Even if file is not matched (or partly matched), make sure we read invoice-total
    AddInvoiceAmountOnBatch()
    AddTransferredAmountOnBatch()

    ' This is the first line not used by this batch, which the caller passes on.
    ReadKTL = sImportLineBuffer

  End Function

  Private Function ReadTITO() As String

    Dim sLastKnownAccount As String
    sLastKnownAccount = ""

    Dim bNewBatch As Boolean
    Dim bAddPayment As Boolean
    Dim bFileEndReached As Boolean

    Dim bIsTempData As Boolean = False

    ' The flag is set once account data has been taken into this batch, so a second T00 header
    ' ends the batch.
    bFileEndReached = False

    Do While True

      bNewBatch = False

      Select Case Left$(sImportLineBuffer, 3)

        Case "T00"

          If bFileEndReached Then
            Exit Do
          End If

          ' T00 layout: account 10-23, then balance-in and balance-out dates at 27-32 and 33-38
          ' (YYMMDD with "20" prefixed), and the production date at 39-44.
          sLastKnownAccount = Mid$(sImportLineBuffer, 10, 14)
          oCargo.I_Account = sLastKnownAccount
          oCargo.Temp = Index.ToString
          dDATE_BalanceIN = StringToDate("20" & Mid$(sImportLineBuffer, 27, 6))
          dDATE_BalanceOUT = StringToDate("20" & Mid$(sImportLineBuffer, 33, 6))
          dDATE_Production = DateSerial("20" & Mid$(sImportLineBuffer, 39, 2), CInt(Mid$(sImportLineBuffer, 41, 2)), CInt(Mid$(sImportLineBuffer, 43, 2)))

          sI_EnterpriseNo = Mid$(sImportLineBuffer, 49, 17).Trim

          ' The 18-digit amount at 73 is signed by position 72, so "-" with "000000000000012345"
          ' gives -12345.
          nMON_BalanceIN = CDbl(Mid$(sImportLineBuffer, 73, 18))
          If Mid$(sImportLineBuffer, 72, 1) = "-" Then
            nMON_BalanceIN = nMON_BalanceIN * -1
          End If

          nNo_Of_Records = Val(Mid$(sImportLineBuffer, 91, 6))

          oCargo.MONCurrency = Mid$(sImportLineBuffer, 97, 3)

          oCargo.I_Name = ConvertCharactersForNordeaeGateway_FI(Mid$(sImportLineBuffer, 148, 35))
          sFormatType = "TITO"
          bNewBatch = True
          bAddPayment = False
          bIsTempData = False

        ' Transaction records go to Import. bIsTempData notes that at least one was seen since the
        ' last T00.
        Case "T10", "T11"

          bNewBatch = False
          bAddPayment = True
          bIsTempData = True

          ' When position 188 is "0" and this batch already holds data, the batch ends and the
          ' line is kept for the next call.
          If Mid$(sImportLineBuffer, 188, 1) = "0" Then
            If bFileEndReached Then
              bAddPayment = False
              Exit Do
            End If
          End If

        Case "T40"

          dDATE_BalanceOUT = StringToDate("20" & Mid$(sImportLineBuffer, 7, 6))

          oCargo.LastPayment_ID = CInt(Index)

          nMON_BalanceOUT = CDbl(Mid$(sImportLineBuffer, 14, 18))
          If Mid$(sImportLineBuffer, 13, 1) = "-" Then
            nMON_BalanceOUT = nMON_BalanceOUT * -1
          End If

          sFormatType = "TITO"

          nMON_BalanceOUTInterest = CDbl(Mid$(sImportLineBuffer, 33, 18))
          If Mid$(sImportLineBuffer, 32, 1) = "-" Then
            nMON_BalanceOUTInterest = nMON_BalanceOUTInterest * -1
          End If

          bAmountSetInvoice = True
          bAmountSetTransferred = True
          bNewBatch = True
          bAddPayment = False
          bFileEndReached = True
          ' When transactions were read, the flag is cleared, so a following T00 does not end the
          ' batch until another payment sets it again.
          If bIsTempData Then
            bFileEndReached = False
          End If

        Case "T50"

          bNewBatch = True
          bFileEndReached = True
          bAddPayment = False
          ' The loop ends without reading ahead, so the T50 line is returned.
          Exit Do

        Case "T51"

          bNewBatch = True
          bFileEndReached = True
          bAddPayment = False

        Case "T60"

          bNewBatch = True
          bFileEndReached = True
          bAddPayment = False

        Case "T70"

          bNewBatch = True
          bFileEndReached = True
          bAddPayment = False

          ' T70 ends the batch only after transactions. Otherwise it is skipped like the other
          ' summary records.
          If bIsTempData Then
            Exit Do
          End If

        Case "T80"

          bNewBatch = True
          bFileEndReached = True
          bAddPayment = False

        Case "T81"

          bNewBatch = True
          bFileEndReached = True
          bAddPayment = False

        Case Else

          BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)

      End Select

      ' Records flagged as bNewBatch are consumed here by reading the next line. Transaction lines
      ' are left in the buffer for Import.
      If oFile.AtEndOfStream Then
        Exit Do
      Else
        If bNewBatch Then
          sImportLineBuffer = ReadRecords.ReadTITORecord(oFile)
        End If
      End If

      If bAddPayment Then
        With oPayments.Add("")
          .objFile = oFile
          .VB_Profile = oProfile
          .I_Account = oCargo.I_Account
          .I_Name = oCargo.I_Name
          .ImportFormat = iImportFormat
          .StatusCode = sStatusCode
          sImportLineBuffer = .Import(sImportLineBuffer)
        End With
        ' After a payment has been imported, a later T00, or a T10/T11 with "0" at position 188,
        ' ends the batch.
        bFileEndReached = True
      End If
    Loop
    ' For this Special value, a statement without transactions still gets one placeholder payment
    ' with one invoice, dated at the balance-in date. The out balances are then set equal to the
    ' in balance.
    If oCargo.Special = "GALRIVEL_OY" Then
      If (oPayments.Count = 0) Then

        With oPayments.Add("")
          .objFile = oFile
          .VB_Profile = oProfile
          .I_Account = oCargo.I_Account
          .I_Name = oCargo.I_Name
          .ImportFormat = iImportFormat
          .StatusCode = sStatusCode
          .MON_InvoiceCurrency = "EUR"
          .MON_TransferCurrency = "EUR"
          .REF_Bank1 = "NOT PROVIDED" 'Betalingsidentifikasjon
          .REF_EndToEnd = "NOT PROVIDED"
          .PayType = "D"
          .PayCode = "150"
          .DATE_Payment = DateToString(dDATE_BalanceIN) ' datofelt
          .DATE_Value = DateToString(dDATE_BalanceIN) ' datofelt
          ' CheckAccountNo maps the account to the output file ID.
          .VB_FilenameOut_ID = CheckAccountNo(.I_Account, "", oProfile, False)

          ' add one invoice
          With .Invoices.Add("")
            .REF_Bank = "NOT PROVIDED"
          End With
        End With

        nMON_BalanceOUT = nMON_BalanceIN
        nMON_BalanceOUTInterest = nMON_BalanceIN

        bFileEndReached = True
      End If
    End If ' Special = "GALRIVEL_OY"

    ' 20.10.2020
    ' Fix to ensure correct invoice-amounts on batch
    ' Even if file is not matched (or partly matched), make sure we read invoice-total
    AddInvoiceAmountOnBatch()
    AddTransferredAmountOnBatch()

    ReadTITO = sImportLineBuffer

  End Function
  ''' <summary>
  ''' Every line belongs to payments. Each pass lets Import consume lines, and the loop stops when
  ''' Import returns an empty line.
  ''' </summary>
  Private Function ReadTrident_Salary() As String
    Dim bNewBatch As Boolean

    bNewBatch = False
    sFormatType = "Trident_Salary"


    Do

      With oPayments.Add("")
        .objFile = oFile
        .VB_Profile = oProfile
        .ImportFormat = iImportFormat
        .StatusCode = sStatusCode
        sImportLineBuffer = .Import(sImportLineBuffer)
      End With

      bNewBatch = True

      If Len(sImportLineBuffer) = 0 Then
        Exit Do
      End If
    Loop

    ' Only invoice totals are rebuilt for this format.
    AddInvoiceAmountOnBatch()


    ReadTrident_Salary = sImportLineBuffer

  End Function
End Class
