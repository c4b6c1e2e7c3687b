Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.8.1.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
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
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=|DataDirectory|\thermal.mdb")>  _
        Public ReadOnly Property thermalConnectionString() As String
            Get
                Return CType(Me("thermalConnectionString"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=|DataDirectory|\fire.mdb;Persist Secur"& _ 
            "ity Info=True")>  _
        Public ReadOnly Property fireConnectionString() As String
            Get
                Return CType(Me("fireConnectionString"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=|DataDirectory|\mcfire.mdb;Persist Sec"& _ 
            "urity Info=True")>  _
        Public ReadOnly Property mcfireConnectionString() As String
            Get
                Return CType(Me("mcfireConnectionString"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SettingsManageabilityAttribute(Global.System.Configuration.SettingsManageability.Roaming),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property riskdatafolder() As String
            Get
                Return CType(Me("riskdatafolder"),String)
            End Get
            Set
                Me("riskdatafolder") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SettingsManageabilityAttribute(Global.System.Configuration.SettingsManageability.Roaming),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property conedatafolder() As String
            Get
                Return CType(Me("conedatafolder"),String)
            End Get
            Set
                Me("conedatafolder") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SettingsManageabilityAttribute(Global.System.Configuration.SettingsManageability.Roaming),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property recentfile1() As String
            Get
                Return CType(Me("recentfile1"),String)
            End Get
            Set
                Me("recentfile1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SettingsManageabilityAttribute(Global.System.Configuration.SettingsManageability.Roaming),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property recentfile2() As String
            Get
                Return CType(Me("recentfile2"),String)
            End Get
            Set
                Me("recentfile2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SettingsManageabilityAttribute(Global.System.Configuration.SettingsManageability.Roaming),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property recentfile3() As String
            Get
                Return CType(Me("recentfile3"),String)
            End Get
            Set
                Me("recentfile3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color1() As Global.System.Drawing.Color
            Get
                Return CType(Me("color1"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color2() As Global.System.Drawing.Color
            Get
                Return CType(Me("color2"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color3() As Global.System.Drawing.Color
            Get
                Return CType(Me("color3"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color4() As Global.System.Drawing.Color
            Get
                Return CType(Me("color4"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color5() As Global.System.Drawing.Color
            Get
                Return CType(Me("color5"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color6() As Global.System.Drawing.Color
            Get
                Return CType(Me("color6"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color6") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color7() As Global.System.Drawing.Color
            Get
                Return CType(Me("color7"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color7") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color8() As Global.System.Drawing.Color
            Get
                Return CType(Me("color8"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color8") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color9() As Global.System.Drawing.Color
            Get
                Return CType(Me("color9"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color9") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color10() As Global.System.Drawing.Color
            Get
                Return CType(Me("color10"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color10") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color11() As Global.System.Drawing.Color
            Get
                Return CType(Me("color11"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color11") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property color12() As Global.System.Drawing.Color
            Get
                Return CType(Me("color12"),Global.System.Drawing.Color)
            End Get
            Set
                Me("color12") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property devkeycode() As String
            Get
                Return CType(Me("devkeycode"),String)
            End Get
            Set
                Me("devkeycode") = value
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
        Friend ReadOnly Property Settings() As Global.BRISK.My.MySettings
            Get
                Return Global.BRISK.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
