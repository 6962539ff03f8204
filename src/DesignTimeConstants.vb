#If Not DEBUG Then ' this flag is set in "Build-Advanced-Compile Options-Define DEBUG Constant" (checkbox)

''' <summary>
''' Exists only in builds without DEBUG defined, so any code using these constants must be excluded
''' from DEBUG builds too. As strings, they name the designer types without a compile-time reference
''' to their assembly.
''' </summary>
Module DesignTimeConstants

    ''' <summary>
    ''' String that refers to the assembly-qualified type name that contains the code
    ''' dom serializer.
    ''' </summary>
    Public Const RibbonTypeSerializer As String = "Microsoft.VisualStudio.Tools.Office.Ribbon.Serialization.RibbonTypeCodeDomSerializer, Microsoft.VisualStudio.Tools.Office.Designer, Version=10.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"

    ''' <summary>
    ''' String that refers to the assembly-qualified type name that contains the base
    ''' code dom serializer.
    ''' </summary>
    Public Const RibbonBaseTypeSerializer As String = "System.ComponentModel.Design.Serialization.TypeCodeDomSerializer, System.Design"

    ''' <summary>
    ''' String that refers to the assembly-qualified type name that contains the designer.
    ''' </summary>
    Public Const RibbonDesigner As String = "Microsoft.VisualStudio.Tools.Office.Ribbon.Design.RibbonDesigner, Microsoft.VisualStudio.Tools.Office.Designer, Version=10.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"
End Module
#End If
