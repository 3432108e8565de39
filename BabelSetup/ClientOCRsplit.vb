Option Strict Off
Option Explicit On

''' <summary>
''' Collects each distinct client number in a profile into a module-level array, shows the clients
''' in a grid dialog where the KID start, length and value can be edited, and writes confirmed
''' values back to every client entry with that number. The array's first dimension holds one field
''' per index constant, and clients grow along the second dimension. The form and the status flag
''' are module-level. Whatever bOCRSplitStatus holds when the dialog closes decides whether anything
''' is written back.
''' </summary>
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

    ''' <summary>
    ''' Lists every client of the profile once, by client number, with the KID start, length and
    ''' value that split a file per client, and lets the user change them. On save every client
    ''' entry with that number takes the values and is marked changed for the profile's save.
    ''' Returns True when something was saved.
    ''' </summary>
    Public Function SplitSetup(ByVal oProfile As valdeNia.Profile) As Boolean
        Dim oFilesetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim iCount As Integer = -1
        Dim i As Integer

        ' The first dimension stays fixed at five fields because ReDim Preserve can only grow the
        ' last dimension. With no clients, iCount stays -1 and slot 0 is never read.
        ReDim aClientsArray(4, 0)
        For Each oFilesetup In oProfile.FileSetups
            For Each oClient In oFilesetup.Clients
                For i = 0 To iCount
                    If aClientsArray(cCLIENTNO, i) = oClient.ClientNo Then Exit For
                Next i
                ' When the search finds no match, the loop ends with i = iCount + 1, so the number
                ' is new. Client numbers 10, 20, 10 give two rows.
                If i > iCount Then
                    iCount = iCount + 1
                    ReDim Preserve aClientsArray(4, iCount)
                    aClientsArray(cCLIENTNO, iCount) = oClient.ClientNo
                    aClientsArray(cNAME, iCount) = oClient.Name
                    aClientsArray(cSTART, iCount) = oClient.KIDStart
                    aClientsArray(cLENGTH, iCount) = oClient.KIDLength
                    aClientsArray(cVALUE, iCount) = oClient.KIDValue
                End If
            Next oClient
        Next oFilesetup

        bOCRSplitStatus = False
        frmClientOCRsplit = New frmClientOCRsplit
        frmClientOCRsplit.Text = LRS(60121)
        frmClientOCRsplit.lblStart.Text = LRS(60115)
        frmClientOCRsplit.lblLength.Text = LRS(60116)
        frmClientOCRsplit.lblValue.Text = LRS(60117)
        frmClientOCRsplit.cmdCancel.Text = LRS(55002)
        frmClientOCRsplit.cmdSave.Text = LRS(55011)
        With frmClientOCRsplit.gridClients
            .AllowUserToAddRows = False
            .RowHeadersVisible = False
            .Columns.Add("ClientNo", LRS(60034))
            .Columns.Add("Name", LRS(60028))
            .Columns.Add("Start", LRS(60118))
            .Columns.Add("Length", LRS(60119))
            .Columns.Add("Value", LRS(60120))
            ' The columns are added in the same order as the array fields, so the index constants
            ' also address the grid columns.
            .Columns(cCLIENTNO).ReadOnly = True
            .Columns(cNAME).ReadOnly = True
            For i = 0 To iCount
                .Rows.Add(aClientsArray(cCLIENTNO, i), aClientsArray(cNAME, i), aClientsArray(cSTART, i), aClientsArray(cLENGTH, i), aClientsArray(cVALUE, i))
            Next i
        End With

        frmClientOCRsplit.ShowDialog()

        If bOCRSplitStatus Then
            For i = 0 To iCount
                ' Grid row i is read back as array row i, the order in which the rows were added.
                ' Val turns empty or non-numeric text into 0, and "12abc" into 12. CShort throws
                ' on a value outside Short range.
                aClientsArray(cSTART, i) = CShort(Val(frmClientOCRsplit.gridClients.Rows(i).Cells(cSTART).Value))
                aClientsArray(cLENGTH, i) = CShort(Val(frmClientOCRsplit.gridClients.Rows(i).Cells(cLENGTH).Value))
                ' Appending "" turns an empty cell's Nothing into a string before Trim.
                aClientsArray(cVALUE, i) = Trim(frmClientOCRsplit.gridClients.Rows(i).Cells(cVALUE).Value & "")
            Next i
            For Each oFilesetup In oProfile.FileSetups
                For Each oClient In oFilesetup.Clients
                    For i = 0 To iCount
                        ' Every FileSetup is scanned, so each entry with a matching number gets
                        ' the values. Its parents are marked ChangeUnder.
                        If aClientsArray(cCLIENTNO, i) = oClient.ClientNo Then
                            oClient.KIDStart = aClientsArray(cSTART, i)
                            oClient.KIDLength = aClientsArray(cLENGTH, i)
                            oClient.KIDValue = aClientsArray(cVALUE, i)
                            oClient.Status = valdeNia.Profile.CollectionStatus.Changed
                            oFilesetup.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                            oProfile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                            Exit For
                        End If
                    Next i
                Next oClient
            Next oFilesetup
        End If

        ' The result is set before the form is disposed and the module field is cleared.
        SplitSetup = bOCRSplitStatus
        frmClientOCRsplit.Dispose()
        frmClientOCRsplit = Nothing

    End Function

End Module
