' Declares the form's two state flags, its constructor, its disposal override and the fields that
' hold its controls, as one part of a partial class. The constructor builds the base Form first
' and then calls InitializeComponent, so the control fields are filled only once construction
' finishes. Because every control field is declared WithEvents, any handler in the class that uses
' Handles on one of them is attached or detached automatically whenever the field is assigned.
Option Strict Off
Option Explicit On
Partial Friend Class frmSQLStatements
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts False on every new instance of the form.
    ''' </summary>
    Private bInterpretedDispay As Boolean = False
    ''' <summary>
    ''' Starts True on every new instance, the opposite default to the flag above.
    ''' </summary>
    Private bInitMode As Boolean = True

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' The base Form must exist before InitializeComponent creates controls and adds them to
        ' it.
        MyBase.New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Managed components are released only on an explicit Dispose call, when Disposing is
        ' True; on the finalizer path other managed objects may already be finalized and must not
        ' be touched.
        If Disposing Then
            ' The container can be Nothing, so this check avoids a NullReferenceException during
            ' disposal.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        ' Runs on both paths so the base form still releases its window handle and child controls.
        MyBase.Dispose(Disposing)
    End Sub
    ''' <summary>
    ''' Fields prefixed Wri form one set of controls: a rich text box for SQL, cancel, save and test
    ''' buttons, a description button, a variables group box and explanatory labels.
    ''' </summary>
    Public WithEvents cmdWriDescription As System.Windows.Forms.Button
    Public WithEvents txtWriSQL As System.Windows.Forms.RichTextBox
    Public WithEvents cmdWriCancel As System.Windows.Forms.Button
    Public WithEvents cmdWriSave As System.Windows.Forms.Button
    Public WithEvents cmdWriTest As System.Windows.Forms.Button
    Public WithEvents lblWriVariables As System.Windows.Forms.Label
    Public WithEvents frameWriVariables As System.Windows.Forms.GroupBox
    Public WithEvents lblWriFieldsOrder As System.Windows.Forms.Label
    Public WithEvents lblWriHelpMe As System.Windows.Forms.Label
    Public WithEvents lblWriExplain As System.Windows.Forms.Label
    Public WithEvents lblWriSQL As System.Windows.Forms.Label
    Public WithEvents lblWriSQLName As System.Windows.Forms.Label
    Public WithEvents lblWriMandatory As System.Windows.Forms.Label
    ''' <summary>
    ''' The two panels each pair with one of the Wri and Int control sets declared around them.
    ''' </summary>
    Public WithEvents _frame1_0 As System.Windows.Forms.Panel
    ''' <summary>
    ''' The Int set mirrors the Wri set's buttons and labels but adds a connection button and has no
    ''' SQL text box or description button.
    ''' </summary>
    Public WithEvents cmdIntConnection As System.Windows.Forms.Button
    Public WithEvents lblIntVariables As System.Windows.Forms.Label
    Public WithEvents frameIntVariables As System.Windows.Forms.GroupBox
    Public WithEvents cmdIntCancel As System.Windows.Forms.Button
    Public WithEvents cmdIntSave As System.Windows.Forms.Button
    Public WithEvents cmdIntTest As System.Windows.Forms.Button
    Public WithEvents lblIntFieldsOrder As System.Windows.Forms.Label
    Public WithEvents lblIntHelpMe As System.Windows.Forms.Label
    Public WithEvents lblIntMandatory As System.Windows.Forms.Label
    Public WithEvents lblIntSQLname As System.Windows.Forms.Label
    Public WithEvents lblIntSQL As System.Windows.Forms.Label
    Public WithEvents lblIntExplain As System.Windows.Forms.Label
    Public WithEvents _frame1_1 As System.Windows.Forms.Panel
    ''' <summary>
    ''' From here the fields cover rules: option buttons, name, type, order, index and special text
    ''' boxes, a list of matching rules, new and delete buttons, a pattern combo box and arrow and
    ''' icon images.
    ''' </summary>
    Public WithEvents optOther As System.Windows.Forms.RadioButton
    Public WithEvents cmdIcon As System.Windows.Forms.Button
    Public WithEvents optValidation As System.Windows.Forms.RadioButton
    Public WithEvents txtSummarize As System.Windows.Forms.TextBox
    Public WithEvents cmdDeleteRule As System.Windows.Forms.Button
    Public WithEvents chkIncludeOCR As System.Windows.Forms.CheckBox
    Public WithEvents chkUseAdjustmentsFinal As System.Windows.Forms.CheckBox
    Public WithEvents cmbPatterns As System.Windows.Forms.ComboBox
    Public WithEvents txtRuleSpecial As System.Windows.Forms.TextBox
    Public WithEvents txtRuleOrder As System.Windows.Forms.TextBox
    Public WithEvents txtRuleType As System.Windows.Forms.TextBox
    Public WithEvents txtRuleERPIndex As System.Windows.Forms.TextBox
    Public WithEvents txtRuleName As System.Windows.Forms.TextBox
    Public WithEvents cmdNewRule As System.Windows.Forms.Button
    Public WithEvents lstMatchingRules As System.Windows.Forms.ListBox
    Public WithEvents optManual As System.Windows.Forms.RadioButton
    Public WithEvents optAfter As System.Windows.Forms.RadioButton
    Public WithEvents optAutomatic As System.Windows.Forms.RadioButton
    Public WithEvents chkProposeMatch As System.Windows.Forms.CheckBox
    Public WithEvents imgIcon As System.Windows.Forms.PictureBox
    Public WithEvents imgArrowDown As System.Windows.Forms.PictureBox
    Public WithEvents imgArrowUp As System.Windows.Forms.PictureBox
    Public WithEvents lblSummarize As System.Windows.Forms.Label
    Public WithEvents lblPattern As System.Windows.Forms.Label
    Public WithEvents lblRuleType As System.Windows.Forms.Label
    Public WithEvents lblRuleOrder As System.Windows.Forms.Label
    Public WithEvents lblRuleSpecial As System.Windows.Forms.Label
    Public WithEvents lblRuleName As System.Windows.Forms.Label
    ''' <summary>
    ''' Group box for the rule and query controls declared above it.
    ''' </summary>
    Public WithEvents frameQuery As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Payment controls: amount and text boxes, a description button and their labels inside their
    ''' own group box.
    ''' </summary>
    Public WithEvents txtPayInvAmount As System.Windows.Forms.TextBox
    Public WithEvents txtPayText As System.Windows.Forms.TextBox
    Public WithEvents cmdPayInvDesc As System.Windows.Forms.Button
    Public WithEvents lblPayInvAMount As System.Windows.Forms.Label
    Public WithEvents lblPayText As System.Windows.Forms.Label
    Public WithEvents framePayInvoice As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Two further text boxes, for an exchange rate and an amount, end the field list.
    ''' </summary>
    Public WithEvents txtExchRate As System.Windows.Forms.TextBox
    Public WithEvents txtAmount_NOK As System.Windows.Forms.TextBox
End Class
