Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Security.Cryptography
Imports IWshRuntimeLibrary
Imports Scripting
Imports DGVPrinterHelper
Imports DidiSoft.Pgp
Imports valdeNia

Partial Module bb_utils

    ''' <summary>
    ''' Maps an ISO 20022 reason code to a two-character status code. Every path sets a result.
    ''' Codes not listed, and unmatched NARR/99 texts, give "85". sStatusText is both read (NARR/99)
    ''' and written back to the caller.
    ''' </summary>
    Public Function ISOtoTelepayErrorCodes(ByVal sISOErrorCode As String, Optional ByRef sStatusText As String = "", Optional ByVal iImportformat As BabelFiles.FileType = Nothing) As String
        ' Verified against ISO using the 2008 version
        If iImportformat = BabelFiles.FileType.ISO20022_Telepay Or iImportformat = BabelFiles.FileType.ISO20022_Telepay2 Then
            ISOtoTelepayErrorCodes = "01"        ' Syntax error
        Else
            ISOtoTelepayErrorCodes = "02"
        End If

        ' Nothing or a code shorter than two characters throws here. This check is case-sensitive,
        ' unlike the Select below, so a lower-case "ds01" is not caught here and ends up as "85"
        ' through Case Else.
        If sISOErrorCode.Substring(0, 2) = "DS" Then
            ' Until change in ISO or manual input is clear
            ' DS01 -> DS09 is changed into 83
            ISOtoTelepayErrorCodes = "83"
        Else
            ' New 20-03-2009, adopted for 2008 version of ISO20022
            Select Case sISOErrorCode.ToUpper
                Case "AC02", "AC05", "AC13"
                    ' New for 2008 version
                    ' AC13 added 23.08.2011
                    ISOtoTelepayErrorCodes = "20"           ' Wrong account number
                Case "AC03", "AC04", "AC06", "AC07", "AC12", "AC14"
                    ' New for 2008 version
                    ' AC14 added 23.08.2011
                    ISOtoTelepayErrorCodes = "19"           ' Invalid account type
                Case "ACSP"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "01"           ' Syntax error
                Case "AG02", "AG03", "FF07"
                    ' New for 2008 version
                    ' FF07 added 23.08.2011
                    ISOtoTelepayErrorCodes = "82"           ' Payment type code not valid or not supported
                Case "AG04", "AG05", "AG06", "BE09", "BE10", "BE11"
                    ' New for 2008 version
                    ' BE11 added 23.08.2011
                    ISOtoTelepayErrorCodes = "44"           ' Amount too high/low or not valid
                Case "AG08"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "28"           ' Not sufficient founds
                Case "AM01", "AM06"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "12"           ' Invalid date
                Case "AM02", "AM04", "AM07", "AM09", "AM12", "AM13", "AM14", "AM15", "AM16", "AM17"
                    ' New for 2008 version
                    ' Added AM09, AM12, AM13 and AM14 in proper place and updated descriptions 23.08.2011
                    ' AM17 added 02.06.2016
                    ISOtoTelepayErrorCodes = "42"           ' Amount, price, volume not in proportion to total
                Case "AM03", "AC09", "AC10", "AM11", "CURR"
                    ' New for 2008 version
                    ' AC09 and AC10 added 23.08.2011
                    ' CURR added 30.08.2011
                    ISOtoTelepayErrorCodes = "35"           ' Currecy code missing or invalid
                Case "AM05", "DU01", "DU02", "DUPL"
                    ' New for 2008 version
                    ' Added 23.08.2011
                    ISOtoTelepayErrorCodes = "90"           ' Duplicate payment
                Case "AM10"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "87"           ' Wrong control key in kid/kundenr
                Case "AM18", "AM19", "AM20"
                    ' New for 2008 version
                    ' AM18 added 02.06.2016
                    ' AM19 added 26.06.2019
                    ISOtoTelepayErrorCodes = "89"           ' Zero amount not accepted
                Case "BE04", "BE07", "BE08", "BE21", "BE22"
                    ' New for 2008 version
                    ' Added "BE21", "BE22" 10.06.2015
                    ' BE04 Missing creditor address/structured address/house number/country code
                    ' BE07 Missing debtor address/structured address/house number/country code
                    ' BE08 Missing debtor/creditor name
                    ' BE21 Missing debtor <PstlAdr>
                    ' BE22 Missing debtor <PstlAdr>
                    ISOtoTelepayErrorCodes = "34"           ' Missing debtor or creditor name, address or similar
                Case "BE16", "BE17", "BE18"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "10"           ' Debtor, or Ultimate Debtor identification code missing or invalid
                    ' A status text passed in by the caller is kept here. FF01 and FF02 below
                    ' always overwrite it.
                    If EmptyString(sStatusText) Then
                        sStatusText = "Debtor or Ultimate Debtor identification code missing or invalid"
                    End If
                Case "BE19"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "38"           ' Creditor identification code not valid
                Case "CH07"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "85"           ' Execution date/charge date too early/late
                Case "DT01", "DT02", "DT03", "DT04", "DT05"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "21"           ' Execution date does not follow 48 hour rule (cheque only)
                Case "DT06"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "01"           ' Syntax error
                Case "DU04", "DU05"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "80"           ' Cancellation of duplicate (Two cancellations, identical payments, one is cancellc)
                Case "FF01"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "85"           ' Not a valid file format (Invalid format in the received file)
                    sStatusText = "Invalid file format - Syntax error"
                Case "FF02"
                    ' New for 2008 version
                    ISOtoTelepayErrorCodes = "93"           ' Faulty batch (In total or partially)
                    sStatusText = "Did not pass XSD validation, see comments in pain.002 file</AddtlInf>"
                ' The texts are compared whole, after upper-casing and removing spaces, so only
                ' case and spacing may differ. "Kid Ref Required" matches, but any extra words
                ' fall through to "85".
                Case "NARR", "99"
                    'Specified errorcode in <AddtlInf></AddtlInf>
                    ' Look for special codes
                    If sStatusText.ToUpper.Replace(" ", "") = "DT01xExecutionDateOutsideSpecifiedInterval".ToUpper Then
                        ISOtoTelepayErrorCodes = "21"           ' Execution date does not follow 48 hour rule (cheque only)
                    ElseIf sStatusText.ToUpper.Replace(" ", "") = "ChequeOrderIncorrect".ToUpper Then
                        ISOtoTelepayErrorCodes = "37"
                    ElseIf sStatusText.ToUpper.Replace(" ", "") = "KIDRefRequired".ToUpper Then
                        ISOtoTelepayErrorCodes = "18"
                    ElseIf sStatusText.ToUpper.Replace(" ", "") = "CreditorAccountrequiresOCR/StructuredCreditorReference.".ToUpper Then
                        ISOtoTelepayErrorCodes = "18"
                    ElseIf sStatusText.ToUpper.Replace(" ", "") = "PY01UnknownBICinroutingtable".ToUpper Then
                        ISOtoTelepayErrorCodes = "45"
                    Else
                        ' Unknown reasoncode
                        ISOtoTelepayErrorCodes = "85"
                    End If
                Case "RR09"
                    ' New for 2008 version, some InvalidElements
                    ISOtoTelepayErrorCodes = "17"           ' Invalid reference
                Case "RC01", "RC02", "RC03", "RC05", "RC06", "RC07"
                    ' NOK24
                    ISOtoTelepayErrorCodes = "45"           ' Invalid BIC code, bank is not reached
                Case "RC04", "AC08", "RC08", "RC09", "RC10"
                    ' Changed 150320011 - AC08 a real error code, belongs to RC04
                    ISOtoTelepayErrorCodes = "46"           ' Sc/fi payment - No SC/FI agreement
                Case "RJCT"
                    ISOtoTelepayErrorCodes = "00"           ' Unspecified error
                Case "RR01", "RR02", "RR03", "RR04", "RR06", "RR07", "RR12"
                    ISOtoTelepayErrorCodes = "41"           ' Not authorised
                Case "RR05"
                    ISOtoTelepayErrorCodes = "43"           ' Account blocked
                Case Else
                    ' Unknown reasoncode
                    ISOtoTelepayErrorCodes = "85"
            End Select
        End If

    End Function


    ''' <summary>
    ''' dInRate is ByRef and is divided in place, so after the call the caller's variable holds main
    ''' units. Example: 12345 with iInUnit 100 and iOutUnit 1 leaves dInRate at 123.45 and returns
    ''' 123.45. With both units automatic, NOK 12345 becomes 123.45 in dInRate and the function
    ''' returns 12345. USD 12345 is returned unchanged either way.
    ''' </summary>
    Public Function CalculateCurrencyUnits(ByRef dInRate As Double, ByRef sCurrencyISO As String, ByRef iOutUnit As Short, Optional ByRef iInUnit As Short = 0) As Double


        ' Any iInUnit other than 100 or 1, including the default 0, means the unit is decided from
        ' the currency code.
        If iInUnit = 100 Then
            ' Input brought in in ØRE and changed to KRONER
            dInRate = dInRate / 100
        ElseIf iInUnit = 1 Then
            ' Input brought in in KRONER
            dInRate = dInRate
        Else
            ' Need to calculate from currencycode
            ' Here we must add more currency codes!
            If sCurrencyISO <> "USD" And sCurrencyISO <> "EUR" And sCurrencyISO <> "GBP" And sCurrencyISO <> "CAD" Then
                ' The currency test is case-sensitive. "usd", an empty code and every currency not
                ' in the list are treated as minor units and divided by 100.
                dInRate = dInRate / 100
            End If
        End If
        ' Any iOutUnit other than 100 or 1 uses the same currency list, so an automatic round trip
        ' gives back the original number.
        If iOutUnit = 100 Then
            CalculateCurrencyUnits = dInRate * 100  ' Øre output
        ElseIf iOutUnit = 1 Then
            CalculateCurrencyUnits = dInRate  ' Kroner output
        Else
            ' "Automatic";
            ' Need to calculate from currencycode
            ' Here we must add more currency codes!
            If sCurrencyISO <> "USD" And sCurrencyISO <> "EUR" And sCurrencyISO <> "GBP" And sCurrencyISO <> "CAD" Then
                CalculateCurrencyUnits = dInRate * 100  ' Øre output
            Else
                CalculateCurrencyUnits = dInRate
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the company's ExportOnlyMatchedPayments flag. It returns False when no row matches,
    ''' and the last row read wins if several match.
    ''' </summary>
    Public Function ExportOnlyMatchedPayments(ByRef iCompany_ID As Short) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = False

        Try
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

            ' A failed connection is turned into an exception so the Catch closes the DAL and adds
            ' the function name.
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sSQL = "SELECT ExportOnlyMatchedPayments FROM Company WHERE Company_ID = " & iCompany_ID.ToString()

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                Do While oMyDal.Reader_ReadRecord
                    ' The text is converted to Boolean implicitly, which Option Strict Off allows.
                    ' Text that cannot be converted throws and is rewrapped in the Catch below.
                    bReturnValue = oMyDal.Reader_GetString("ExportOnlyMatchedPayments", True)
                Loop
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
            End If
        Catch ex As Exception
            ' The close after End Try is skipped when an exception is thrown, so the connection is
            ' closed here before rethrowing.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            ' Only the message is carried over. The original exception type and stack trace are
            ' not kept, since no inner exception is passed.
            Throw New Exception("Function: ExportOnlyMatchedPayments" & vbCrLf & ex.Message)
        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        Return bReturnValue

    End Function


End Module
