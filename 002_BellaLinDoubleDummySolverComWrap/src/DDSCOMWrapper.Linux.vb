Imports System.Reflection
Imports System.Runtime.InteropServices

Partial Class DDSCOMWrapper

    ''' <summary>
    ''' Outside Windows the solver is the system's libdds.so.0, which .NET does not find under the name "dds.dll".
    ''' </summary>
    Shared Sub New()
        NativeLibrary.SetDllImportResolver(GetType(DDSCOMWrapper).Assembly,
            Function(name As String, assembly As Assembly, path As DllImportSearchPath?) If(name = "dds.dll" AndAlso Not OperatingSystem.IsWindows(), NativeLibrary.Load("libdds.so.0"), IntPtr.Zero))
    End Sub

End Class
