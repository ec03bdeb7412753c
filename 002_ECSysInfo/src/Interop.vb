''' <summary>
''' Exposes the Win32 GetShortPathName function from kernel32: the caller passes a long path, a
''' StringBuilder buffer and its size, and gets back the length of the short path written.
''' </summary>
Friend Class Interop

    ' Declare Procedure for GetShortPathName()
    Public Declare Auto Function GetShortPathName Lib "kernel32.dll" (ByVal longPath As String, _
                                                                      <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal ShortPath As System.Text.StringBuilder, _
                                                                      <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U4)> ByVal bufferSize As Integer) As Integer

End Class
