Imports System.Runtime.InteropServices

''' <summary>
''' The Windows calls of the controls: z-order of a window and the shell's icon of a file or folder.
''' </summary>
Friend NotInheritable Class NativeMethods

    Private Sub New()
    End Sub

    Friend Shared ReadOnly HWND_TOPMOST As New IntPtr(-1)

    ''' <summary>
    ''' True under Mono, whose Windows Forms differs from .NET's where the controls adapt to it.
    ''' </summary>
    Friend Shared ReadOnly OnMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

    Private Const SHGFI_ICON As UInteger = &H100UI
    Private Const SHGFI_SMALLICON As UInteger = &H1UI

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As UInteger
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String
    End Structure

    <DllImport("user32.dll", SetLastError:=True)> _
    Friend Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    End Function

    <DllImport("shell32.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function SHGetFileInfo(ByVal pszPath As String, ByVal dwFileAttributes As UInteger, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As UInteger, ByVal uFlags As UInteger) As IntPtr
    End Function

    <DllImport("user32.dll", SetLastError:=True)> _
    Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' The small icon that the shell shows for the path, or Nothing when the shell gives none.
    ''' </summary>
    Friend Shared Function GetShellIcon(ByVal path As String) As Bitmap
        Dim info As New SHFILEINFO
        SHGetFileInfo(path, 0UI, info, CUInt(Marshal.SizeOf(info)), SHGFI_ICON Or SHGFI_SMALLICON)
        If info.hIcon = IntPtr.Zero Then
            Return Nothing
        End If
        Dim result As Bitmap = Icon.FromHandle(info.hIcon).ToBitmap()
        DestroyIcon(info.hIcon)
        Return result
    End Function

End Class
