Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DorveTro.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ali_organisation.
        '''</summary>
        Friend ReadOnly Property ali_organisation() As String
            Get
                Return ResourceManager.GetString("ali_organisation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ali_user_name.
        '''</summary>
        Friend ReadOnly Property ali_user_name() As String
            Get
                Return ResourceManager.GetString("ali_user_name", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to License Manager.
        '''</summary>
        Friend ReadOnly Property application_modal_box_title() As String
            Get
                Return ResourceManager.GetString("application_modal_box_title", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to confirmation_code.
        '''</summary>
        Friend ReadOnly Property confirmation_code() As String
            Get
                Return ResourceManager.GetString("confirmation_code", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No confirmation code was given for this licence, so it was not transferred..
        '''</summary>
        Friend ReadOnly Property no_confirmation_code() As String
            Get
                Return ResourceManager.GetString("no_confirmation_code", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to selected_license_feature_bits.
        '''</summary>
        Friend ReadOnly Property selected_license_feature_bits() As String
            Get
                Return ResourceManager.GetString("selected_license_feature_bits", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Install a valid licence key first..
        '''</summary>
        Friend ReadOnly Property set_key() As String
            Get
                Return ResourceManager.GetString("set_key", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
