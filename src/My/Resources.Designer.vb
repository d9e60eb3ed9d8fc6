Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The project's texts (Resources.resx) and its status images.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Outbound_Verify.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property LogRes_SMReplyText() As String
            Get
                Return ResourceManager.GetString("LogRes_SMReplyText", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_SMStateText() As String
            Get
                Return ResourceManager.GetString("LogRes_SMStateText", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_SMPackageScanText() As String
            Get
                Return ResourceManager.GetString("LogRes_SMPackageScanText", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_SMLineItemText() As String
            Get
                Return ResourceManager.GetString("LogRes_SMLineItemText", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_SMLineItemsText() As String
            Get
                Return ResourceManager.GetString("LogRes_SMLineItemsText", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_SMReleaseText() As String
            Get
                Return ResourceManager.GetString("LogRes_SMReleaseText", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_SMAdvanceText() As String
            Get
                Return ResourceManager.GetString("LogRes_SMAdvanceText", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_SAPNackPkgText() As String
            Get
                Return ResourceManager.GetString("LogRes_SAPNackPkgText", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_WarnSAPReplyNothing() As String
            Get
                Return ResourceManager.GetString("LogRes_WarnSAPReplyNothing", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_WarnNotAwaitRegSAPSN() As String
            Get
                Return ResourceManager.GetString("LogRes_WarnNotAwaitRegSAPSN", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_WarnSAPReplyIDMismatchSN() As String
            Get
                Return ResourceManager.GetString("LogRes_WarnSAPReplyIDMismatchSN", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_WarnSAPNAckMsgNumAttempts() As String
            Get
                Return ResourceManager.GetString("LogRes_WarnSAPNAckMsgNumAttempts", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_WarnReplacePkgComp() As String
            Get
                Return ResourceManager.GetString("LogRes_WarnReplacePkgComp", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_WarnReplacePkgIncomp() As String
            Get
                Return ResourceManager.GetString("LogRes_WarnReplacePkgIncomp", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_WarnNoPackageQueued() As String
            Get
                Return ResourceManager.GetString("LogRes_WarnNoPackageQueued", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_WarnProcPkgCompFin() As String
            Get
                Return ResourceManager.GetString("LogRes_WarnProcPkgCompFin", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_WarnPrevPkgPending() As String
            Get
                Return ResourceManager.GetString("LogRes_WarnPrevPkgPending", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_WarnNoPkgsPending() As String
            Get
                Return ResourceManager.GetString("LogRes_WarnNoPkgsPending", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_WarnNoCurrentPkg() As String
            Get
                Return ResourceManager.GetString("LogRes_WarnNoCurrentPkg", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_InfoLineItemPkgsRemoved() As String
            Get
                Return ResourceManager.GetString("LogRes_InfoLineItemPkgsRemoved", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_StatusPkgComplete() As String
            Get
                Return ResourceManager.GetString("LogRes_StatusPkgComplete", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_StatusNoCurrentPkg() As String
            Get
                Return ResourceManager.GetString("LogRes_StatusNoCurrentPkg", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_RegExReplacePattern_RemovePathSpaces() As String
            Get
                Return ResourceManager.GetString("LogRes_RegExReplacePattern_RemovePathSpaces", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_SAPNack() As String
            Get
                Return ResourceManager.GetString("LogRes_SAPNack", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_ArgForMessageParseSAP() As String
            Get
                Return ResourceManager.GetString("LogRes_ArgForMessageParseSAP", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_ArgForMessageParseNAckPkgInfo() As String
            Get
                Return ResourceManager.GetString("LogRes_ArgForMessageParseNAckPkgInfo", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_ArgForMessageParseNAckPkgInfoFormat() As String
            Get
                Return ResourceManager.GetString("LogRes_ArgForMessageParseNAckPkgInfoFormat", Culture)
            End Get
        End Property

        Friend ReadOnly Property LogRes_ArgSeparator() As String
            Get
                Return ResourceManager.GetString("LogRes_ArgSeparator", Culture)
            End Get
        End Property

        Friend ReadOnly Property Location_LastMatched() As String
            Get
                Return ResourceManager.GetString("Location_LastMatched", Culture)
            End Get
        End Property

        Friend ReadOnly Property Location_Pending() As String
            Get
                Return ResourceManager.GetString("Location_Pending", Culture)
            End Get
        End Property

        Friend ReadOnly Property Location_GoodsIssue() As String
            Get
                Return ResourceManager.GetString("Location_GoodsIssue", Culture)
            End Get
        End Property

        Friend ReadOnly Property Location_Staged() As String
            Get
                Return ResourceManager.GetString("Location_Staged", Culture)
            End Get
        End Property

        Friend ReadOnly Property Location_Current() As String
            Get
                Return ResourceManager.GetString("Location_Current", Culture)
            End Get
        End Property

        Friend ReadOnly Property PkgID_Unavailable() As String
            Get
                Return ResourceManager.GetString("PkgID_Unavailable", Culture)
            End Get
        End Property

        Friend ReadOnly Property PkgID_None() As String
            Get
                Return ResourceManager.GetString("PkgID_None", Culture)
            End Get
        End Property

        Friend ReadOnly Property SSCC_key_tag() As String
            Get
                Return ResourceManager.GetString("SSCC_key_tag", Culture)
            End Get
        End Property

        Friend ReadOnly Property Package_Detail() As String
            Get
                Return ResourceManager.GetString("Package_Detail", Culture)
            End Get
        End Property

        Friend ReadOnly Property SIM_EVENT_SAP() As String
            Get
                Return ResourceManager.GetString("SIM_EVENT_SAP", Culture)
            End Get
        End Property

        Friend ReadOnly Property SIM_EVENT_USR() As String
            Get
                Return ResourceManager.GetString("SIM_EVENT_USR", Culture)
            End Get
        End Property

        Friend ReadOnly Property SIM_EVENT_REMOVEBOXLAST() As String
            Get
                Return ResourceManager.GetString("SIM_EVENT_REMOVEBOXLAST", Culture)
            End Get
        End Property

        Friend ReadOnly Property SIM_EVENT_REMOVEBOX() As String
            Get
                Return ResourceManager.GetString("SIM_EVENT_REMOVEBOX", Culture)
            End Get
        End Property

        Friend ReadOnly Property SIM_EVENT_CLEARALARMBOXTYPE() As String
            Get
                Return ResourceManager.GetString("SIM_EVENT_CLEARALARMBOXTYPE", Culture)
            End Get
        End Property

        Friend ReadOnly Property SIMEVENT_CLEARALARMGTIN() As String
            Get
                Return ResourceManager.GetString("SIMEVENT_CLEARALARMGTIN", Culture)
            End Get
        End Property

        Friend ReadOnly Property SIM_EVENT_BEEP_SOLID() As String
            Get
                Return ResourceManager.GetString("SIM_EVENT_BEEP_SOLID", Culture)
            End Get
        End Property

        Friend ReadOnly Property SIM_EVENT_SCANGTIN() As String
            Get
                Return ResourceManager.GetString("SIM_EVENT_SCANGTIN", Culture)
            End Get
        End Property

        Friend ReadOnly Property BODY_DELIM() As String
            Get
                Return ResourceManager.GetString("BODY_DELIM", Culture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_ErrCannotFindSAP() As String
            Get
                Return ResourceManager.GetString("frmMain_ErrCannotFindSAP", Culture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_ErrOrderDocNotInDirect() As String
            Get
                Return ResourceManager.GetString("frmMain_ErrOrderDocNotInDirect", Culture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_ErrOrderDocInDirectOnly() As String
            Get
                Return ResourceManager.GetString("frmMain_ErrOrderDocInDirectOnly", Culture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_ErrLineNumMissing() As String
            Get
                Return ResourceManager.GetString("frmMain_ErrLineNumMissing", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_DirectShipFieldNameError() As String
            Get
                Return ResourceManager.GetString("Main_DirectShipFieldNameError", Culture)
            End Get
        End Property

        Friend ReadOnly Property MainMain_DatabaseNotConf() As String
            Get
                Return ResourceManager.GetString("MainMain_DatabaseNotConf", Culture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_SAPNotResp() As String
            Get
                Return ResourceManager.GetString("frmMain_SAPNotResp", Culture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_CheckLightstacks() As String
            Get
                Return ResourceManager.GetString("frmMain_CheckLightstacks", Culture)
            End Get
        End Property

        Friend ReadOnly Property frmMain_ErrWarehouseNotInit() As String
            Get
                Return ResourceManager.GetString("frmMain_ErrWarehouseNotInit", Culture)
            End Get
        End Property

        ' Placeholder for the missing status image: a plain limegreen square.
        Friend ReadOnly Property That() As Global.System.Drawing.Bitmap
            Get
                Dim Image As New Global.System.Drawing.Bitmap(16, 16)
                Using Paint As Global.System.Drawing.Graphics = Global.System.Drawing.Graphics.FromImage(Image)
                    Paint.Clear(Global.System.Drawing.Color.LimeGreen)
                End Using
                Return Image
            End Get
        End Property

        ' Blank placeholder for the missing status image.
        Friend ReadOnly Property Settings() As Global.System.Drawing.Bitmap
            Get
                Return New Global.System.Drawing.Bitmap(16, 16)
            End Get
        End Property

        ' Placeholder for the missing status image: a plain red square.
        Friend ReadOnly Property XButton() As Global.System.Drawing.Bitmap
            Get
                Dim Image As New Global.System.Drawing.Bitmap(16, 16)
                Using Paint As Global.System.Drawing.Graphics = Global.System.Drawing.Graphics.FromImage(Image)
                    Paint.Clear(Global.System.Drawing.Color.Red)
                End Using
                Return Image
            End Get
        End Property

    End Module
End Namespace
