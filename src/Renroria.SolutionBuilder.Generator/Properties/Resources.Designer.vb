Namespace Properties

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class Resources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Renroria.SolutionBuilder.Generator.Properties.Resources", GetType(Resources).Assembly)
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
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property Api_AssemblyInfo() As String
            Get
                Return ResourceManager.GetString("Api_AssemblyInfo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property Api_Csproj() As String
            Get
                Return ResourceManager.GetString("Api_Csproj", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property Api_PackagesConfig() As String
            Get
                Return ResourceManager.GetString("Api_PackagesConfig", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ApiTests_AssemblyInfo() As String
            Get
                Return ResourceManager.GetString("ApiTests_AssemblyInfo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ApiTests_Csproj() As String
            Get
                Return ResourceManager.GetString("ApiTests_Csproj", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ApiTests_PackagesConfig() As String
            Get
                Return ResourceManager.GetString("ApiTests_PackagesConfig", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend Shared ReadOnly Property business_tests() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("business_tests", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property BusinessTests_AssemblyInfo() As String
            Get
                Return ResourceManager.GetString("BusinessTests_AssemblyInfo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property BusinessTests_Csproj() As String
            Get
                Return ResourceManager.GetString("BusinessTests_Csproj", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property BusinessTests_PackagesConfig() As String
            Get
                Return ResourceManager.GetString("BusinessTests_PackagesConfig", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend Shared ReadOnly Property functional_tests() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("functional_tests", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property gitattributes() As String
            Get
                Return ResourceManager.GetString("gitattributes", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property gitignore() As String
            Get
                Return ResourceManager.GetString("gitignore", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property PropertiesDirectory() As String
            Get
                Return ResourceManager.GetString("PropertiesDirectory", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ScriptBuilder_AppConfig() As String
            Get
                Return ResourceManager.GetString("ScriptBuilder_AppConfig", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ScriptBuilder_AssemblyInfo() As String
            Get
                Return ResourceManager.GetString("ScriptBuilder_AssemblyInfo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ScriptBuilder_Csproj() As String
            Get
                Return ResourceManager.GetString("ScriptBuilder_Csproj", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ScriptBuilder_PackagesConfig() As String
            Get
                Return ResourceManager.GetString("ScriptBuilder_PackagesConfig", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ScriptBuilder_Program() As String
            Get
                Return ResourceManager.GetString("ScriptBuilder_Program", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ScriptBuilder_Resources() As String
            Get
                Return ResourceManager.GetString("ScriptBuilder_Resources", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ScriptBuilder_Resources_Designer() As String
            Get
                Return ResourceManager.GetString("ScriptBuilder_Resources_Designer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ScriptBuilder_Settings() As String
            Get
                Return ResourceManager.GetString("ScriptBuilder_Settings", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ScriptBuilder_Settings_Designer() As String
            Get
                Return ResourceManager.GetString("ScriptBuilder_Settings_Designer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property ScriptBuilderDirectory() As String
            Get
                Return ResourceManager.GetString("ScriptBuilderDirectory", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend Shared ReadOnly Property Solution() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Solution", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property Spider_AppConfig() As String
            Get
                Return ResourceManager.GetString("Spider_AppConfig", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property Spider_AssemblyInfo() As String
            Get
                Return ResourceManager.GetString("Spider_AssemblyInfo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property Spider_Csproj() As String
            Get
                Return ResourceManager.GetString("Spider_Csproj", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property Spider_Enroller() As String
            Get
                Return ResourceManager.GetString("Spider_Enroller", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property Spider_PackagesConfig() As String
            Get
                Return ResourceManager.GetString("Spider_PackagesConfig", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property Spider_Program() As String
            Get
                Return ResourceManager.GetString("Spider_Program", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property Spider_Spider() As String
            Get
                Return ResourceManager.GetString("Spider_Spider", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend Shared ReadOnly Property test_report() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("test_report", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property TestReport_AppConfig() As String
            Get
                Return ResourceManager.GetString("TestReport_AppConfig", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property TestReport_AssemblyInfo() As String
            Get
                Return ResourceManager.GetString("TestReport_AssemblyInfo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property TestReport_Csproj() As String
            Get
                Return ResourceManager.GetString("TestReport_Csproj", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property TestReport_PackagesConfig() As String
            Get
                Return ResourceManager.GetString("TestReport_PackagesConfig", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property TestReport_Program() As String
            Get
                Return ResourceManager.GetString("TestReport_Program", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property TestReportDirectory() As String
            Get
                Return ResourceManager.GetString("TestReportDirectory", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend Shared ReadOnly Property unit_tests() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("unit_tests", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend Shared ReadOnly Property verification_tests() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("verification_tests", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property WebApiDirectory() As String
            Get
                Return ResourceManager.GetString("WebApiDirectory", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property WebApiTestsDirectory() As String
            Get
                Return ResourceManager.GetString("WebApiTestsDirectory", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property WebBusinessTestsDirectory() As String
            Get
                Return ResourceManager.GetString("WebBusinessTestsDirectory", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property WebSpiderDirectory() As String
            Get
                Return ResourceManager.GetString("WebSpiderDirectory", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
