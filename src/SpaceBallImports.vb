''' <summary>
''' Declares entry points into the native library SpaceballConversion.dll. GetDirectoryInfo returns
''' an IntPtr, and every other routine takes an IntPtr handle as its first argument.
''' </summary>
Module SpaceBallImports


    ''' <summary>
    ''' Object parameters marked UnmanagedType.Struct marshal as COM VARIANTs, and ByRef lets the
    ''' native side write configText. A Declare without a charset passes directoryName as an ANSI
    ''' string.
    ''' </summary>
    Public Declare Function GetDirectoryInfo Lib "SpaceballConversion.dll" (ByVal directoryName As String, <MarshalAs(UnmanagedType.Struct)> ByRef configText As Object) As IntPtr
    Public Declare Sub DeleteHandle Lib "SpaceballConversion.dll" (ByVal handle As IntPtr)
    Public Declare Function SetConfigString Lib "SpaceballConversion.dll" (ByVal handle As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByVal configText As Object) As Integer
    Public Declare Sub ProcessDirectory Lib "SpaceballConversion.dll" (ByVal handle As IntPtr)

    Public Declare Function ProcessDirectoryStart Lib "SpaceballConversion.dll" (ByVal handle As IntPtr) As IntPtr
    Public Declare Sub ProcessStop Lib "SpaceballConversion.dll" (ByVal handle As IntPtr)
    ''' <summary>
    ''' Both VARIANTs are passed by reference, so the native code can fill filename and lastStatus.
    ''' </summary>
    Public Declare Function GetProcessStatus Lib "SpaceballConversion.dll" (ByVal handle As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByRef filename As Object, <MarshalAs(UnmanagedType.Struct)> ByRef lastStatus As Object) As IntPtr
    Public Declare Function SetOutputType Lib "SpaceballConversion.dll" (ByVal handle As IntPtr, ByVal fits As Integer, ByVal csv As Integer) As Integer

End Module
