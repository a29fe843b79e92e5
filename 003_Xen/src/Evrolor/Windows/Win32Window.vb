' Wraps a raw window handle as an IWin32Window so WinForms calls that want an owner window can
' take it; the handle is never checked.
Imports System.Windows.Forms
Namespace Evrolor.Windows
    Friend Class Win32Window
        Implements IWin32Window
        Private _hwnd As IntPtr
        Public Sub New(ByVal Handle As IntPtr)
            _hwnd = Handle
        End Sub
        Public ReadOnly Property Handle() As IntPtr Implements IWin32Window.Handle
            Get
                Return _hwnd
            End Get
        End Property
    End Class

End Namespace
