' Declares shared fields that the other parts of this partial module use.
Option Strict Off
Option Explicit On


Partial Module WriteTBIXML
    Private oFs As Scripting.FileSystemObject
    Private oBabel As BabelFile
    Private oBatch As Batch

    ''' <summary>
    ''' Upper bounds 5 and 0 give six rows and one column.
    ''' </summary>
    Private aErrorArray(,) As Object = New Object(5, 0) {}

End Module
