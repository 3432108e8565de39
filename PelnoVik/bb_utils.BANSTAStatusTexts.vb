' Turns a BANSTA status code into a readable English message by one function that picks one of two
' lookup tables, depending on the sending bank. The code is trimmed and then matched as a string
' against fixed cases. The tables hold only text and keep no state between calls. The SEB table
' and the general table list the same codes with the same texts, except code 32, where the SEB
' text adds a second line. Any code not listed in either table falls through to a shared
' unknown-error message, so callers always get a string back.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports System
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility

Partial Module bb_utils

    ''' <summary>
    ''' Both parameters are ByRef, but neither is written to, so the caller's variables are left
    ''' unchanged. When the bank argument is omitted it defaults to No_Bank_Specified, which goes to
    ''' the general table. Every branch assigns the function name, so the result is never left
    ''' unset. For example, "  49 " with SEB returns "The execution date cannot be met.", and "49"
    ''' with no bank returns the same sentence from the general table.
    ''' </summary>
    Public Function BANSTAStatusTxts(ByRef sStatusCode As String, Optional ByRef eSendingBank As valdeNia.BabelFiles.Bank = valdeNia.BabelFiles.Bank.No_Bank_Specified) As String

        ' Translates "BANSTAStatusCodes in BANSTA messages"
        Select Case eSendingBank
            ' Only SEB gets its own table; every other Bank value, including the default, shares
            ' the general table below.
            Case valdeNia.BabelFiles.Bank.SEB
                ' Trim strips surrounding spaces so padded codes still match, and a Nothing code
                ' trims to an empty string and falls to Case Else. Codes are compared as text, not
                ' as numbers, so "032" or "32.0" does not match "32" and comes back as unknown.
                Select Case Trim(sStatusCode)
                    Case "12"
                        BANSTAStatusTxts = "The sender is not allowed to send the message type which was sent."
                    Case "13"
                        BANSTAStatusTxts = "The message type is not supported by the recipient."
                    Case "14"
                        BANSTAStatusTxts = "Message conveys information on an error."
                    Case "15"
                        BANSTAStatusTxts = "Response after correction; correction has been approved."
                    Case "16"
                        BANSTAStatusTxts = "Response after correction; correction has not been approved."
                    ' For SEB, code 32 is built in two steps: this assignment sets the main
                    ' sentence, and the next line extends the same return value.
                    Case "32"
                        BANSTAStatusTxts = "The Instruction Is Cancelled."
                        ' The second sentence is appended after vbNewLine, so a caller that shows
                        ' the text gets two lines. This is the only place the SEB text differs
                        ' from the general table, whose code 32 entry is a single sentence without
                        ' the closing period.
                        BANSTAStatusTxts = BANSTAStatusTxts & vbNewLine & "The payment may be processed OK, please contact Your bank."
                    Case "33"
                        BANSTAStatusTxts = "This transaction is rejected by the recipient application and is a single transaction within a multiple transaction message."
                    Case "45"
                        BANSTAStatusTxts = "The account number of the beneficiary is unknown."
                    Case "47"
                        BANSTAStatusTxts = "The account number of the payor is unknown."
                    Case "48"
                        BANSTAStatusTxts = "The correspondent bank is not a possible one."
                    Case "49"
                        BANSTAStatusTxts = "The execution date cannot be met."
                    Case "51"
                        BANSTAStatusTxts = "The currency code does not exist."
                    Case "73"
                        BANSTAStatusTxts = "Direct Debit service code error/missing"
                    Case "75"
                        BANSTAStatusTxts = "Error in used exchange rate"
                    Case "77"
                        BANSTAStatusTxts = "Action code error/missing"
                    Case "78"
                        BANSTAStatusTxts = "Processing code error/missing"
                    Case "79"
                        BANSTAStatusTxts = "Date Error / missing"
                    Case "83"
                        BANSTAStatusTxts = "Instruction on hold. Not sufficient funds."
                    Case "84"
                        BANSTAStatusTxts = "Instruction rejected due to the lack of sufficient funds."
                    ' The codes from 100 upward follow the two-digit ones. Select Case takes the
                    ' first matching literal, and each literal appears once here, so the order of
                    ' the cases does not change the result.
                    Case "100"
                        BANSTAStatusTxts = "Instruction is cancelled manually"
                    Case "101"
                        BANSTAStatusTxts = "Not authorized to debit this account"
                    Case "102"
                        BANSTAStatusTxts = "Error or uncomplete name or address of the beneficiary or ordering customer"
                    Case "103"
                        ' The function does no amount checks of its own; it only reports the text
                        ' for the code it is given.
                        BANSTAStatusTxts = "The total amount of invoices and credit notes is less than 0"
                    Case "104"
                        BANSTAStatusTxts = "KID Error"
                    Case "105"
                        BANSTAStatusTxts = "KID missing"
                    Case "106"
                        BANSTAStatusTxts = "Invalid currencycode"
                    Case "107"
                        BANSTAStatusTxts = "Error or missing country code"
                    Case "108"
                        BANSTAStatusTxts = "Error or missing central reporting information"
                    Case "109"
                        BANSTAStatusTxts = "Instruction is a duplicate"
                    Case "110"
                        BANSTAStatusTxts = "Authorization is missing"
                    Case "111"
                        BANSTAStatusTxts = "Mandate number error/missing"
                    Case "115"
                        BANSTAStatusTxts = "Amount to be transferred is not equal to the total invoice amount"
                    Case "116"
                        BANSTAStatusTxts = "Amount receivable Or payable Is missing"
                    Case "122"
                        BANSTAStatusTxts = "Missing valid reference"
                    Case "123"
                        BANSTAStatusTxts = "Remittance information missing"
                    Case "130"
                        BANSTAStatusTxts = "Interchange is a duplicate"
                    ' Code 130 names a whole interchange, while 109 names a single instruction, so
                    ' duplicates at the two levels get separate texts.
                    Case "131"
                        BANSTAStatusTxts = "Authorization cancelled by the bank"
                    Case "132"
                        BANSTAStatusTxts = "Authorization cancelled by the payer"
                    Case "133"
                        BANSTAStatusTxts = "Account type not approved"
                    Case "135"
                        BANSTAStatusTxts = "Incorrect information on account or account holder"
                    Case "136"
                        BANSTAStatusTxts = "Authorization cancelled by the ACH"
                    Case "137"
                        BANSTAStatusTxts = "Cancelled by the ACH due to unanswered bank query"
                    Case "140"
                        BANSTAStatusTxts = "Authorization has already been entered into the ACH's directory"
                    Case "141"
                        BANSTAStatusTxts = "Revocation of cancellation of an authorization"
                    Case "142"
                        BANSTAStatusTxts = "Incorrect or missing personal identification no."
                    Case "143"
                        BANSTAStatusTxts = "Incorrect or missing payer no."
                    Case "144"
                        BANSTAStatusTxts = "Incorrect maximum amount"
                    Case "145"
                        BANSTAStatusTxts = "Incorrect recipient bankgiro no."
                    Case "146"
                        BANSTAStatusTxts = "Recipient bankgiro no. is missing"
                    ' ZZZ is the only non-numeric code handled. It is matched as written, so
                    ' whether another letter case hits it depends on the string compare setting in
                    ' effect for the project.
                    Case "ZZZ"
                        BANSTAStatusTxts = "Mutually defined indicator."
                    ' Empty, unlisted, or internally spaced codes end here with a generic message.
                    ' The caller therefore cannot tell an unlisted code apart from a listed one by
                    ' any marker in the return value, only by this exact text.
                    Case Else
                        BANSTAStatusTxts = "Unknown error. Please contact the sender."
                End Select
            ' Used for every bank other than SEB. Its cases mirror the SEB table line for line. A
            ' code added to only one of the two tables would be translated for one group of
            ' senders and reported as unknown for the other, so both tables need the same edit.
            Case Else
                ' The same trimming and text comparison apply as in the SEB table, so a given code
                ' behaves the same in both branches apart from the texts themselves.
                Select Case Trim(sStatusCode)
                    Case "12"
                        BANSTAStatusTxts = "The sender is not allowed to send the message type which was sent."
                    Case "13"
                        BANSTAStatusTxts = "The message type is not supported by the recipient."
                    Case "14"
                        BANSTAStatusTxts = "Message conveys information on an error."
                    Case "15"
                        BANSTAStatusTxts = "Response after correction; correction has been approved."
                    Case "16"
                        BANSTAStatusTxts = "Response after correction; correction has not been approved."
                    Case "32"
                        ' Unlike the SEB entry, this text is a single line with no advice to
                        ' contact the bank.
                        BANSTAStatusTxts = "The Instruction Is Cancelled"
                    Case "33"
                        BANSTAStatusTxts = "This transaction is rejected by the recipient application and is a single transaction within a multiple transaction message."
                    Case "45"
                        BANSTAStatusTxts = "The account number of the beneficiary is unknown."
                    Case "47"
                        BANSTAStatusTxts = "The account number of the payor is unknown."
                    Case "48"
                        BANSTAStatusTxts = "The correspondent bank is not a possible one."
                    Case "49"
                        BANSTAStatusTxts = "The execution date cannot be met."
                    Case "51"
                        BANSTAStatusTxts = "The currency code does not exist."
                    Case "73"
                        BANSTAStatusTxts = "Direct Debit service code error/missing"
                    Case "75"
                        BANSTAStatusTxts = "Error in used exchange rate"
                    Case "77"
                        BANSTAStatusTxts = "Action code error/missing"
                    Case "78"
                        BANSTAStatusTxts = "Processing code error/missing"
                    Case "79"
                        BANSTAStatusTxts = "Date Error / missing"
                    Case "83"
                        BANSTAStatusTxts = "Instruction on hold. Not sufficient funds."
                    Case "84"
                        BANSTAStatusTxts = "Instruction rejected due to the lack of sufficient funds."
                    Case "100"
                        BANSTAStatusTxts = "Instruction is cancelled manually"
                    Case "101"
                        BANSTAStatusTxts = "Not authorized to debit this account"
                    Case "102"
                        BANSTAStatusTxts = "Error or uncomplete name or address of the beneficiary or ordering customer"
                    Case "103"
                        BANSTAStatusTxts = "The total amount of invoices and credit notes is less than 0"
                    Case "104"
                        BANSTAStatusTxts = "KID Error"
                    Case "105"
                        BANSTAStatusTxts = "KID missing"
                    Case "106"
                        BANSTAStatusTxts = "Invalid currencycode"
                    Case "107"
                        BANSTAStatusTxts = "Error or missing country code"
                    Case "108"
                        BANSTAStatusTxts = "Error or missing central reporting information"
                    Case "109"
                        BANSTAStatusTxts = "Instruction is a duplicate"
                    Case "110"
                        BANSTAStatusTxts = "Authorization is missing"
                    Case "111"
                        BANSTAStatusTxts = "Mandate number error/missing"
                    Case "115"
                        BANSTAStatusTxts = "Amount to be transferred is not equal to the total invoice amount"
                    Case "116"
                        BANSTAStatusTxts = "Amount receivable Or payable Is missing"
                    Case "122"
                        BANSTAStatusTxts = "Missing valid reference"
                    Case "123"
                        BANSTAStatusTxts = "Remittance information missing"
                    Case "130"
                        BANSTAStatusTxts = "Interchange is a duplicate"
                    Case "131"
                        BANSTAStatusTxts = "Authorization cancelled by the bank"
                    Case "132"
                        BANSTAStatusTxts = "Authorization cancelled by the payer"
                    Case "133"
                        BANSTAStatusTxts = "Account type not approved"
                    Case "135"
                        BANSTAStatusTxts = "Incorrect information on account or account holder"
                    Case "136"
                        BANSTAStatusTxts = "Authorization cancelled by the ACH"
                    Case "137"
                        BANSTAStatusTxts = "Cancelled by the ACH due to unanswered bank query"
                    Case "140"
                        BANSTAStatusTxts = "Authorization has already been entered into the ACH's directory"
                    Case "141"
                        BANSTAStatusTxts = "Revocation of cancellation of an authorization"
                    Case "142"
                        BANSTAStatusTxts = "Incorrect or missing personal identification no."
                    Case "143"
                        BANSTAStatusTxts = "Incorrect or missing payer no."
                    Case "144"
                        BANSTAStatusTxts = "Incorrect maximum amount"
                    Case "145"
                        BANSTAStatusTxts = "Incorrect recipient bankgiro no."
                    Case "146"
                        BANSTAStatusTxts = "Recipient bankgiro no. is missing"
                    ' Kept identical to the SEB entry so the non-numeric code reads the same for
                    ' every sender.
                    Case "ZZZ"
                        BANSTAStatusTxts = "Mutually defined indicator."
                    ' Same fallback text as the SEB table, so the unknown-code message does not
                    ' depend on the bank passed in.
                    Case Else
                        BANSTAStatusTxts = "Unknown error. Please contact the sender."
                End Select

        End Select

    End Function

End Module
