Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class Localizable

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Faxprinter.Localizable", GetType(Localizable).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property ApplicationTitle() As String
            Get
                Return ResourceManager.GetString("ApplicationTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AuthenticationFailed() As String
            Get
                Return ResourceManager.GetString("AuthenticationFailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EnterCredentials() As String
            Get
                Return ResourceManager.GetString("EnterCredentials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FatalException() As String
            Get
                Return ResourceManager.GetString("FatalException", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FaxDispatchCancelled() As String
            Get
                Return ResourceManager.GetString("FaxDispatchCancelled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FaxDispatchedSuccessfully() As String
            Get
                Return ResourceManager.GetString("FaxDispatchedSuccessfully", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InitialAuthenticationCancelled() As String
            Get
                Return ResourceManager.GetString("InitialAuthenticationCancelled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LoginBox() As String
            Get
                Return ResourceManager.GetString("LoginBox", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Page1() As String
            Get
                Return ResourceManager.GetString("Page1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PageN() As String
            Get
                Return ResourceManager.GetString("PageN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RemoteError() As String
            Get
                Return ResourceManager.GetString("RemoteError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ServiceNotActive() As String
            Get
                Return ResourceManager.GetString("ServiceNotActive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Usage() As String
            Get
                Return ResourceManager.GetString("Usage", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
