Option Strict Off
Option Explicit On

Module ClientOCRsplit

    ''' <summary>
    ''' Index constants 0 to 4, one position for each field.
    ''' </summary>
    Public Const cCLIENTNO As Short = 0
    Public Const cNAME As Short = 1
    Public Const cSTART As Short = 2
    Public Const cLENGTH As Short = 3
    Public Const cVALUE As Short = 4

    Public bOCRSplitStatus As Boolean
    Private aClientsArray(,) As Object
    Private frmClientOCRsplit As frmClientOCRsplit

End Module
