Option Strict On
Option Explicit On


Imports Outbound_Verify
Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator"& _ 
        "", "9.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New()
        End Sub
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property SettingsUpgraded() As Boolean
            Get
                Return CType(Me("SettingsUpgraded"),Boolean)
            End Get
            Set
                Me("SettingsUpgraded") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://rfidserver1.customer.example:8001/sap/bc/srt/rfc/sap/Z_GET_DOCUMENT_ITEM?sap-clien"& _ 
            "t=100"),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl)>  _
        Public ReadOnly Property Outbound_Verify_AII_GetDocumentItem_Z_GET_DOCUMENT_ITEMService() As String
            Get
                Return CType(Me("Outbound_Verify_AII_GetDocumentItem_Z_GET_DOCUMENT_ITEMService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://rfidserver1.customer.example:8001/sap/bc/srt/xip/sap/Z_AII_STATUS_PING_IN/version2"& _ 
            "?sap-client=100")>  _
        Public ReadOnly Property Outbound_Verify_AII_Ping_Z_AII_STATUS_PING_INService() As String
            Get
                Return CType(Me("Outbound_Verify_AII_Ping_Z_AII_STATUS_PING_INService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Data Source=SQLSERVER;Initial Catalog=RFIDLive;Integrated Security=True")>  _
        Public Property DBConnectionString() As String
            Get
                Return CType(Me("DBConnectionString"),String)
            End Get
            Set
                Me("DBConnectionString") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://rfid-vendor.example")>  _
        Public Property CompanyLink() As String
            Get
                Return CType(Me("CompanyLink"),String)
            End Get
            Set
                Me("CompanyLink") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property LineNum() As Integer
            Get
                Return CType(Me("LineNum"),Integer)
            End Get
            Set
                Me("LineNum") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property TopAppSerialPortName() As String
            Get
                Return CType(Me("TopAppSerialPortName"),String)
            End Get
            Set
                Me("TopAppSerialPortName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("rfidserver2.customer.example")>  _
        Public Property SAPAIIServer() As String
            Get
                Return CType(Me("SAPAIIServer"),String)
            End Get
            Set
                Me("SAPAIIServer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("8001")>  _
        Public Property SAPAIIPort() As Integer
            Get
                Return CType(Me("SAPAIIPort"),Integer)
            End Get
            Set
                Me("SAPAIIPort") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("192.168.101.2")>  _
        Public Property RFIDIP() As String
            Get
                Return CType(Me("RFIDIP"),String)
            End Get
            Set
                Me("RFIDIP") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Antenna4Combined() As Boolean
            Get
                Return CType(Me("Antenna4Combined"),Boolean)
            End Get
            Set
                Me("Antenna4Combined") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Antenna3Combined() As Boolean
            Get
                Return CType(Me("Antenna3Combined"),Boolean)
            End Get
            Set
                Me("Antenna3Combined") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Antenna2Combined() As Boolean
            Get
                Return CType(Me("Antenna2Combined"),Boolean)
            End Get
            Set
                Me("Antenna2Combined") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Antenna1Combined() As Boolean
            Get
                Return CType(Me("Antenna1Combined"),Boolean)
            End Get
            Set
                Me("Antenna1Combined") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Antenna4Active() As Boolean
            Get
                Return CType(Me("Antenna4Active"),Boolean)
            End Get
            Set
                Me("Antenna4Active") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Antenna3Active() As Boolean
            Get
                Return CType(Me("Antenna3Active"),Boolean)
            End Get
            Set
                Me("Antenna3Active") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Antenna2Active() As Boolean
            Get
                Return CType(Me("Antenna2Active"),Boolean)
            End Get
            Set
                Me("Antenna2Active") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Antenna1Active() As Boolean
            Get
                Return CType(Me("Antenna1Active"),Boolean)
            End Get
            Set
                Me("Antenna1Active") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("45")>  _
        Public Property RFIDReadPower() As Byte
            Get
                Return CType(Me("RFIDReadPower"),Byte)
            End Get
            Set
                Me("RFIDReadPower") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property RFIDEnvironment() As Byte
            Get
                Return CType(Me("RFIDEnvironment"),Byte)
            End Get
            Set
                Me("RFIDEnvironment") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("192.168.100.2")>  _
        Public Property PLCIP() As String
            Get
                Return CType(Me("PLCIP"),String)
            End Get
            Set
                Me("PLCIP") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("00E062003011")>  _
        Public Property PLCMAC() As String
            Get
                Return CType(Me("PLCMAC"),String)
            End Get
            Set
                Me("PLCMAC") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property PLCSlot() As Integer
            Get
                Return CType(Me("PLCSlot"),Integer)
            End Get
            Set
                Me("PLCSlot") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DisableAII() As Boolean
            Get
                Return CType(Me("DisableAII"),Boolean)
            End Get
            Set
                Me("DisableAII") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Data Source=SQLSERVER;Initial Catalog=ADSIShipping;Integrated Security=True")>  _
        Public Property ADSIShippingDBConnectionString() As String
            Get
                Return CType(Me("ADSIShippingDBConnectionString"),String)
            End Get
            Set
                Me("ADSIShippingDBConnectionString") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://rfidserver1.customer.example:8001/sap/bc/srt/rfc/sap/Z_GET_DELIVERY_RFID_NEW?sap-"& _ 
            "client=100")>  _
        Public ReadOnly Property Outbound_Verify_AII_GetDeliveryRFIDNew4_Z_GET_DELIVERY_RFID_NEWService() As String
            Get
                Return CType(Me("Outbound_Verify_AII_GetDeliveryRFIDNew4_Z_GET_DELIVERY_RFID_NEWService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10.10.10.109")>  _
        Public Property ProgisticsServer() As String
            Get
                Return CType(Me("ProgisticsServer"),String)
            End Get
            Set
                Me("ProgisticsServer") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property ShippingOptions() As Integer
            Get
                Return CType(Me("ShippingOptions"),Integer)
            End Get
            Set
                Me("ShippingOptions") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property BottomAppSerialPortName() As String
            Get
                Return CType(Me("BottomAppSerialPortName"),String)
            End Get
            Set
                Me("BottomAppSerialPortName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property UseDualHeadedPrinter() As Boolean
            Get
                Return CType(Me("UseDualHeadedPrinter"),Boolean)
            End Get
            Set
                Me("UseDualHeadedPrinter") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DirectShipPrinterPort() As String
            Get
                Return CType(Me("DirectShipPrinterPort"),String)
            End Get
            Set
                Me("DirectShipPrinterPort") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property UseDirectShipOnly() As Boolean
            Get
                Return CType(Me("UseDirectShipOnly"),Boolean)
            End Get
            Set
                Me("UseDirectShipOnly") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3000")>  _
        Public Property RFIDPort() As Integer
            Get
                Return CType(Me("RFIDPort"),Integer)
            End Get
            Set
                Me("RFIDPort") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("45")>  _
        Public Property ReadSensitivity() As Byte
            Get
                Return CType(Me("ReadSensitivity"),Byte)
            End Get
            Set
                Me("ReadSensitivity") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property WriteSensitivity() As Byte
            Get
                Return CType(Me("WriteSensitivity"),Byte)
            End Get
            Set
                Me("WriteSensitivity") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("9600")>  _
        Public Property PrinterAllowableVariance() As Integer
            Get
                Return CType(Me("PrinterAllowableVariance"),Integer)
            End Get
            Set
                Me("PrinterAllowableVariance") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property SaveDeliveryToHDrive() As Boolean
            Get
                Return CType(Me("SaveDeliveryToHDrive"),Boolean)
            End Get
            Set
                Me("SaveDeliveryToHDrive") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property Log_Max_Item_Details() As Integer
            Get
                Return CType(Me("Log_Max_Item_Details"),Integer)
            End Get
            Set
                Me("Log_Max_Item_Details") = value
            End Set
        End Property
    End Class
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.Outbound_Verify.My.MySettings
            Get
                Return Global.Outbound_Verify.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

Namespace Global.Holders
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module SettingsModule
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.Outbound_Verify.My.MySettings
            Get
                Return Global.Outbound_Verify.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
