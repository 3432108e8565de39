' Holds module-wide state for automatic matching: numeric codes for the kinds of match step,
' counters, several data-access handles that start as Nothing, and two flags. Every procedure of
' the module shares these fields, and their values persist between calls.
Option Strict Off
Option Explicit On

Imports valdeNia.DAL
Partial Module AutoMatch

    Private lKCounter As Integer

    Public Const MATCH_UniqueInvoice As Short = 1
    Public Const MATCH_UniqueCustomer As Short = 2
    Public Const MATCH_SpecialMatch As Short = 3
    Public Const MATCH_UpdateERP As Short = 5
    Public Const MATCH_AddVoucherNo As Short = 6
    Public Const MATCH_AddInfoOnPayment As Short = 7
    Public Const MATCH_CheckUniqueERPID As Short = 8
    Public Const MATCH_RetrieveAllFromERPSQL As Short = 9
    Public Const MATCH_RunSQLAfterMatching As Short = 10
    ''' <summary>
    ''' 101 and 103 are 1 and 3 plus 100, paired by name with the single-client codes.
    ''' </summary>
    Public Const MATCH_UniqueInvoiceAllClients As Short = 101
    Public Const MATCH_SpecialMatchAllClients As Short = 103
    Public Const MATCH_EvdarelCheckRole As Short = 201

    Private lMatchedRecordsAffected As Integer

    ''' <summary>
    ''' Each handle must be assigned before use, since it starts unset.
    ''' </summary>
    Private oMyERPDal As valdeNia.DAL = Nothing
    Private oMyERPDal1 As valdeNia.DAL = Nothing
    Private oMyERPDal2 As valdeNia.DAL = Nothing
    Private oMyERPDal3 As valdeNia.DAL = Nothing
    Private oMyERPDal4 As valdeNia.DAL = Nothing
    Private oMyERPDal5 As valdeNia.DAL = Nothing
    Private oMyBBDal As valdeNia.DAL = Nothing
    Private bOdinDoubleMatchInitiated As Boolean = False

    ''' <summary>
    ''' Unlike the flag above, this one starts as True.
    ''' </summary>
    Private bCheckMatchingTotals As Boolean = True

End Module
