<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.5.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Friend NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As Settings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New Settings), Settings)

    Public Shared ReadOnly Property [Default]() As Settings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://10.40.1.4:7047/NO-Dynamics-SOAP/WS/Sample%20Company/Page/BB_GetInvoiceI" & _
        "tems")> _
    Public ReadOnly Property vbBabel_WebReference_BB_GetInvoiceItems_Service() As String
        Get
            Return CType(Me("vbBabel_WebReference_BB_GetInvoiceItems_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Payme" & _
        "nt_Journals_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Payment_Journals_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Payment_Journals_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESTran" & _
        "sHead")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESTransHead_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESTransHead_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Exter" & _
        "nal_Sales_Order_Card_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_External_Sales_Order_Card_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_External_Sales_Order_Card_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/OUT_" & _
        "Header_WS_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_OUT_Header_WS_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_OUT_Header_WS_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/DI_In" & _
        "bound_Header_WS_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_DI_Inbound_Header_WS_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_DI_Inbound_Header_WS_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESG_L" & _
        "Account")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESG_LAccount_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESG_LAccount_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/CILO" & _
        "utboundHeader")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CILOutboundHeader_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CILOutboundHeader_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Vendo" & _
        "r_Ledger_Entries_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Vendor_Ledger_Entries_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Vendor_Ledger_Entries_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESJob" & _
        "Task")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESJobTask_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESJobTask_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/CILIt" & _
        "emBarcode")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CILItemBarcode_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CILItemBarcode_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Brukergrupper_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Brukergrupper_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Brukergrupper_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Cash_" & _
        "Receipt_Journals_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Cash_Receipt_Journals_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Cash_Receipt_Journals_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/OUT_M" & _
        "essage_Header_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_OUT_Message_Header_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_OUT_Message_Header_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESVat" & _
        "Code")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESVatCode_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESVatCode_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Bank_" & _
        "Account_Ledger_Entries_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Bank_Account_Ledger_Entries_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Bank_Account_Ledger_Entries_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ItemS" & _
        "easonGroups")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ItemSeasonGroups_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ItemSeasonGroups_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESCur" & _
        "rencyDetail")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESCurrencyDetail_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESCurrencyDetail_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/workf" & _
        "lowGenJournalBatches")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_workflowGenJournalBatches_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_workflowGenJournalBatches_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/DI_In" & _
        "_Message_Table_WS_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_DI_In_Message_Table_WS_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_DI_In_Message_Table_WS_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Item_" & _
        "Card_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Item_Card_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Item_Card_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Trans" & _
        "fer_Order_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Transfer_Order_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Transfer_Order_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Sales" & _
        "_Order_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Sales_Order_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Sales_Order_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESBan" & _
        "kAccount")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESBankAccount_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESBankAccount_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/purch" & _
        "aseDocumentLines")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_purchaseDocumentLines_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_purchaseDocumentLines_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Power" & _
        "_BI_Sales_Pipeline")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Power_BI_Sales_Pipeline_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Power_BI_Sales_Pipeline_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/workf" & _
        "lowItems")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_workflowItems_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_workflowItems_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESCom" & _
        "pany")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESCompany_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESCompany_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/salesD" & _
        "ocumentLines")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_salesDocumentLines_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_salesDocumentLines_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/workf" & _
        "lowSalesDocuments")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_workflowSalesDocuments_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_workflowSalesDocuments_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Sales" & _
        "_Lines_AB_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Sales_Lines_AB_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Sales_Lines_AB_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Excel" & _
        "TemplateCashFlowStatement")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ExcelTemplateCashFlowStatement_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ExcelTemplateCashFlowStatement_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Item_" & _
        "Ledger_Entries_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Item_Ledger_Entries_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Item_Ledger_Entries_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ItemV" & _
        "alueEntry")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ItemValueEntry_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ItemValueEntry_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Power" & _
        "_BI_Aged_Acc_Receivable")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Power_BI_Aged_Acc_Receivable_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Power_BI_Aged_Acc_Receivable_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/purch" & _
        "aseDocuments")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_purchaseDocuments_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_purchaseDocuments_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Sales" & _
        "_Order_Line_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Sales_Order_Line_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Sales_Order_Line_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Sales" & _
        "_Order_Line_Excel2")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Sales_Order_Line_Excel2_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Sales_Order_Line_Excel2_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/CIL_M" & _
        "essage_Event_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CIL_Message_Event_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CIL_Message_Event_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/WS3PL" & _
        "_Shipment_Header_Card_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_WS3PL_Shipment_Header_Card_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_WS3PL_Shipment_Header_Card_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Gener" & _
        "al_Journals_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_General_Journals_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_General_Journals_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Size_" & _
        "and_Brand_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Size_and_Brand_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Size_and_Brand_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Store" & _
        "IDList")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_StoreIDList_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_StoreIDList_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/CILMe" & _
        "ssageEvent")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CILMessageEvent_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CILMessageEvent_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESCur" & _
        "rency")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESCurrency_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESCurrency_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/E_Ma" & _
        "il_Recipients_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_E_Mail_Recipients_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_E_Mail_Recipients_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Color" & _
        "_and_Brand_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Color_and_Brand_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Color_and_Brand_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Excel" & _
        "TemplateIncomeStatement")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ExcelTemplateIncomeStatement_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ExcelTemplateIncomeStatement_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Sales" & _
        "Order")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_SalesOrder_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_SalesOrder_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Stock" & _
        "IDList")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_StockIDList_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_StockIDList_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Codeunit/C" & _
        "reditsafeWs")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CreditsafeWs() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CreditsafeWs"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Codeunit/W" & _
        "SEyeshare")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_WSEyeshare() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_WSEyeshare"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESPur" & _
        "chOrderHead")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESPurchOrderHead_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESPurchOrderHead_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/POSGt" & _
        "in")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_POSGtin_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_POSGtin_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESFix" & _
        "edAsset")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESFixedAsset_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESFixedAsset_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESTra" & _
        "nsLine")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESTransLine_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESTransLine_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Power" & _
        "_BI_Top_5_Opportunities")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Power_BI_Top_5_Opportunities_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Power_BI_Top_5_Opportunities_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESPOL" & _
        "ine")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESPOLine_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESPOLine_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ES_T" & _
        "rans_Line_List_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ES_Trans_Line_List_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ES_Trans_Line_List_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Job_P" & _
        "lanning_Lines")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Job_Planning_Lines_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Job_Planning_Lines_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Power" & _
        "_BI_Aged_Inventory_Chart")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Power_BI_Aged_Inventory_Chart_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Power_BI_Aged_Inventory_Chart_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/CILI" & _
        "nboundLine")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CILInboundLine_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CILInboundLine_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Adyen" & _
        "_Payments_Trancsactions_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Adyen_Payments_Trancsactions_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Adyen_Payments_Trancsactions_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Purch" & _
        "ase_Order_Line_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Purchase_Order_Line_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Purchase_Order_Line_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESJob" & _
        "")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESJob_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESJob_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/VAT_B" & _
        "usiness_Posting_Groups_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_VAT_Business_Posting_Groups_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_VAT_Business_Posting_Groups_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Job_T" & _
        "ask_Lines")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Job_Task_Lines_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Job_Task_Lines_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/CILO" & _
        "utMessage")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CILOutMessage_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CILOutMessage_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Blank" & _
        "et_Sales_Order_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Blanket_Sales_Order_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Blanket_Sales_Order_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESGen" & _
        "eralLedgerSetup")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESGeneralLedgerSetup_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESGeneralLedgerSetup_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Sales" & _
        "OrderHeader")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_SalesOrderHeader_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_SalesOrderHeader_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Sales" & _
        "_Prices_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Sales_Prices_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Sales_Prices_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESCus" & _
        "tomer")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESCustomer_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESCustomer_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Power" & _
        "_BI_Job_Profitability")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Power_BI_Job_Profitability_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Power_BI_Job_Profitability_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Purch" & _
        "ase_Order_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Purchase_Order_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Purchase_Order_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/SystemServi" & _
        "ce")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_SystemService() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_SystemService"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Sales" & _
        "person_Purchaser_Card_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Salesperson_Purchaser_Card_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Salesperson_Purchaser_Card_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Item_" & _
        "Variants_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Item_Variants_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Item_Variants_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Excel" & _
        "TemplateAgedAccountsReceivable")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ExcelTemplateAgedAccountsReceivable_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ExcelTemplateAgedAccountsReceivable_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Excel" & _
        "TemplateViewCompanyInformation")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ExcelTemplateViewCompanyInformation_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ExcelTemplateViewCompanyInformation_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Show_" & _
        "Item_quantity_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Show_Item_quantity_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Show_Item_quantity_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/B2B_" & _
        "Catalog_Mapping_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_B2B_Catalog_Mapping_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_B2B_Catalog_Mapping_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Exter" & _
        "nal_Sales_Orders_List_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_External_Sales_Orders_List_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_External_Sales_Orders_List_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/User" & _
        "_Group_Permission_Sets_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_User_Group_Permission_Sets_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_User_Group_Permission_Sets_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/salesD" & _
        "ocuments")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_salesDocuments_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_salesDocuments_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Excel" & _
        "TemplateBalanceSheet")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ExcelTemplateBalanceSheet_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ExcelTemplateBalanceSheet_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/G_L_A" & _
        "ccount_Card_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_G_L_Account_Card_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_G_L_Account_Card_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/OUT_" & _
        "Lines_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_OUT_Lines_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_OUT_Lines_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Item_" & _
        "Season_Groups_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Item_Season_Groups_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Item_Season_Groups_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESVen" & _
        "dor")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESVendor_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESVendor_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Vendo" & _
        "r_Card_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Vendor_Card_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Vendor_Card_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/CILCu" & _
        "stomer")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CILCustomer_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CILCustomer_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Sales" & _
        "_Lines_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Sales_Lines_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Sales_Lines_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/workf" & _
        "lowVendors")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_workflowVendors_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_workflowVendors_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESIte" & _
        "mList")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESItemList_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESItemList_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/CILOu" & _
        "tboundLine")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CILOutboundLine_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CILOutboundLine_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/workf" & _
        "lowGenJournalLines")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_workflowGenJournalLines_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_workflowGenJournalLines_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Poste" & _
        "d_Sales_Invoice_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Posted_Sales_Invoice_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Posted_Sales_Invoice_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Adyen" & _
        "PaymentTransactions")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_AdyenPaymentTransactions_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_AdyenPaymentTransactions_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Custo" & _
        "mer_Product_Permissions_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Customer_Product_Permissions_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Customer_Product_Permissions_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Power" & _
        "_BI_Report_Labels")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Power_BI_Report_Labels_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Power_BI_Report_Labels_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Produ" & _
        "ct_Permissions_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Product_Permissions_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Product_Permissions_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/DI_Ou" & _
        "t_Message_Table_WS_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_DI_Out_Message_Table_WS_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_DI_Out_Message_Table_WS_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Item_" & _
        "Colours_List_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Item_Colours_List_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Item_Colours_List_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Custo" & _
        "mer_Card_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Customer_Card_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Customer_Card_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute( _
        "https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/w" & _
        "orkflowWebhookSubscriptions")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_workflowWebhookSubscriptions_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_workflowWebhookSubscriptions_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/BB_Va" & _
        "lidate")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_BB_Validate_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_BB_Validate_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/workf" & _
        "lowPurchaseDocuments")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_workflowPurchaseDocuments_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_workflowPurchaseDocuments_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESDim" & _
        "ensionValue")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESDimensionValue_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESDimensionValue_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Custo" & _
        "mer_Inventory_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Customer_Inventory_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Customer_Inventory_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/BB_G" & _
        "etInvoiceItems")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_BB_GetInvoiceItems_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_BB_GetInvoiceItems_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Excel" & _
        "TemplateRetainedEarnings")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ExcelTemplateRetainedEarnings_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ExcelTemplateRetainedEarnings_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Power" & _
        "_BI_Job_Act_v_Budg_Price")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Power_BI_Job_Act_v_Budg_Price_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Power_BI_Job_Act_v_Budg_Price_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Beta" & _
        "lingsm%C3%A5ter_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Betalingsmåter_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Betalingsmåter_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/CILI" & _
        "nboundHeader")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CILInboundHeader_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CILInboundHeader_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Codeunit/CD" & _
        "OPrintWebService")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CDOPrintWebService() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CDOPrintWebService"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Front" & _
        "_System_Prices_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Front_System_Prices_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Front_System_Prices_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Power" & _
        "_BI_Aged_Acc_Payable")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Power_BI_Aged_Acc_Payable_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Power_BI_Aged_Acc_Payable_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Power" & _
        "_BI_Job_Act_v_Budg_Cost")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Power_BI_Job_Act_v_Budg_Cost_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Power_BI_Job_Act_v_Budg_Cost_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESPOH" & _
        "ead")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESPOHead_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESPOHead_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Detai" & _
        "led_Shipment_Content_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Detailed_Shipment_Content_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Detailed_Shipment_Content_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ItemC" & _
        "olor")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ItemColor_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ItemColor_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/workf" & _
        "lowSalesDocumentLines")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_workflowSalesDocumentLines_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_workflowSalesDocumentLines_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Custo" & _
        "mer_Ledger_Entries_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Customer_Ledger_Entries_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Customer_Ledger_Entries_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Power" & _
        "_BI_WorkDate_Calc")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Power_BI_WorkDate_Calc_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Power_BI_WorkDate_Calc_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Item_" & _
        "Journals_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Item_Journals_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Item_Journals_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/User_" & _
        "Groups_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_User_Groups_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_User_Groups_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/POS_G" & _
        "tin_List_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_POS_Gtin_List_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_POS_Gtin_List_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Excel" & _
        "TemplateTrialBalance")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ExcelTemplateTrialBalance_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ExcelTemplateTrialBalance_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/CILIt" & _
        "emPage")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CILItemPage_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CILItemPage_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESVat" & _
        "Prod")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESVatProd_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESVatProd_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Chart" & _
        "_of_Accounts")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Chart_of_Accounts_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Chart_of_Accounts_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Purc" & _
        "hase_Journals_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Purchase_Journals_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Purchase_Journals_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Gener" & _
        "al_Ledger_Entries_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_General_Ledger_Entries_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_General_Ledger_Entries_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/BB_G" & _
        "etTransactions")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_BB_GetTransactions_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_BB_GetTransactions_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/DI_In" & _
        "bound_Line_WS_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_DI_Inbound_Line_WS_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_DI_Inbound_Line_WS_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/CILIn" & _
        "Message")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_CILInMessage_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_CILInMessage_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/B2BCa" & _
        "talog")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_B2BCatalog_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_B2BCatalog_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Item_" & _
        "Colors_List_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Item_Colors_List_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Item_Colors_List_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESVat" & _
        "BusGroup")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESVatBusGroup_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESVatBusGroup_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Excel" & _
        "TemplateAgedAccountsPayable")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ExcelTemplateAgedAccountsPayable_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ExcelTemplateAgedAccountsPayable_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/B2B_" & _
        "Catalog_Price_Setup_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_B2B_Catalog_Price_Setup_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_B2B_Catalog_Price_Setup_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/workf" & _
        "lowPurchaseDocumentLines")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_workflowPurchaseDocumentLines_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_workflowPurchaseDocumentLines_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Job_L" & _
        "ist")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_Job_List_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_Job_List_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Codeunit/Wo" & _
        "rkflowActionResponse")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_WorkflowActionResponse() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_WorkflowActionResponse"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ESPur" & _
        "chOrderLine")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ESPurchOrderLine_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ESPurchOrderLine_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/ES_T" & _
        "rans_Header_List_Excel")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_ES_Trans_Header_List_Excel_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_ES_Trans_Header_List_Excel_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/workf" & _
        "lowCustomers")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_workflowCustomers_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_workflowCustomers_Service"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://erp-soap.example:7047/EU-BC-SOAP/WS/Sample%20Company/Page/Sales" & _
        "InvoiceHeader")> _
    Public ReadOnly Property vbBabel_EvriTorBC_Ny_SalesInvoiceHeader_Service() As String
        Get
            Return CType(Me("vbBabel_EvriTorBC_Ny_SalesInvoiceHeader_Service"), String)
        End Get
    End Property
End Class
