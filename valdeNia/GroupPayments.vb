Option Compare Text
Option Strict Off
Option Explicit On


''' <summary>
''' Marks the unexported payments of one batch that match the first unexported payment on the chosen
''' criteria. It sets SpecialMark on them and totals their amounts. Batch must be set before any
''' member that reads it.
''' </summary>
<System.Runtime.InteropServices.ProgId("GroupPayments_NET.GroupPayments")> Public Class GroupPayments

    Private oBatch As Batch
    Private oPayment As Payment

    Private bGroupCrossBorderPayments As Boolean
    Private bGroupPriorityPayments As Boolean
    Private bGroupByI_Account As Boolean
    Private bGroupByDate_Payment As Boolean
    Private bGroupByPaycode As Boolean
    Private bGroupByIntraCompany As Boolean
    Private bGroupByPayType As Boolean
    Private bGroupByCurrency As Boolean
    Private bGroupBySEPA As Boolean
    Private bGroupByISO20022Check As Boolean
    Private bMovePaymentsDueToToday As Boolean

    Private nMON_InvoiceAmount As Double
    Private nMON_TransferredAmount As Double


    Private bGroupingExists As Boolean

    Private bGroupByFIK As Boolean
    Private bDoNotGroup As Boolean = False

    Public WriteOnly Property MovePaymentsDueToToday() As Boolean
        Set(ByVal Value As Boolean)
            bMovePaymentsDueToToday = Value
        End Set
    End Property
    Public WriteOnly Property GroupCrossBorderPayments() As Boolean
        Set(ByVal Value As Boolean)
            bGroupCrossBorderPayments = Value
        End Set
    End Property
    Public WriteOnly Property GroupPriorityPayments() As Boolean
        Set(ByVal Value As Boolean)
            bGroupPriorityPayments = Value
        End Set
    End Property
    Public WriteOnly Property DoNotGroup() As Boolean
        Set(ByVal Value As Boolean)
            bDoNotGroup = Value
        End Set
    End Property
    ''' <summary>
    ''' An empty batch reports True.
    ''' </summary>
    Public ReadOnly Property AllPaymentsMarkedAsExported() As Boolean
        Get
            ' XNET 22.09.2014
            ' Special property to check if all payments in Batch are marked as exported
            ' ---------------------------------------------------------------------------------
            AllPaymentsMarkedAsExported = True
            For Each oPayment In oBatch.Payments
                If Not oPayment.Exported Then
                    AllPaymentsMarkedAsExported = False
                    Exit For
                End If
            Next oPayment

        End Get
    End Property
    Public WriteOnly Property Batch() As Batch
        Set(ByVal Value As Batch)
            oBatch = Value
        End Set
    End Property
    Public ReadOnly Property MON_InvoiceAmount() As Double

        Get
            MON_InvoiceAmount = nMON_InvoiceAmount

        End Get

    End Property

    Public ReadOnly Property MON_TransferredAmount() As Double

        Get
            MON_TransferredAmount = nMON_TransferredAmount

        End Get

    End Property

    ''' <summary>
    ''' Earlier marks are not cleared here, so call RemoveSpecialMark first when re-marking. Only
    ''' Exported excludes a payment, so the same first payment is chosen again unless it has been
    ''' marked exported in between.
    ''' </summary>
    Public Function MarkIdenticalPayments(Optional ByVal bChangeImportedDataToDefaults As Boolean = True) As Integer
        ' XNET 15.11.2010 - Added check for Priority
        ' XNET 24.10.2011 - new parameter bChangeImportedDataToDefaults to avoid changing Variables when only being called for SpecialMark;
        ' P13190 XNET 15.02.2013 - Rewritten the methode to allow big files(bigger than2GB, like 2,7 GB)
        '                       As it is now we set bGroupingExists = True if we have sett one of the grouping-parameters,
        '                       in this case we group all payments and then mark the ones which are identical with
        '                       the first not set payment.
        '                       If the user has opted OUT of grouping at all, then we just go through the payments, and mark
        '                       each payment wuth "SpecialMark = True", but with a maximum of 9998 payments.
        '                       This means that there is a maximum of 9999 payments in a batch(this was the same
        '                       as we did before).

        Dim bStartPayments As Boolean
        Dim bIdentical As Boolean
        Dim sI_Account As String
        Dim sDate_Payment As String
        Dim sPayCode As String
        Dim bToOwnAccount As Boolean
        Dim sPayType As String
        Dim bSEPA As Boolean
        Dim sMONinvoice As String
        Dim sMONTransfer As String
        Dim bIdenticalFIK As Boolean
        Dim bIdenticalISO20022 As Boolean
        Dim iCounter As Integer

        bStartPayments = False
        sI_Account = ""
        sDate_Payment = ""
        sPayCode = ""
        bToOwnAccount = False
        ' Totals are reset on each call and only build up in the grouping branch. With no criteria
        ' set, they stay 0.
        nMON_InvoiceAmount = 0
        nMON_TransferredAmount = 0
        iCounter = 0

        ' bGroupingExists is False until SetGroupingParameters sets a criterion, so without that
        ' call every unexported payment is marked, up to 9998. DoNotGroup,
        ' GroupCrossBorderPayments and GroupPriorityPayments are not checked in this branch.
        If bGroupingExists = False Then
            '20022015: If we do not have any grouping at all
            ' Mark all payments not yet exported, as long as we do not have too many payments in Batch
            For Each oPayment In oBatch.Payments
                If Not oPayment.Exported Then
                    oPayment.SpecialMark = True
                    iCounter += 1
                    If iCounter >= 9998 Then Exit For
                End If
            Next oPayment
        Else
            For Each oPayment In oBatch.Payments
                If Not oPayment.Exported Then
                    ' The first unexported payment in collection order defines the group. Its
                    ' values are captured after its date may have been moved.
                    If Not bStartPayments Then
                        'First transfered payment found - assign values for comparison

                        sI_Account = oPayment.I_Account 'Company's account no.
                        If bChangeImportedDataToDefaults = True Then
                            'XNET 24.10.2011 - Added If for Changedata
                            If oPayment.DATE_Payment < Format(Now, "yyyyMMdd") Then
                                oPayment.DATE_Payment = Format(Now, "yyyyMMdd")
                            End If
                        End If
                        sDate_Payment = oPayment.DATE_Payment
                        sPayCode = oPayment.PayCode
                        bToOwnAccount = oPayment.ToOwnAccount
                        sPayType = oPayment.PayType
                        sMONinvoice = oPayment.MON_InvoiceCurrency
                        sMONTransfer = oPayment.MON_TransferCurrency
                        bSEPA = oPayment.IsSEPA
                        ' This is evaluated for the first payment even when bGroupByISO20022Check
                        ' is off. The E_Account and Cheque rewrite inside IsISO20022Check
                        ' therefore always happens for this payment.
                        bIdenticalISO20022 = IsISO20022Check(oPayment)

                        ' The first payment is marked but not counted, so a grouped batch holds at
                        ' most 9999 payments: this one plus 9998 matches.
                        oPayment.SpecialMark = True
                        nMON_InvoiceAmount = nMON_InvoiceAmount + oPayment.MON_InvoiceAmount
                        nMON_TransferredAmount = nMON_TransferredAmount + oPayment.MON_TransferredAmount
                        bIdenticalFIK = vb_Utils.IsFIK(oPayment.PayCode)

                        ' A cross-border payment with GroupCrossBorderPayments off, a priority
                        ' payment with GroupPriorityPayments off, or DoNotGroup ends the loop
                        ' here. The batch then holds only this payment.
                        bStartPayments = True
                        'XNET 01.03.2011 part of correction
                        If bGroupCrossBorderPayments = False And oPayment.PayType = "I" Then Exit For
                        ' If the user has opted not to group Priority payments
                        If bGroupPriorityPayments = False And oPayment.Priority Then
                            Exit For
                        End If
                        If bDoNotGroup Then Exit For

                    Else

                        ' Such payments are left unmarked. They are neither compared nor counted.
                        If bGroupCrossBorderPayments = False And oPayment.PayType = "I" Then
                            ' If the user has opted not to group cross border ++
                            ' Don't mark payment if it's "Internasjonal"
                            ' FIX XNET 01.03.2011
                            ' Only group the actual payment
                        Else
                            'XNET 07-11-2011
                            If bGroupPriorityPayments = False And oPayment.Priority Then
                                ' If the user has opted not to group Priority payments
                                ' Don't mark payment if it's Priority
                                ' June 2017, must be like this....
                            Else
                                bIdentical = True

                                ' Option Compare Text makes these string comparisons
                                ' case-insensitive, so values differing only in case count as
                                ' identical.
                                If bGroupByI_Account Then
                                    If sI_Account <> oPayment.I_Account Then
                                        bIdentical = False
                                    End If
                                End If

                                If bGroupByDate_Payment Then
                                    ' This date rewrite runs before the comparison, even for
                                    ' payments that end up unmarked on other criteria.
                                    If bChangeImportedDataToDefaults Then
                                        'XNET 24.10.2011 - Added If for ChangeData
                                        If oPayment.DATE_Payment < Format(Now, "yyyyMMdd") Then
                                            oPayment.DATE_Payment = Format(Now, "yyyyMMdd")
                                        End If
                                    End If
                                    If sDate_Payment <> oPayment.DATE_Payment Then
                                        bIdentical = False
                                    End If
                                End If

                                If bGroupByPaycode Then
                                    If sPayCode <> oPayment.PayCode Then
                                        bIdentical = False
                                    End If
                                End If

                                If bGroupByIntraCompany Then
                                    If bToOwnAccount <> oPayment.ToOwnAccount Then
                                        bIdentical = False
                                    End If
                                End If

                                If bGroupByPayType Then
                                    If sPayType <> oPayment.PayType Then
                                        bIdentical = False
                                    End If
                                End If

                                ' Both invoice and transfer currency must match.
                                If bGroupByCurrency Then
                                    If sMONinvoice <> oPayment.MON_InvoiceCurrency Then
                                        bIdentical = False
                                    End If

                                    If sMONTransfer <> oPayment.MON_TransferCurrency Then
                                        bIdentical = False
                                    End If
                                End If


                                If bGroupBySEPA Then
                                    If bSEPA <> oPayment.IsSEPA Then
                                        bIdentical = False
                                    End If
                                End If

                                If bGroupByISO20022Check Then
                                    ' IsISO20022Check may rewrite this payment's E_Account and
                                    ' Cheque. A repeat call still returns True, since E_Account is
                                    ' then empty.
                                    If bIdenticalISO20022 <> IsISO20022Check(oPayment) Then
                                        bIdentical = False
                                    End If
                                End If

                                If bGroupByFIK Then
                                    ' Only FIK versus non-FIK is compared, so two different FIK
                                    ' pay codes still match.
                                    If bIdenticalFIK <> vb_Utils.IsFIK(oPayment.PayCode) Then
                                        bIdentical = False
                                    End If
                                End If


                                If bIdentical Then
                                    oPayment.SpecialMark = True
                                    nMON_InvoiceAmount = nMON_InvoiceAmount + oPayment.MON_InvoiceAmount
                                    nMON_TransferredAmount = nMON_TransferredAmount + oPayment.MON_TransferredAmount
                                    iCounter = iCounter + 1
                                    ' Marking stops after 9998 matches, and later matching
                                    ' payments stay unmarked.
                                    If iCounter >= 9998 Then Exit For
                                End If
                            End If

                        End If
                    End If
                End If
            Next oPayment
        End If

    End Function
    ''' <summary>
    ''' Returns True for cheque payments. For payments other than PayType "I", it is also True when
    ''' E_Account is empty, PayCode is "160", or E_Account equals "00000000019". That last case sets
    ''' the payment to SendToPayer and clears E_Account.
    ''' </summary>
    Private Function IsISO20022Check(ByVal oPayment As Payment) As Boolean

        ' -----------------------------------------------------
        ' *** XNET - 23.04.2013 - NEWPAYMENT ***
        ' Bygge inn at alle checker uten utbetalingskonto legges i en egen container for utsending til Payer selv
        ' Kontroll av checktype og med / uten kontoinformasjon og paycode 160
        If oPayment.PayType = "I" Then
            If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                IsISO20022Check = False
            Else
                IsISO20022Check = True
            End If
        Else
            If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                IsISO20022Check = False
            Else
                IsISO20022Check = True
            End If
            If vb_Utils.EmptyString(oPayment.E_Account) Or oPayment.PayCode = "160" Or oPayment.E_Account = "00000000019" Then
                IsISO20022Check = True
                If oPayment.E_Account = "00000000019" Then
                    oPayment.Cheque = BabelFiles.ChequeType.SendToPayer
                    oPayment.E_Account = ""
                End If
            End If
        End If
        ' -----------------------------------------------------


    End Function
    ''' <summary>
    ''' Clears SpecialMark on every payment, exported or not, so the next MarkIdenticalPayments
    ''' starts without old marks.
    ''' </summary>
    Public Function RemoveSpecialMark() As Boolean
        For Each oPayment In oBatch.Payments
            oPayment.SpecialMark = False
        Next
    End Function

    ''' <summary>
    ''' Copies the nine criteria, and bGroupingExists ends False only when all nine are False. The
    ''' cross-border, priority and DoNotGroup settings do not count as criteria.
    ''' </summary>
    Public Function SetGroupingParameters(ByRef bI_Account As Boolean, ByRef bDate_Payment As Boolean, ByRef bPayCode As Boolean, ByRef bPayType As Boolean, ByRef bIntraCompany As Boolean, ByRef bCurrency As Boolean, Optional ByRef bSEPA As Boolean = False, Optional ByRef bISO20022Check As Boolean = False, Optional ByRef bFIK As Boolean = False) As String

        bGroupByI_Account = bI_Account
        bGroupByDate_Payment = bDate_Payment
        bGroupByPaycode = bPayCode
        bGroupByIntraCompany = bIntraCompany
        bGroupByPayType = bPayType
        bGroupByCurrency = bCurrency
        bGroupBySEPA = bSEPA
        bGroupByISO20022Check = bISO20022Check

        bGroupByFIK = bFIK

        bGroupingExists = True
        ' If user has opted not to have ANY grouping at all - then set bGRoupingEists to False
        If bGroupByI_Account = False Then
            If bGroupByDate_Payment = False Then
                If bGroupByPaycode = False Then
                    If bGroupByIntraCompany = False Then
                        If bGroupByPayType = False Then
                            If bGroupByCurrency = False Then
                                If bGroupBySEPA = False Then
                                    If bGroupByISO20022Check = False Then
                                        If bGroupByFIK = False Then
                                            bGroupingExists = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' All grouping starts off, so MarkIdenticalPayments takes the ungrouped branch until
    ''' SetGroupingParameters is called.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        bGroupCrossBorderPayments = False
        bGroupPriorityPayments = False
        bGroupByI_Account = False
        bGroupByDate_Payment = False
        bGroupByPaycode = False
        bGroupByIntraCompany = False
        bGroupByPayType = False
        bGroupByCurrency = False
        bGroupBySEPA = False
        bGroupByISO20022Check = False
        bGroupByFIK = False
        bMovePaymentsDueToToday = False

        nMON_InvoiceAmount = 0
        nMON_TransferredAmount = 0

        bDoNotGroup = False

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

End Class
