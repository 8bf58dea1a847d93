Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0"),  _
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
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Filter_ReverseCheckValue() As Boolean
            Get
                Return CType(Me("Filter_ReverseCheckValue"),Boolean)
            End Get
            Set
                Me("Filter_ReverseCheckValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Filter_MultiLineCheckValue() As Boolean
            Get
                Return CType(Me("Filter_MultiLineCheckValue"),Boolean)
            End Get
            Set
                Me("Filter_MultiLineCheckValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Filter_FilterNameValue() As String
            Get
                Return CType(Me("Filter_FilterNameValue"),String)
            End Get
            Set
                Me("Filter_FilterNameValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Filter_RepTableValue() As String
            Get
                Return CType(Me("Filter_RepTableValue"),String)
            End Get
            Set
                Me("Filter_RepTableValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Change_ChangeCombValue() As String
            Get
                Return CType(Me("Change_ChangeCombValue"),String)
            End Get
            Set
                Me("Change_ChangeCombValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Change_xmlFileTextValue() As String
            Get
                Return CType(Me("Change_xmlFileTextValue"),String)
            End Get
            Set
                Me("Change_xmlFileTextValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Change_TableFileTextValue() As String
            Get
                Return CType(Me("Change_TableFileTextValue"),String)
            End Get
            Set
                Me("Change_TableFileTextValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Change_FilterCheckValue() As Boolean
            Get
                Return CType(Me("Change_FilterCheckValue"),Boolean)
            End Get
            Set
                Me("Change_FilterCheckValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Change_FilterFileValue() As String
            Get
                Return CType(Me("Change_FilterFileValue"),String)
            End Get
            Set
                Me("Change_FilterFileValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Change_SaveFileValue() As String
            Get
                Return CType(Me("Change_SaveFileValue"),String)
            End Get
            Set
                Me("Change_SaveFileValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Change_RSaveCombValue() As String
            Get
                Return CType(Me("Change_RSaveCombValue"),String)
            End Get
            Set
                Me("Change_RSaveCombValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Change_xmlFileTextValue2() As String
            Get
                Return CType(Me("Change_xmlFileTextValue2"),String)
            End Get
            Set
                Me("Change_xmlFileTextValue2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Change_TableFileTextValue2() As String
            Get
                Return CType(Me("Change_TableFileTextValue2"),String)
            End Get
            Set
                Me("Change_TableFileTextValue2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Change_FilterCheckValue2() As Boolean
            Get
                Return CType(Me("Change_FilterCheckValue2"),Boolean)
            End Get
            Set
                Me("Change_FilterCheckValue2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Change_FilterFileValue2() As String
            Get
                Return CType(Me("Change_FilterFileValue2"),String)
            End Get
            Set
                Me("Change_FilterFileValue2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Change_SaveFileValue2() As String
            Get
                Return CType(Me("Change_SaveFileValue2"),String)
            End Get
            Set
                Me("Change_SaveFileValue2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Replace_MCB2FileValue() As String
            Get
                Return CType(Me("Replace_MCB2FileValue"),String)
            End Get
            Set
                Me("Replace_MCB2FileValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Replace_LeftStyleValue() As String
            Get
                Return CType(Me("Replace_LeftStyleValue"),String)
            End Get
            Set
                Me("Replace_LeftStyleValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Replace_RightStyleValue() As String
            Get
                Return CType(Me("Replace_RightStyleValue"),String)
            End Get
            Set
                Me("Replace_RightStyleValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Replace_TextValue() As String
            Get
                Return CType(Me("Replace_TextValue"),String)
            End Get
            Set
                Me("Replace_TextValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Replace_FormLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("Replace_FormLocation"),Global.System.Drawing.Point)
            End Get
            Set
                Me("Replace_FormLocation") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Change_RSaveCombValue2() As String
            Get
                Return CType(Me("Change_RSaveCombValue2"),String)
            End Get
            Set
                Me("Change_RSaveCombValue2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>  _
        Public Property Progress_Location() As Global.System.Drawing.Point
            Get
                Return CType(Me("Progress_Location"),Global.System.Drawing.Point)
            End Get
            Set
                Me("Progress_Location") = value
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
        Friend ReadOnly Property Settings() As Global.B2_XMLUTL.My.MySettings
            Get
                Return Global.B2_XMLUTL.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
