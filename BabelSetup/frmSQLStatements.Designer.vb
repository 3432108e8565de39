Partial Class frmSQLStatements
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public WithEvents txtPayName As System.Windows.Forms.TextBox
	Public WithEvents txtPayAdr1 As System.Windows.Forms.TextBox
	Public WithEvents txtPayZip As System.Windows.Forms.TextBox
	Public WithEvents txtPayCity As System.Windows.Forms.TextBox
	Public WithEvents txtPayCountry As System.Windows.Forms.TextBox
	Public WithEvents txtPayAmount As System.Windows.Forms.TextBox
	Public WithEvents txtPayISO As System.Windows.Forms.TextBox
	Public WithEvents txtPayAccount As System.Windows.Forms.TextBox
	Public WithEvents txtPayRef As System.Windows.Forms.TextBox
	Public WithEvents lblExchRate As System.Windows.Forms.Label
	Public WithEvents lblAmount_NOK As System.Windows.Forms.Label
	Public WithEvents lblPayName As System.Windows.Forms.Label
	Public WithEvents lblPayAdr1 As System.Windows.Forms.Label
	Public WithEvents lblPayZip As System.Windows.Forms.Label
	Public WithEvents lblPayCountry As System.Windows.Forms.Label
	Public WithEvents lblPayAmount As System.Windows.Forms.Label
	Public WithEvents lblPayAccount As System.Windows.Forms.Label
	Public WithEvents lblPayRef As System.Windows.Forms.Label
	Public WithEvents lblPayISO As System.Windows.Forms.Label
	Public WithEvents framePayPayment As System.Windows.Forms.GroupBox
	Public WithEvents txtPayStateRef As System.Windows.Forms.TextBox
	Public WithEvents txtPayStateAmount As System.Windows.Forms.TextBox
	Public WithEvents txtPayBookdate As System.Windows.Forms.TextBox
	Public WithEvents txtPayCreditAccount As System.Windows.Forms.TextBox
	Public WithEvents lblPayBookdate As System.Windows.Forms.Label
	Public WithEvents lblPayStateAmount As System.Windows.Forms.Label
	Public WithEvents lblPayStateRef As System.Windows.Forms.Label
	Public WithEvents lblPayCreditAccount As System.Windows.Forms.Label
	Public WithEvents framePayStatement As System.Windows.Forms.GroupBox
	Public WithEvents _frame1_2 As System.Windows.Forms.Panel
	Public WithEvents cmdEnd As System.Windows.Forms.Button
	Public WithEvents frameResult As System.Windows.Forms.GroupBox
	Public WithEvents txtParaDivLabel As System.Windows.Forms.TextBox
	Public WithEvents txtParaDiv As System.Windows.Forms.TextBox
	Public WithEvents txtParaMyText As System.Windows.Forms.TextBox
	Public WithEvents txtParaCurrency As System.Windows.Forms.TextBox
	Public WithEvents txtParaClient As System.Windows.Forms.TextBox
	Public WithEvents txtParaAccount As System.Windows.Forms.TextBox
	Public WithEvents txtParaName As System.Windows.Forms.TextBox
	Public WithEvents txtParaCustomer As System.Windows.Forms.TextBox
	Public WithEvents txtParaInvoice As System.Windows.Forms.TextBox
	Public WithEvents txtParaAmount As System.Windows.Forms.TextBox
	Public WithEvents lblParaMyText As System.Windows.Forms.Label
	Public WithEvents lblParaCurrency As System.Windows.Forms.Label
	Public WithEvents lblParaClient As System.Windows.Forms.Label
	Public WithEvents lblParaAccount As System.Windows.Forms.Label
	Public WithEvents lblParaName As System.Windows.Forms.Label
	Public WithEvents lblParaCustomer As System.Windows.Forms.Label
	Public WithEvents lblParaInvoice As System.Windows.Forms.Label
	Public WithEvents lblParaAmount As System.Windows.Forms.Label
	Public WithEvents frameParameters As System.Windows.Forms.GroupBox
	Public WithEvents frame1 As Microsoft.VisualBasic.Compatibility.VB6.PanelArray
#End Region 
End Class
