' Shows or hides address controls and bank labels in two payment group headers each time one is
' formatted, depending on whether the bound text or fields are empty according to EmptyString. The
' two handlers share no state, and each sets the visibility of every control it touches on every
' run, so a control hidden for one group is not left hidden for the next.
Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Partial Public Class rp_603_AML_Report
    Inherits DataDynamics.ActiveReports.ActiveReport

    Private Sub grPaymentHeader_Format(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles grPaymentHeader.Format

        ' #########################################################
        ' SCT (grPaymentHeader) Format
        ' #########################################################

        With Me
            If EmptyString(.txtE_City.Text) Then
                ' Show address line 3
                .txtE_Adr3.Location = New PointF(0, 0.45)
                .txtE_Adr3.Visible = True
                .txtE_Zip.Visible = False
                .txtE_City.Visible = False
            Else
                ' Print Zip and City
                .txtE_Adr3.Visible = False
                ' Both are set visible again because a previous group may have hidden them.
                .txtE_Zip.Visible = True
                .txtE_City.Visible = True
            End If

        End With

    End Sub

    Private Sub grPaymentInternationalHeader_Format(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles grPaymentInternationalHeader.Format

        ' #########################################################
        ' SCT International (grPaymentInternationalHeader) Format
        ' #########################################################
        Dim fld As DataDynamics.ActiveReports.Field

        With Me
            ' Control field
            .lblBankInfo.Visible = True
            fld = .Fields("BANK_Name")
            If EmptyString(fld.Value) Then
                fld = .Fields("BANK_Adr1")
                If EmptyString(fld.Value) Then
                    fld = .Fields("Bank_SWIFTCode")
                    If EmptyString(fld.Value) Then
                        .lblBankInfo.Visible = False
                    End If
                End If
            End If


            ' Each label below follows its own field: hidden when the field is empty, shown
            ' otherwise.
            fld = .Fields("Bank_SWIFTCode")
            If EmptyString(fld.Value) Then
                .lblBank_SWIFTCode.Visible = False
            Else
                .lblBank_SWIFTCode.Visible = True
            End If

            fld = .Fields("BANK_BranchNo")
            If EmptyString(fld.Value) Then
                .lblBank_BranchNo.Visible = False
            Else
                .lblBank_BranchNo.Visible = True
            End If

            fld = .Fields("BANK_SWIFTCodeCorrBank")
            If EmptyString(fld.Value) Then
                .lblBANK_SWIFTCodeCorrBank.Visible = False
            Else
                .lblBANK_SWIFTCodeCorrBank.Visible = True
            End If

        End With

    End Sub

End Class
