Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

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

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property ConnectionString() As String
            Get
                Return CType(Me("ConnectionString"), String)
            End Get
            Set(ByVal value As String)
                Me("ConnectionString") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property YunAppDB() As String
            Get
                Return CType(Me("YunAppDB"), String)
            End Get
            Set(ByVal value As String)
                Me("YunAppDB") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SyncOrderUser() As String
            Get
                Return CType(Me("SyncOrderUser"), String)
            End Get
            Set(ByVal value As String)
                Me("SyncOrderUser") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SyncUserID() As String
            Get
                Return CType(Me("SyncUserID"), String)
            End Get
            Set(ByVal value As String)
                Me("SyncUserID") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property RemotePort() As Integer
            Get
                Return CType(Me("RemotePort"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("RemotePort") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property DownloadOrders() As Integer
            Get
                Return CType(Me("DownloadOrders"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("DownloadOrders") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property INVOICE_PERCENT() As Integer
            Get
                Return CType(Me("INVOICE_PERCENT"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("INVOICE_PERCENT") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property DefaultTaxType() As Integer
            Get
                Return CType(Me("DefaultTaxType"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("DefaultTaxType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property SyncOrderSource() As Integer
            Get
                Return CType(Me("SyncOrderSource"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SyncOrderSource") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("15")> _
        Public Property RemoteConnectTimeOut() As Integer
            Get
                Return CType(Me("RemoteConnectTimeOut"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("RemoteConnectTimeOut") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AutoExp() As Boolean
            Get
                Return CType(Me("AutoExp"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AutoExp") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property LockTaxStyle() As Boolean
            Get
                Return CType(Me("LockTaxStyle"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("LockTaxStyle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property OrderSaveTime() As Boolean
            Get
                Return CType(Me("OrderSaveTime"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("OrderSaveTime") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property TaxTypeToAllType() As Boolean
            Get
                Return CType(Me("TaxTypeToAllType"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("TaxTypeToAllType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property OrderCheckStockInDefaultAlmacen() As Boolean
            Get
                Return CType(Me("OrderCheckStockInDefaultAlmacen"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("OrderCheckStockInDefaultAlmacen") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property DebugDispSQL() As Boolean
            Get
                Return CType(Me("DebugDispSQL"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("DebugDispSQL") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property MainNoDateTime() As Boolean
            Get
                Return CType(Me("MainNoDateTime"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("MainNoDateTime") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.SyncOrders.My.MySettings
            Get
                Return Global.SyncOrders.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
