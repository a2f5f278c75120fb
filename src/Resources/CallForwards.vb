Option Strict On
Option Explicit On

Namespace Resources
    ' Plain forwards for the calls that StringResources and SettingsAccessor make.

    Friend Module ReferenceChecks
        Friend Function AreSame(ByVal a As Object, ByVal b As Object) As Boolean
            Return a Is b
        End Function
    End Module

    Friend Module ValueMarkers
        Friend ReadOnly NullValue As Object = Nothing
    End Module

    Friend Module Sentinel29
        Friend Function CreateResourceManager(ByVal baseName As String, ByVal assembly As Global.System.Reflection.Assembly) As Global.System.Resources.ResourceManager
            Return New Global.System.Resources.ResourceManager(baseName, assembly)
        End Function
    End Module

    Friend Module AssemblyLocator
        Friend Function GetAssembly(ByVal type As Global.System.Type) As Global.System.Reflection.Assembly
            Return type.Assembly
        End Function
    End Module

    Friend Module TypeResolver
        Friend Function GetTypeFromHandle(ByVal handle As Global.System.RuntimeTypeHandle) As Global.System.Type
            Return Global.System.Type.GetTypeFromHandle(handle)
        End Function
    End Module

    Friend Module ProxyTypeHandle
        Friend Function GetTypeHandle() As Global.System.RuntimeTypeHandle
            Return GetType(StringResources).TypeHandle
        End Function
    End Module

    Friend Module SettingsHost
        Friend Function GetDefaultSettings() As My.MySettings
            Return My.MySettings.Default
        End Function
    End Module
End Namespace
