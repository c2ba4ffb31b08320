''' <summary>
''' The host's window handle as an owner for the add-in's dialogs.
''' </summary>
Public Class Win32HWNDWrapper
    Implements IWin32Window

    Private ReadOnly m_hWnd As IntPtr

    Public Sub New(ByVal lHWND As Integer)
        m_hWnd = New IntPtr(lHWND)
    End Sub

    Public ReadOnly Property Handle As IntPtr Implements IWin32Window.Handle
        Get
            Return m_hWnd
        End Get
    End Property

End Class
