' Translates a bank status code string into a readable English explanation, with the wording
' chosen by the sending bank. The one function trims the code and then runs it through a Select
' Case table inside a branch for the bank. The DnBNOR_INPS branch and the catch-all branch list
' the same codes and texts, except for code 32, where the DnBNOR_INPS text is longer and spans two
' lines. No state is kept between calls and nothing is written back to the ByRef arguments, so
' calls can come in any order. Because Option Compare Text is set here, every string comparison in
' the file, including the Case labels, ignores letter case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.IO


Imports valdeNia.BabelFiles

Partial Module bb_utils

    ''' <summary>
    ''' Returns the explanation for the trimmed code, and the result is never left unset because
    ''' every branch ends in a Case Else that assigns a fallback text. Leaving out eSendingBank
    ''' passes No_Bank_Specified, which lands in the catch-all branch, so a caller that does not
    ''' know the bank gets the shorter code 32 wording. Both arguments are ByRef but are only read,
    ''' so the caller's variables keep their values.
    ''' </summary>
    Public Function BANSTAStatusTxts(ByRef sStatusCode As String, Optional ByRef eSendingBank As BabelFiles.Bank = BabelFiles.Bank.No_Bank_Specified) As String

        ' Returns explanation of Statuscode based on Bank code

        ' 07.01.2021 - moved code from bb_ReportBabelLog

        ' Error Code
        Dim sErrorText As String

        ' Only one bank has its own table. Any other Bank value, including the default, drops to
        ' the final Case Else, so wording for another bank needs its own Case placed before that
        ' catch-all, with a full table of its own.
        Select Case eSendingBank

            ' This branch holds a full copy of the default table rather than only the codes that
            ' differ. An edit to the text of a shared code has to be made in both tables, or the
            ' two branches will return different wording for it.
            Case BabelFiles.Bank.DnBNOR_INPS
                ' Trim$ strips leading and trailing spaces, so " 45 " and "45" give the same text.
                ' Inner characters and leading zeros stay, so "045" does not match "45" and falls
                ' to the unknown-code text, because codes are compared as strings and not as
                ' numbers.
                Select Case Trim$(sStatusCode)
                    ' Example: with DnBNOR_INPS and " 12", Trim$ yields "12", this first label
                    ' matches, and the Select Case ends here without testing the later labels.
                    Case "12"
                        sErrorText = "The sender is not allowed to send the message type which was sent."
                    Case "13"
                        sErrorText = "The message type is not supported by the recipient."
                    Case "14"
                        sErrorText = "Message conveys information on an error."
                    Case "15"
                        sErrorText = "Response after correction; correction has been approved."
                    Case "16"
                        sErrorText = "Response after correction; correction has not been approved."
                    Case "32"
                        sErrorText = "The Instruction Is Cancelled."    ' changed 25.03.2022
                        ' Appends a second sentence after a carriage return and line feed, so
                        ' output that shows this text gets two lines for code 32 from this bank
                        ' only. The first sentence here also ends with a period, unlike the
                        ' one-line wording in the catch-all table.
                        sErrorText = sErrorText & vbCrLf & "The payment may be processed OK, please contact Your bank."
                    Case "33"
                        sErrorText = "This transaction is rejected by the recipient application and is a single transaction within a multiple transaction message."
                    Case "45"
                        sErrorText = "The account number of the beneficiary is unknown."
                    Case "47"
                        sErrorText = "The account number of the payor is unknown."
                    Case "48"
                        sErrorText = "The correspondent bank is not a possible one."
                    Case "49"
                        sErrorText = "The execution date cannot be met."
                    Case "51"
                        sErrorText = "The currency code does not exist."
                    Case "73"
                        sErrorText = "Direct Debit service code error/missing"
                    Case "75"
                        sErrorText = "Error in used exchange rate"
                    Case "77"
                        sErrorText = "Action code error/missing"
                    Case "78"
                        sErrorText = "Processing code error/missing"
                    Case "79"
                        sErrorText = "Date Error / missing"
                    Case "83"
                        sErrorText = "Instruction on hold. Not sufficient funds."
                    Case "84"
                        sErrorText = "Instruction rejected due to the lack of sufficient funds."
                    ' Three-digit codes are separate labels matched against the whole trimmed
                    ' string, so "100" matches here while "10" or "1000" reach Case Else.
                    Case "100"
                        sErrorText = "Instruction is cancelled manually"
                    Case "101"
                        sErrorText = "Not authorized to debit this account"
                    Case "102"
                        sErrorText = "Error or uncomplete name or address of the beneficiary or ordering customer"
                    Case "103"
                        sErrorText = "The total amount of invoices and credit notes is less than 0"
                    Case "104"
                        sErrorText = "KID Error"
                    Case "105"
                        sErrorText = "KID missing"
                    Case "106"
                        sErrorText = "Invalid currencycode"
                    Case "107"
                        sErrorText = "Error or missing country code"
                    Case "108"
                        sErrorText = "Error or missing central reporting information"
                    Case "109"
                        sErrorText = "Instruction is a duplicate"
                    Case "110"
                        sErrorText = "Authorization is missing"
                    Case "111"
                        sErrorText = "Mandate number error/missing"
                    Case "115"
                        sErrorText = "Amount to be transferred is not equal to the total invoice amount"
                    Case "116"
                        sErrorText = "Amount receivable Or payable Is missing"
                    Case "122"
                        sErrorText = "Missing valid reference"
                    Case "123"
                        sErrorText = "Remittance information missing"
                    Case "130"
                        sErrorText = "Interchange is a duplicate"
                    Case "131"
                        sErrorText = "Authorization cancelled by the bank"
                    Case "132"
                        sErrorText = "Authorization cancelled by the payer"
                    Case "133"
                        sErrorText = "Account type not approved"
                    Case "135"
                        sErrorText = "Incorrect information on account or account holder"
                    Case "136"
                        sErrorText = "Authorization cancelled by the ACH"
                    Case "137"
                        sErrorText = "Cancelled by the ACH due to unanswered bank query"
                    Case "140"
                        sErrorText = "Authorization has already been entered into the ACH's directory"
                    Case "141"
                        sErrorText = "Revocation of cancellation of an authorization"
                    Case "142"
                        sErrorText = "Incorrect or missing personal identification no."
                    Case "143"
                        sErrorText = "Incorrect or missing payer no."
                    Case "144"
                        sErrorText = "Incorrect maximum amount"
                    Case "145"
                        sErrorText = "Incorrect recipient bankgiro no."
                    Case "146"
                        sErrorText = "Recipient bankgiro no. is missing"
                    ' Under Option Compare Text this label also matches "zzz" or "Zzz". It is the
                    ' only label with letters, so it is the only one that case folding affects.
                    Case "ZZZ"
                        sErrorText = "Mutually defined indicator."
                    ' Any code not listed ends here, including an empty or all-blank code that
                    ' trims to nothing, so the function always has text to return.
                    Case Else
                        sErrorText = "Unknown error. Please contact the sender."
                End Select

            ' Catch-all for every Bank value other than DnBNOR_INPS, including No_Bank_Specified
            ' when the caller omits the bank.
            Case Else
                ' Uses the same trimming and string matching as the bank-specific table, so a code
                ' is routed alike in both branches, and only the texts that differ change the
                ' result.
                Select Case Trim$(sStatusCode)
                    Case "12"
                        sErrorText = "The sender is not allowed to send the message type which was sent."
                    Case "13"
                        sErrorText = "The message type is not supported by the recipient."
                    Case "14"
                        sErrorText = "Message conveys information on an error."
                    Case "15"
                        sErrorText = "Response after correction; correction has been approved."
                    Case "16"
                        sErrorText = "Response after correction; correction has not been approved."
                    Case "32"
                        ' This wording is shorter than the bank-specific branch: one line, no
                        ' trailing period and no advice to contact the bank. Example: "32" with
                        ' the bank left out returns exactly this string.
                        sErrorText = "The Instruction Is Cancelled"
                    Case "33"
                        sErrorText = "This transaction is rejected by the recipient application and is a single transaction within a multiple transaction message."
                    Case "45"
                        sErrorText = "The account number of the beneficiary is unknown."
                    Case "47"
                        sErrorText = "The account number of the payor is unknown."
                    Case "48"
                        sErrorText = "The correspondent bank is not a possible one."
                    Case "49"
                        sErrorText = "The execution date cannot be met."
                    Case "51"
                        sErrorText = "The currency code does not exist."
                    Case "73"
                        sErrorText = "Direct Debit service code error/missing"
                    Case "75"
                        sErrorText = "Error in used exchange rate"
                    Case "77"
                        sErrorText = "Action code error/missing"
                    Case "78"
                        sErrorText = "Processing code error/missing"
                    Case "79"
                        sErrorText = "Date Error / missing"
                    Case "83"
                        sErrorText = "Instruction on hold. Not sufficient funds."
                    Case "84"
                        sErrorText = "Instruction rejected due to the lack of sufficient funds."
                    Case "100"
                        sErrorText = "Instruction is cancelled manually"
                    Case "101"
                        sErrorText = "Not authorized to debit this account"
                    Case "102"
                        sErrorText = "Error or uncomplete name or address of the beneficiary or ordering customer"
                    Case "103"
                        sErrorText = "The total amount of invoices and credit notes is less than 0"
                    Case "104"
                        sErrorText = "KID Error"
                    Case "105"
                        sErrorText = "KID missing"
                    Case "106"
                        sErrorText = "Invalid currencycode"
                    Case "107"
                        sErrorText = "Error or missing country code"
                    Case "108"
                        sErrorText = "Error or missing central reporting information"
                    Case "109"
                        sErrorText = "Instruction is a duplicate"
                    Case "110"
                        sErrorText = "Authorization is missing"
                    Case "111"
                        sErrorText = "Mandate number error/missing"
                    Case "115"
                        sErrorText = "Amount to be transferred is not equal to the total invoice amount"
                    Case "116"
                        sErrorText = "Amount receivable Or payable Is missing"
                    Case "122"
                        sErrorText = "Missing valid reference"
                    Case "123"
                        sErrorText = "Remittance information missing"
                    Case "130"
                        sErrorText = "Interchange is a duplicate"
                    Case "131"
                        sErrorText = "Authorization cancelled by the bank"
                    Case "132"
                        sErrorText = "Authorization cancelled by the payer"
                    Case "133"
                        sErrorText = "Account type not approved"
                    Case "135"
                        sErrorText = "Incorrect information on account or account holder"
                    Case "136"
                        sErrorText = "Authorization cancelled by the ACH"
                    Case "137"
                        sErrorText = "Cancelled by the ACH due to unanswered bank query"
                    Case "140"
                        sErrorText = "Authorization has already been entered into the ACH's directory"
                    Case "141"
                        sErrorText = "Revocation of cancellation of an authorization"
                    Case "142"
                        sErrorText = "Incorrect or missing personal identification no."
                    Case "143"
                        sErrorText = "Incorrect or missing payer no."
                    Case "144"
                        sErrorText = "Incorrect maximum amount"
                    Case "145"
                        sErrorText = "Incorrect recipient bankgiro no."
                    Case "146"
                        sErrorText = "Recipient bankgiro no. is missing"
                    ' Case-insensitive here too, so a lowercase "zzz" from a file gives the same
                    ' text as "ZZZ".
                    Case "ZZZ"
                        sErrorText = "Mutually defined indicator."
                    ' Fallback for unlisted codes. It matches the other table's fallback word for
                    ' word, so callers cannot tell from this text which branch ran.
                    Case Else
                        sErrorText = "Unknown error. Please contact the sender."
                End Select

        End Select

        ' Assigning to the function name sets the return value. By this point sErrorText has been
        ' set on every path, because each inner Select Case and the outer Select Case all end in
        ' Case Else.
        BANSTAStatusTxts = sErrorText

    End Function

End Module
