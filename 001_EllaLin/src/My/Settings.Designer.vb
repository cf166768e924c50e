Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.11.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LastLoginUserID() As String
            Get
                Return CType(Me("LastLoginUserID"),String)
            End Get
            Set
                Me("LastLoginUserID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FAttachFilesToTenants_LastHistoryCategoryID() As Integer
            Get
                Return CType(Me("FAttachFilesToTenants_LastHistoryCategoryID"),Integer)
            End Get
            Set
                Me("FAttachFilesToTenants_LastHistoryCategoryID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property FAttachFilesToTenants_LastHistoryText() As String
            Get
                Return CType(Me("FAttachFilesToTenants_LastHistoryText"),String)
            End Get
            Set
                Me("FAttachFilesToTenants_LastHistoryText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property FAttachFilesToTenants_FilenameSeparator() As String
            Get
                Return CType(Me("FAttachFilesToTenants_FilenameSeparator"),String)
            End Get
            Set
                Me("FAttachFilesToTenants_FilenameSeparator") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property LastLocationID() As Integer
            Get
                Return CType(Me("LastLocationID"),Integer)
            End Get
            Set
                Me("LastLocationID") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("https://sample.api.rentmanager.example")>  _
        Public ReadOnly Property RentManagerRestURL() As String
            Get
                Return CType(Me("RentManagerRestURL"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FAttachFilesToTenants_Width() As Integer
            Get
                Return CType(Me("FAttachFilesToTenants_Width"),Integer)
            End Get
            Set
                Me("FAttachFilesToTenants_Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FAttachFilesToTenants_Height() As Integer
            Get
                Return CType(Me("FAttachFilesToTenants_Height"),Integer)
            End Get
            Set
                Me("FAttachFilesToTenants_Height") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FExportAttachmentsFromTenants_Width() As Integer
            Get
                Return CType(Me("FExportAttachmentsFromTenants_Width"),Integer)
            End Get
            Set
                Me("FExportAttachmentsFromTenants_Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FExportAttachmentsFromTenants_Height() As Integer
            Get
                Return CType(Me("FExportAttachmentsFromTenants_Height"),Integer)
            End Get
            Set
                Me("FExportAttachmentsFromTenants_Height") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property FExportAttachmentsFromTenants_ExportFolder() As String
            Get
                Return CType(Me("FExportAttachmentsFromTenants_ExportFolder"),String)
            End Get
            Set
                Me("FExportAttachmentsFromTenants_ExportFolder") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FChargeLateFees_Width() As Integer
            Get
                Return CType(Me("FChargeLateFees_Width"),Integer)
            End Get
            Set
                Me("FChargeLateFees_Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FChargeLateFees_Height() As Integer
            Get
                Return CType(Me("FChargeLateFees_Height"),Integer)
            End Get
            Set
                Me("FChargeLateFees_Height") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FChargeLateFees_LastRentChargeTypeID() As Integer
            Get
                Return CType(Me("FChargeLateFees_LastRentChargeTypeID"),Integer)
            End Get
            Set
                Me("FChargeLateFees_LastRentChargeTypeID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FChargeLateFees_LastLateFeeChargeTypeID() As Integer
            Get
                Return CType(Me("FChargeLateFees_LastLateFeeChargeTypeID"),Integer)
            End Get
            Set
                Me("FChargeLateFees_LastLateFeeChargeTypeID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property FChargeLateFees_LastLateFeeMemo() As String
            Get
                Return CType(Me("FChargeLateFees_LastLateFeeMemo"),String)
            End Get
            Set
                Me("FChargeLateFees_LastLateFeeMemo") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FChargeLateFees_LastLateFeeAmount() As Decimal
            Get
                Return CType(Me("FChargeLateFees_LastLateFeeAmount"),Decimal)
            End Get
            Set
                Me("FChargeLateFees_LastLateFeeAmount") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property FChargeLateFees_ChkAppendMonthYear_Checked() As Boolean
            Get
                Return CType(Me("FChargeLateFees_ChkAppendMonthYear_Checked"),Boolean)
            End Get
            Set
                Me("FChargeLateFees_ChkAppendMonthYear_Checked") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FChargeLateFees_LastRentBalanceThreshold() As Decimal
            Get
                Return CType(Me("FChargeLateFees_LastRentBalanceThreshold"),Decimal)
            End Get
            Set
                Me("FChargeLateFees_LastRentBalanceThreshold") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FChargeLateFees_LastUserDefinedFieldID() As Integer
            Get
                Return CType(Me("FChargeLateFees_LastUserDefinedFieldID"),Integer)
            End Get
            Set
                Me("FChargeLateFees_LastUserDefinedFieldID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FResetRecurringCharges_LastRentChargeTypeID() As Integer
            Get
                Return CType(Me("FResetRecurringCharges_LastRentChargeTypeID"),Integer)
            End Get
            Set
                Me("FResetRecurringCharges_LastRentChargeTypeID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FResetRecurringCharges_LastUserDefinedFieldID() As Integer
            Get
                Return CType(Me("FResetRecurringCharges_LastUserDefinedFieldID"),Integer)
            End Get
            Set
                Me("FResetRecurringCharges_LastUserDefinedFieldID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property FResetRecurringCharges_LastUserDefinedValue() As String
            Get
                Return CType(Me("FResetRecurringCharges_LastUserDefinedValue"),String)
            End Get
            Set
                Me("FResetRecurringCharges_LastUserDefinedValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property FChargeLateFees_LastUserDefinedValue() As String
            Get
                Return CType(Me("FChargeLateFees_LastUserDefinedValue"),String)
            End Get
            Set
                Me("FChargeLateFees_LastUserDefinedValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FResetRecurringCharges_Width() As Integer
            Get
                Return CType(Me("FResetRecurringCharges_Width"),Integer)
            End Get
            Set
                Me("FResetRecurringCharges_Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FResetRecurringCharges_Height() As Integer
            Get
                Return CType(Me("FResetRecurringCharges_Height"),Integer)
            End Get
            Set
                Me("FResetRecurringCharges_Height") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FCheckDetails_Width() As Integer
            Get
                Return CType(Me("FCheckDetails_Width"),Integer)
            End Get
            Set
                Me("FCheckDetails_Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FCheckDetails_Height() As Integer
            Get
                Return CType(Me("FCheckDetails_Height"),Integer)
            End Get
            Set
                Me("FCheckDetails_Height") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FCheckDetails_LastGLAccountID() As Integer
            Get
                Return CType(Me("FCheckDetails_LastGLAccountID"),Integer)
            End Get
            Set
                Me("FCheckDetails_LastGLAccountID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("848")>  _
        Public Property FBankDeposits_Width() As Integer
            Get
                Return CType(Me("FBankDeposits_Width"),Integer)
            End Get
            Set
                Me("FBankDeposits_Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("371")>  _
        Public Property FBankDeposits_Height() As Integer
            Get
                Return CType(Me("FBankDeposits_Height"),Integer)
            End Get
            Set
                Me("FBankDeposits_Height") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("235")>  _
        Public Property FBankDeposits_ScBankDeposits_SplitterDistance() As Integer
            Get
                Return CType(Me("FBankDeposits_ScBankDeposits_SplitterDistance"),Integer)
            End Get
            Set
                Me("FBankDeposits_ScBankDeposits_SplitterDistance") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property FBankDeposits_LastPriorYears() As Integer
            Get
                Return CType(Me("FBankDeposits_LastPriorYears"),Integer)
            End Get
            Set
                Me("FBankDeposits_LastPriorYears") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesCompare_CboWEEnergiesColumnProperty_SelectedText() As String
            Get
                Return CType(Me("CYNORIAEnergiesCompare_CboWEEnergiesColumnProperty_SelectedText"),String)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_CboWEEnergiesColumnProperty_SelectedText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesCompare_CboWEEnergiesColumnUnit_SelectedText() As String
            Get
                Return CType(Me("CYNORIAEnergiesCompare_CboWEEnergiesColumnUnit_SelectedText"),String)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_CboWEEnergiesColumnUnit_SelectedText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesCompare_CboWEEnergiesColumnPremiseID_SelectedText() As String
            Get
                Return CType(Me("CYNORIAEnergiesCompare_CboWEEnergiesColumnPremiseID_SelectedText"),String)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_CboWEEnergiesColumnPremiseID_SelectedText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesCompare_CboWEEnergiesColumnCompare_SelectedText() As String
            Get
                Return CType(Me("CYNORIAEnergiesCompare_CboWEEnergiesColumnCompare_SelectedText"),String)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_CboWEEnergiesColumnCompare_SelectedText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesCompare_CboRentManagerPropertyUDFPremiseID_SelectedValue() As Integer
            Get
                Return CType(Me("CYNORIAEnergiesCompare_CboRentManagerPropertyUDFPremiseID_SelectedValue"),Integer)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_CboRentManagerPropertyUDFPremiseID_SelectedValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesCompare_CboRentManagerPropertyUDFCompare_SelectedValue() As Integer
            Get
                Return CType(Me("CYNORIAEnergiesCompare_CboRentManagerPropertyUDFCompare_SelectedValue"),Integer)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_CboRentManagerPropertyUDFCompare_SelectedValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesCompare_CboRentManagerUnitUDFPremiseID_SelectedValue() As Integer
            Get
                Return CType(Me("CYNORIAEnergiesCompare_CboRentManagerUnitUDFPremiseID_SelectedValue"),Integer)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_CboRentManagerUnitUDFPremiseID_SelectedValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesCompare_CboRentManagerUnitUDFCompare_SelectedValue() As Integer
            Get
                Return CType(Me("CYNORIAEnergiesCompare_CboRentManagerUnitUDFCompare_SelectedValue"),Integer)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_CboRentManagerUnitUDFCompare_SelectedValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesCompare_Width() As Integer
            Get
                Return CType(Me("CYNORIAEnergiesCompare_Width"),Integer)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesCompare_Height() As Integer
            Get
                Return CType(Me("CYNORIAEnergiesCompare_Height"),Integer)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_Height") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CYNORIAEnergiesCompare_DgvAssetTypes_SelectedValues() As String
            Get
                Return CType(Me("CYNORIAEnergiesCompare_DgvAssetTypes_SelectedValues"),String)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_DgvAssetTypes_SelectedValues") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesPayment_CboWEEnergiesColumnProperty_SelectedText() As String
            Get
                Return CType(Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnProperty_SelectedText"),String)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnProperty_SelectedText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CYNORIAEnergiesPayment_CboWEEnergiesColumnBalance_SelectedText() As String
            Get
                Return CType(Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnBalance_SelectedText"),String)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnBalance_SelectedText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesPayment_CboExpenseAccount_SelectedValue() As Integer
            Get
                Return CType(Me("CYNORIAEnergiesPayment_CboExpenseAccount_SelectedValue"),Integer)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_CboExpenseAccount_SelectedValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesPayment_CboBankAccount_SelectedValue() As Integer
            Get
                Return CType(Me("CYNORIAEnergiesPayment_CboBankAccount_SelectedValue"),Integer)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_CboBankAccount_SelectedValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesPayment_Width() As Integer
            Get
                Return CType(Me("CYNORIAEnergiesPayment_Width"),Integer)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_Width") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesPayment_Height() As Integer
            Get
                Return CType(Me("CYNORIAEnergiesPayment_Height"),Integer)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_Height") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CYNORIAEnergiesPayment_TxToEmail_Text() As String
            Get
                Return CType(Me("CYNORIAEnergiesPayment_TxToEmail_Text"),String)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_TxToEmail_Text") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CYNORIAEnergiesPayment_CboWEEnergiesColumnAccountNumber_SelectedText() As String
            Get
                Return CType(Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnAccountNumber_SelectedText"),String)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnAccountNumber_SelectedText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CYNORIAEnergiesPayment_TxCCEmail_Text() As String
            Get
                Return CType(Me("CYNORIAEnergiesPayment_TxCCEmail_Text"),String)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_TxCCEmail_Text") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CYNORIAEnergiesPayment_CboWEEnergiesColumnPremiseID_SelectedText() As String
            Get
                Return CType(Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnPremiseID_SelectedText"),String)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnPremiseID_SelectedText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CYNORIAEnergiesPayment_CboVendor_SelectedValue() As Integer
            Get
                Return CType(Me("CYNORIAEnergiesPayment_CboVendor_SelectedValue"),Integer)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_CboVendor_SelectedValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CYNORIAEnergiesPayment_CboWEEnergiesColumnUnit_SelectedText() As String
            Get
                Return CType(Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnUnit_SelectedText"),String)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnUnit_SelectedText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CYNORIAEnergiesCompare_CboWEEnergiesColumnAccountStatus_SelectedText() As String
            Get
                Return CType(Me("CYNORIAEnergiesCompare_CboWEEnergiesColumnAccountStatus_SelectedText"),String)
            End Get
            Set
                Me("CYNORIAEnergiesCompare_CboWEEnergiesColumnAccountStatus_SelectedText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CYNORIAEnergiesPayment_CboWEEnergiesColumnBillDueDate_SelectedText() As String
            Get
                Return CType(Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnBillDueDate_SelectedText"),String)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_CboWEEnergiesColumnBillDueDate_SelectedText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CYNORIAEnergiesPayment_TxPaymentLookbackDays_Text() As String
            Get
                Return CType(Me("CYNORIAEnergiesPayment_TxPaymentLookbackDays_Text"),String)
            End Get
            Set
                Me("CYNORIAEnergiesPayment_TxPaymentLookbackDays_Text") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.EllaLin.My.MySettings
            Get
                Return Global.EllaLin.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
