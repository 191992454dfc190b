Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0")>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("860, 480")>  _
        Public Property FormSize() As Global.System.Drawing.Size
            Get
                Return CType(Me(StringResolver.Resolve(-858185802)),Global.System.Drawing.Size)
            End Get
            Set
                Me(StringResolver.Resolve(-858185802)) = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("133")>  _
        Public Property SplitContainer1Size() As Integer
            Get
                Return CType(Me(StringResolver.Resolve(-858185851)),Integer)
            End Get
            Set
                Me(StringResolver.Resolve(-858185851)) = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("497")>  _
        Public Property SplitContainer2Size() As Integer
            Get
                Return CType(Me(StringResolver.Resolve(-858185825)),Integer)
            End Get
            Set
                Me(StringResolver.Resolve(-858185825)) = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("291")>  _
        Public Property SplitContainer3Size() As Integer
            Get
                Return CType(Me(StringResolver.Resolve(-858185743)),Integer)
            End Get
            Set
                Me(StringResolver.Resolve(-858185743)) = value
            End Set
        End Property
    End Class
End Namespace
