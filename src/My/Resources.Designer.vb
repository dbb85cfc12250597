Imports App
Namespace My.Resources
'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module Resources

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DalmeLio.Resources", GetType(Resources).Assembly)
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
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    ''' <summary>
    '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
    ''' </summary>
    Friend ReadOnly Property ChartIcon() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("row", resourceCulture)
            Return CType(obj, System.Drawing.Icon)
        End Get
    End Property

    Friend ReadOnly Property irf() As String
        Get
            Return ResourceManager.GetString("irf", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property lmt() As String
        Get
            Return ResourceManager.GetString("lmt", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property nov() As String
        Get
            Return ResourceManager.GetString("nov", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property lpz() As String
        Get
            Return ResourceManager.GetString("lpz", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property s49658468() As String
        Get
            Return ResourceManager.GetString("s49658468", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property s164562() As String
        Get
            Return ResourceManager.GetString("s164562", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property COUNTRY() As String
        Get
            Return ResourceManager.GetString("COUNTRY", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property COUNTRY1() As String
        Get
            Return ResourceManager.GetString("COUNTRY1", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property COUNTRY2() As String
        Get
            Return ResourceManager.GetString("COUNTRY2", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property NAME_EXCHANGE() As String
        Get
            Return ResourceManager.GetString("NAME_EXCHANGE", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property SCRIPT() As String
        Get
            Return ResourceManager.GetString("SCRIPT", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property IS_ACTIVE() As String
        Get
            Return ResourceManager.GetString("IS_ACTIVE", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property [DEFAULT]() As String
        Get
            Return ResourceManager.GetString("DEFAULT", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property PARAMETER_NAME() As String
        Get
            Return ResourceManager.GetString("PARAMETER_NAME", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property File1() As String
        Get
            Return ResourceManager.GetString("File1", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property File2() As String
        Get
            Return ResourceManager.GetString("File2", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Messarbref1() As String
        Get
            Return ResourceManager.GetString("Messarbref1", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Messarbref2() As String
        Get
            Return ResourceManager.GetString("Messarbref2", resourceCulture)
        End Get
    End Property

    Friend ReadOnly Property Resemark1() As String
        Get
            Return ResourceManager.GetString("Resemark1", resourceCulture)
        End Get
    End Property
End Module
End Namespace
