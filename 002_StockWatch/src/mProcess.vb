Module mProcess

#Region "ShellExecute"

    ' The structure passed to ShellExecuteEx
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Class CSHELLEXECUTEEX
        Public cbSize As UInt32 ' should set to structure size in bytes
        Public fMask As UInt32 ' combination of SEE_ flags
        Public hwnd As IntPtr ' window handle
        Public lpVerb As IntPtr ' pointer to a zero-terminated string
        Public lpFile As IntPtr ' pointer to a zero-terminated string
        Public lpParameters As IntPtr ' pointer to a zero-terminated string
        Public lpDirectory As IntPtr ' pointer to a zero-terminated string
        Public nShow As Integer ' One of the values from SW_
        Public hInstApp As IntPtr ' hInstApp (IntPtr)
        Public lpIDList As IntPtr ' shdl: used with SEE_IDLIST flag
        Public lpClass As IntPtr ' shdl: used with SEE_CLASSNAME/KEYNAME
        Public hkeyClass As IntPtr ' shdl: used with SEE_CLASSKEY
        Public dwHotKey As UInt32 ' shdl: should not use.
        Public hIcon As IntPtr ' shdl: (handle to icon) from SEE_ICON flag
        Public hProcess As IntPtr ' shdl: (handle to process)
    End Class

    ' call the shell function
    Public Declare Function ShellExecuteEx Lib "coredll" _
   (ByVal ex As CSHELLEXECUTEEX) As Integer

    Public Declare Function LocalAlloc Lib "coredll" _
        (ByVal flags As Int32, ByVal size As Int32) As IntPtr
    Public Declare Sub LocalFree Lib "coredll" _
        (ByVal ptr As IntPtr)
    Public Sub OpenUrl(ByVal Url As String)
        ' Encode the string
        Dim ByteLength As Integer = (Url.Length * 2) + 2
        ' Flag &H40 zero-fills the block. The two bytes left after the copy are therefore the null
        ' terminator.
        Dim BA As IntPtr = LocalAlloc(&H40, ByteLength)
        System.Runtime.InteropServices.Marshal.Copy(System.Text.Encoding.Unicode.GetBytes(Url), 0, BA, ByteLength - 2)

        Dim sei As New CSHELLEXECUTEEX()
        ' Fifteen 4-byte fields give 60 bytes. This holds only while IntPtr is 4 bytes wide.
        sei.cbSize = Convert.ToUInt32(15 * 4)
        sei.dwHotKey = Convert.ToUInt32(0)
        sei.fMask = Convert.ToUInt32(0)
        sei.hIcon = System.IntPtr.Zero
        sei.hInstApp = System.IntPtr.Zero
        sei.hProcess = System.IntPtr.Zero
        sei.lpClass = System.IntPtr.Zero
        sei.lpDirectory = System.IntPtr.Zero
        sei.lpIDList = System.IntPtr.Zero
        sei.lpParameters = System.IntPtr.Zero
        sei.lpVerb = System.IntPtr.Zero
        sei.nShow = 0
        sei.lpFile = BA
        ShellExecuteEx(sei)
        ' Freed only after the call returns, because the shell reads the URL through lpFile.
        LocalFree(BA)
    End Sub
#End Region

End Module
