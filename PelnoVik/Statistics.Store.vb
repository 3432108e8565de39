Option Strict Off
Option Explicit On

Partial Module Statistics
    ''' <summary>
    ''' Adds the gathered rows to the Statistics table, one row per column of aStatistics as
    ''' Statistics_UpdateArray fills it (1 the client number, 2 the type, 4 the date, 5 payments,
    ''' 6 invoices, 7 the amount, 8 proposed, 9 finally matched, 11 the kind of update), which
    ''' report 952 sums.
    ''' </summary>
    Private Function Statistics_StoreArray(ByRef aStatistics(,) As String) As Boolean
        Dim i As Integer

        Using oConnection As New System.Data.OleDb.OleDbConnection(FindBBConnectionString())
            oConnection.Open()
            For i = 0 To UBound(aStatistics, 2)
                Using oCommand As New System.Data.OleDb.OleDbCommand("INSERT INTO [Statistics] (Date_Run, Type, InfoType, NoOfPayments, NoOfInvoices, Amount, Proposed, Finally, ClientNo) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)", oConnection)
                    oCommand.Parameters.AddWithValue("@Date_Run", aStatistics(4, i))
                    oCommand.Parameters.AddWithValue("@Type", aStatistics(2, i))
                    oCommand.Parameters.AddWithValue("@InfoType", aStatistics(11, i))
                    oCommand.Parameters.AddWithValue("@NoOfPayments", CInt(Val(aStatistics(5, i))))
                    oCommand.Parameters.AddWithValue("@NoOfInvoices", CInt(Val(aStatistics(6, i))))
                    oCommand.Parameters.AddWithValue("@Amount", Val(aStatistics(7, i)))
                    oCommand.Parameters.AddWithValue("@Proposed", aStatistics(8, i))
                    oCommand.Parameters.AddWithValue("@Finally", aStatistics(9, i))
                    oCommand.Parameters.AddWithValue("@ClientNo", aStatistics(1, i))
                    oCommand.ExecuteNonQuery()
                End Using
            Next i
        End Using
        Return True

    End Function
End Module
