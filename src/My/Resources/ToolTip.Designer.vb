Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Class ToolTip
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                      Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("TraceConfig.ToolTip", GetType(ToolTip).Assembly)
                      resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                  resourceCulture = value
            End Set
        End Property
        
        Public Shared ReadOnly Property Tt_Close() As String
            Get
                Return ResourceManager.GetString("Tt_Close", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Tt_Language() As String
            Get
                Return ResourceManager.GetString("Tt_Language", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Tt_Maximize() As String
            Get
                Return ResourceManager.GetString("Tt_Maximize", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Tt_Minimize() As String
            Get
                Return ResourceManager.GetString("Tt_Minimize", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Tt_ReadRoutine() As String
            Get
                Return ResourceManager.GetString("Tt_ReadRoutine", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Tt_Restore() As String
            Get
                Return ResourceManager.GetString("Tt_Restore", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Tt_SendTraces() As String
            Get
                Return ResourceManager.GetString("Tt_SendTraces", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property Tt_Theme() As String
            Get
                Return ResourceManager.GetString("Tt_Theme", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
