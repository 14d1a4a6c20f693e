' Disables the Close item of a WPF window's system menu, which also greys out the title-bar close
' button, by reaching the window's Win32 handle through its HwndSource.
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Media

Namespace WebUpdate
Public Class WindowNotClose
    Public Declare Function GetSystemMenu Lib "user32.dll" (hWnd As IntPtr, bRevert As Boolean) As IntPtr
    Public Declare Function EnableMenuItem Lib "user32.dll" (hWnd As IntPtr, uIDEnableItem As UInteger, uEnable As UInteger) As Boolean
    Private Const MF_BYCOMMAND As UInteger = &H0
    Private Const MF_GRAYED As UInteger = &H1
    Private Const SC_CLOSE As UInteger = &HF060


    Private _hwndSource As HwndSource = Nothing
    Public Sub DisabledCloseButton(winHndl As Object)
        ' The window must already have its HwndSource, for example after SourceInitialized;
        ' otherwise FromVisual yields Nothing and reading Handle throws.
        Dim hWnd As IntPtr = GetSystemMenu(CType(PresentationSource.FromVisual(CType(winHndl, Visual)), HwndSource).Handle, False)

        If hWnd <> IntPtr.Zero Then
            EnableMenuItem(hWnd, SC_CLOSE, MF_GRAYED)
        End If
    End Sub
End Class

End Namespace
