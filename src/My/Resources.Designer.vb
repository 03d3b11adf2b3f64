Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("excel_write.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        Friend ReadOnly Property Microsoft_Office_Interop_Excel() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Microsoft_Office_Interop_Excel", Nothing)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property Office() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Office", Nothing)
                Return CType(obj,Byte())
            End Get
        End Property
    End Module
End Namespace
