' Sets the Exported flag on every payment in every batch of every file in the given collection,
' then reports 1.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports valdeNia


Partial Module AutoMatch
    Function MarkAllPaymentsAsExported(ByRef oBabelFiles As valdeNia.BabelFiles) As Short
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' The flag is set on the payment objects themselves, so the callers'
                    ' collection sees the change.
                    oPayment.Exported = True
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' The function returns 1 even when the collection or its batches are empty.
        MarkAllPaymentsAsExported = 1

    End Function


End Module
