''' <summary>
''' A cascading picker dialog in which each selection narrows the next list from oas_dttheader.
''' Picking a user fills the company list, picking a company fills the type list, and picking a type
''' fills the dataset list. Each pick stores its text in a private field that the caller reads
''' through the Get functions once the form hides. All queries go through one DAL object, so
''' SetConnection must be called before the user picks anything. OK and Cancel only set bContinue
''' and hide the form.
''' </summary>
Friend Class frmCoda
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Shared by all three queries and Nothing until SetConnection runs; a selection made before
    ''' then fails inside the Try and shows as a message box.
    ''' </summary>
    Private oCodaDAL As valdeNia.DAL = Nothing

    ' Possible return-values from form
    Private sMySQL As String
    Private sUsrCode As String
    Private scmpCode As String
    Private spcmCode As String
    Private sprlcode As String

    ''' <summary>
    ''' True after OK and False after Cancel; closing the form any other way leaves it at its
    ''' previous value.
    ''' </summary>
    Public bContinue As Boolean

    ''' <summary>
    ''' Each of these getters returns Nothing until its combo box has had a non-empty selection, or
    ''' after a new user selection resets the code.
    ''' </summary>
    Function GetUsrCode() As String
        GetUsrCode = sUsrCode
    End Function
    Function GetcmpCode() As String
        GetcmpCode = scmpCode
    End Function
    Function GetpcmCode() As String
        GetpcmCode = spcmCode
    End Function
    Function GetprlCode() As String
        GetprlCode = sprlcode
    End Function

    Private Sub cmbUser_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbUser.SelectedIndexChanged
        Try

            ' Get User
            If vb_Utils.EmptyString(cmbUser.Text) = False Then

                sUsrCode = cmbUser.Text
                ' Single quotes are doubled so the value stays one SQL literal; for example, AB'C
                ' is sent as 'AB''C'.
                sMySQL = "SELECT DISTINCT cmpcode FROM oas_dttheader WHERE usrcode='" & Replace(sUsrCode, "'", "''") & "'"

                oCodaDAL.SQL = sMySQL

                If oCodaDAL.Reader_Execute() Then
                    cmbCompany.Items.Clear()
                    ' The company list is refilled here; the type and dataset lists and their
                    ' stored codes are cleared along with the company code.
                    cmbType.Items.Clear()
                    cmbDataset.Items.Clear()
                    scmpCode = Nothing
                    spcmCode = Nothing
                    sprlcode = Nothing
                    Do While oCodaDAL.Reader_ReadRecord
                        cmbCompany.Items.Add((oCodaDAL.Reader_GetString("cmpcode")))
                    Loop
                Else
                    ' The lists and codes are cleared only after a successful execute, so a failed
                    ' query leaves the earlier choices in place.
                    Throw New Exception(LRSCommon(45002) & oCodaDAL.ErrorMessage)
                End If

            End If

        Catch ex As Exception
            MsgBox("Function: cmbUser_SelectedIndexChanged" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub
    Private Sub cmbCompany_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbCompany.SelectedIndexChanged

        Try

            ' Get Company
            If vb_Utils.EmptyString(cmbCompany.Text) = False Then

                scmpCode = cmbCompany.Text

                ' The user code stored by the user selection is combined with the company code
                ' here, so the user must be chosen first.
                sMySQL = "SELECT DISTINCT pcmcode FROM oas_dttheader WHERE usrcode='"
                sMySQL = sMySQL & Replace(sUsrCode, "'", "''") & "' AND cmpcode = '" & Replace(scmpCode, "'", "''") & "'"

                oCodaDAL.SQL = sMySQL

                If oCodaDAL.Reader_Execute() Then
                    ' Only the type list is refilled; the dataset list, spcmCode and sprlcode keep
                    ' their earlier values until a new type or dataset is picked.
                    cmbType.Items.Clear()
                    Do While oCodaDAL.Reader_ReadRecord
                        cmbType.Items.Add((oCodaDAL.Reader_GetString("pcmcode")))
                    Loop
                Else
                    Throw New Exception(LRSCommon(45002) & oCodaDAL.ErrorMessage)
                End If

            End If

        Catch ex As Exception
            MsgBox("Function: cmbCompany_SelectedIndexChanged" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub
    Private Sub cmbType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbType.SelectedIndexChanged

        Try

            ' Get Type
            If vb_Utils.EmptyString(cmbType.Text) = False Then

                spcmCode = cmbType.Text

                ' Unlike the two queries above, this one has no DISTINCT, so a prlcode found on
                ' several rows is listed once per row.
                sMySQL = "SELECT prlcode FROM oas_dttheader WHERE usrcode='"
                sMySQL = sMySQL & Replace(sUsrCode, "'", "''") & "' AND cmpcode = '" & Replace(scmpCode, "'", "''")
                sMySQL = sMySQL & "' AND pcmcode = '" & Replace(spcmCode, "'", "''") & "'"

                oCodaDAL.SQL = sMySQL

                If oCodaDAL.Reader_Execute() Then
                    cmbDataset.Items.Clear()
                    Do While oCodaDAL.Reader_ReadRecord
                        cmbDataset.Items.Add((oCodaDAL.Reader_GetString("prlcode")))
                    Loop
                Else
                    Throw New Exception(LRSCommon(45002) & oCodaDAL.ErrorMessage)
                End If

            End If
        Catch ex As Exception
            MsgBox("Function: cmbType_SelectedIndexChanged" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub

    Private Sub cmbDataset_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbDataset.SelectedIndexChanged

        ' Get Dataset
        If vb_Utils.EmptyString(cmbDataset.Text) = False Then
            ' This is the only place sprlcode is set; an empty selection keeps the previous value.
            sprlcode = cmbDataset.Text
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        bContinue = False
        ' Hiding rather than closing keeps the instance and its fields alive, so the Get functions
        ' still work after the dialog returns.
        Me.Hide()

    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        bContinue = True
        Me.Hide()

    End Sub
    Private Sub frmCoda_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        FormLRSCaptions(Me)
    End Sub

    ''' <summary>
    ''' Only stores the reference and sets no return value, so callers get Nothing back.
    ''' </summary>
    Public Function SetConnection(ByRef DAL As valdeNia.DAL) As Object
        oCodaDAL = DAL
    End Function
End Class
