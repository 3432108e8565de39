Option Strict Off

Imports System.Windows.Forms
Friend Class Progress
    WithEvents oBabel As valdeNia.BabelFile

    ''' <summary>
    ''' Assigning to the WithEvents field hooks this file's ProgressUpdated and unhooks any earlier
    ''' one. Always returns True.
    ''' </summary>
    Friend Function SetImportObject(ByRef oImportObject As valdeNia.BabelFile) As Boolean

        oBabel = oImportObject
        SetImportObject = True

    End Function

    ''' <summary>
    ''' Maps the file percentage into the import share of the bar. For example, start 20, share 50
    ''' and 40% gives 40. CShort rounds half to even.
    ''' </summary>
    Public Sub oBabel_ProgressUpdated(ByVal dblProgressPercentage As Double) Handles oBabel.ProgressUpdated

        'Transfer the progress on the File I/O object to the PelnoVik Progress object
        'Update the Progress

        Call ProgressPos(CShort(frmProgress.iStartPointImport + frmProgress.iProgImport * dblProgressPercentage / 100))

    End Sub
End Class
