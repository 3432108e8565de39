' Runs a modal dialog that edits sequence numbers for the file setups of a profile and returns the
' dialog's Status. A caller sets Profile and Filesetup_ID and calls Start, or calls SequenceChange
' directly. A non-zero setup ID selects wizard mode: the profile list is hidden and the grid is
' filled for that one setup. A zero ID scans every file setup in the profile and lists the ones
' that qualify. The form is held in a shared field so that PrepareSequenceSpread can add columns
' to its grid before it is shown.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

<System.Runtime.InteropServices.ProgId("Sequence_NET.Sequence")> Public Class Sequence
	
    Private oProfile As valdeNia.Profile

    ''' <summary>
    ''' Zero means no setup was chosen, and Start then runs SequenceChange in list mode.
    ''' </summary>
    Private iFileSetup_ID As Short
	
    Private bCalledFromWizard As Boolean

    ''' <summary>
    ''' Shared, so every instance uses one form reference, and each SequenceChange call replaces it
    ''' with a new form.
    ''' </summary>
    Private Shared frmSeq As frmSequence

    Public WriteOnly Property Filesetup_ID() As Short
        Set(ByVal Value As Short)
            iFileSetup_ID = Value
        End Set
    End Property
    Public Property Profile() As valdeNia.Profile
        Get
            Profile = oProfile
        End Get
        Set(ByVal Value As valdeNia.Profile)
            oProfile = Value
        End Set
    End Property
	
    Public Sub Class_Initialize_Renamed()
        MonoDialogs.Watch()
        If (vb_Utils.RunTime()) Then
        Else
        End If
        iFileSetup_ID = 0
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Public Function Start() As Boolean
        Start = SequenceChange(oProfile, iFileSetup_ID)
    End Function
    ''' <summary>
    ''' A non-zero iFSetup_ID overwrites the stored setup ID and turns on wizard mode. Zero keeps
    ''' the stored ID and runs list mode.
    ''' </summary>
    Public Function SequenceChange(ByRef oP As Object, ByRef iFSetup_ID As Short) As Boolean
        Dim oFileSetup As valdeNia.FileSetup
        Dim sNames(,) As String
        Dim iCounter As Short
        Dim iNoOfProfiles As Short
        Dim bOK As Boolean

        If iFSetup_ID <> 0 Then
            iFileSetup_ID = iFSetup_ID
            bCalledFromWizard = True
        Else
            bCalledFromWizard = False
        End If

        oProfile = oP

        ' Holds the index of the last filled column of sNames, so -1 means no setup has qualified
        ' yet.
        iNoOfProfiles = -1
        ReDim sNames(1, 0)

        frmSeq = New frmSequence
        frmSeq.CalledFromWizard = bCalledFromWizard
        frmSeq.FileSetup_ID = iFileSetup_ID
        frmSeq.Profile = oProfile

        '***************FormText***************************
        '60105 - Filesequence
        frmSeq.Text = LRS(60105)
        '60106<>Fil
        frmSeq.optSequenceFromFile.Text = LRS(60106)
        '60107<>Profil
        frmSeq.optSequencePrFile.Text = LRS(60107)
        '60108<>Klient
        frmSeq.optSequencePrClient.Text = LRS(60108)
        '60109<>Velg en profil og en indeksfil:
        frmSeq.lblSelectProfile.Text = LRS(60109)
        '60110<>Velg en indeksfil:
        frmSeq.lblFileSequence.Text = LRS(60110)
        '55002-Ferdig
        frmSeq.cmdCancel.Text = LRS(55002)

        '**********************************************

        frmSeq.gridClients.Visible = False

        If Not bCalledFromWizard Then

            For Each oFileSetup In oProfile.FileSetups
                bOK = False
                ' A setup qualifies if its Enum_ID is one of six listed values, it has an output
                ' file name, and it is not from an accounting system. Other setups can still
                ' qualify through the two branches below.
                If (oFileSetup.Enum_ID = 71 Or oFileSetup.Enum_ID = 4 Or oFileSetup.Enum_ID = 33 Or oFileSetup.Enum_ID = 8 Or oFileSetup.Enum_ID = 502 Or oFileSetup.Enum_ID = 506) And oFileSetup.FileNameOut1 <> "" And oFileSetup.FromAccountingSystem = False Then
                    ' Sjekk om det er BBSCAN eller OCR Danske Bank eller ....
                    bOK = True
                ElseIf oFileSetup.Enum_ID = 1037 And oFileSetup.FileNameOut1 <> "" Then
                    ' Sequence nr in; Filename out, ie outputsequence is used as input
                    bOK = True
                    ' These settings apply to the whole form, so one qualifying 1037 setup changes
                    ' the text box for every entry in the list.
                    frmSeq.txtSequenceNumber.MaxLength = 8
                    frmSeq.txtSequenceNumber.Width = VB6.TwipsToPixelsX(1000)
                ElseIf oFileSetup.TreatSpecial = "UTLEIEMEGLEREN" Then
                    bOK = True
                End If

                If bOK Then
                    iNoOfProfiles = iNoOfProfiles + 1
                    ' Resize array:
                    ReDim Preserve sNames(1, iNoOfProfiles)
                    sNames(0, iNoOfProfiles) = oFileSetup.ShortName
                    ' Row 1 keeps FileSetupOut as text so the loop below can use it as an index
                    ' into FileSetups.
                    sNames(1, iNoOfProfiles) = (oFileSetup.FileSetupOut)
                End If
            Next oFileSetup


            If iNoOfProfiles > -1 Then
                ' Erstatt ShortName med originalnavn:
                For iCounter = 0 To UBound(sNames, 2) Step 1
                    ' Replaces each listed name with that of the setup FileSetupOut points to. For
                    ' example, an entry whose FileSetupOut is "3" is shown as
                    ' FileSetups(3).ShortName.
                    oFileSetup = oProfile.FileSetups(Val((sNames(1, iCounter))))
                    sNames(0, iCounter) = oFileSetup.ShortName
                Next iCounter
            End If


            ' Fyll lstProfiles eller sNames()
            If iNoOfProfiles < 0 Then
                ' Ingen profiler med utformat filnavn finnes
                MsgBox((LRS(60111)), MsgBoxStyle.Information)
            Else

                PrepareSequenceSpread()

                frmSeq.lstProfiles.Items.Clear()
                For iCounter = 0 To iNoOfProfiles Step 1
                    frmSeq.lstProfiles.Items.Add((sNames(0, iCounter)))
                Next iCounter

                ' Two or more entries (an index above 0) leave the list for the user to pick from.
                ' A single entry disables the list and enables the sequence box and OK at once.
                If iNoOfProfiles > 0 Then
                    frmSeq.lstProfiles.Enabled = True
                    frmSeq.bFormLoaded = True
                Else
                    frmSeq.lstProfiles.Enabled = False
                    frmSeq.lblFileSequence.Enabled = True
                    frmSeq.txtSequenceNumber.Enabled = True
                    frmSeq.cmdOK.Enabled = True
                End If
            End If

        Else
            '  Called from the Setup-Wizard.
            ' Setup-wizard have a setup to copy from

            PrepareSequenceSpread()

            frmSeq.lstProfiles.Visible = False
            frmSeq.lblSelectProfile.Visible = False

            frmSeq.cmdOK.Enabled = True

            ' Fill spread
            frmSeq.FillSpreadSequence()

            ' In wizard mode the ID must exist in FileSetups, because Item is called on it
            ' directly.
            oFileSetup = oProfile.FileSetups.Item(iFileSetup_ID)

        End If

        ' After the "no profiles" message in list mode, the dialog is skipped and the function
        ' returns False.
        If (iNoOfProfiles > -1 Or bCalledFromWizard) Then
            If Not bCalledFromWizard Then
                If frmSeq.lstProfiles.Items.Count > 0 Then
                    ' Selecting the first entry lets the form's own selection handling load that
                    ' setup before the dialog opens.
                    frmSeq.lstProfiles.SelectedIndex = 0
                End If
            End If

            frmSeq.ShowDialog()

            ' Status is read before Close and Dispose, so the form's result is still available.
            SequenceChange = frmSeq.Status
            frmSeq.Close()
            frmSeq.Dispose()
        Else
            SequenceChange = False
        End If

    End Function
	
    Private Function PrepareSequenceSpread() As Boolean
        Dim oColumn As System.Windows.Forms.DataGridViewTextBoxColumn

        ' Adds two text columns, one for the new sequence and one for the file sequence. The sheet
        ' widths 14 and 8 are converted into grid widths.
        With frmSeq.gridClients
            .ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            .AllowUserToAddRows = False
            .RowHeadersVisible = False
            .BorderStyle = Windows.Forms.BorderStyle.None
            .BackgroundColor = System.Drawing.Color.White
            ' New sequence for import and export
            oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
            oColumn.HeaderText = LRS(60028)
            oColumn.Width = WidthFromSpreadToGrid(14)
            .Columns.Add(oColumn)

            oColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
            oColumn.HeaderText = LRS(60105)
            oColumn.Width = WidthFromSpreadToGrid(8)
            .Columns.Add(oColumn)

        End With

    End Function
End Class
