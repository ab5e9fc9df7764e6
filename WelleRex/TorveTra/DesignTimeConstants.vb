Namespace TorveTra
''' <summary>
''' The strings are assembly-qualified type names, so version, culture and public key token must
''' match the installed designer assemblies exactly or the type cannot be resolved.
''' </summary>
Friend Module DesignTimeConstants
    'Code Editor can't resolve generated Ribbon partial type, this prevents compiler error in code editor
    'Use Public modifier for ribbon cs file if you want to change most code declarations to public for debugging/testing purposes 
    Public Const RibbonTypeSerializer As String = "Microsoft.VisualStudio.Tools.Office.Ribbon.Serialization.RibbonTypeCodeDomSerializer, Microsoft.VisualStudio.Tools.Office.Designer, Version=10.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"
    'Code Editor can't find code behind base types, RibbonBase is defined within add-in project and serialized with designer file
    Public Const RibbonBaseTypeSerializer As String = "System.ComponentModel.Design.Serialization.TypeCodeDomSerializer, System.Design"
    'Code Editor can't create RibbonDesigner to load Ribbon designer, this modifier is applied by Visual Studio in .Designer.cs file if it is missing
    Public Const RibbonDesigner As String = "Microsoft.VisualStudio.Tools.Office.Ribbon.Design.RibbonDesigner, Microsoft.VisualStudio.Tools.Office.Designer, Version=10.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"
End Module
End Namespace
