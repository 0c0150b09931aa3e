''' <summary>
''' The Windows API calls the widget makes to talk to Beldadex Doctor and to place its own window.
''' </summary>
Module modWindow
    Private Const HWND_TOPMOST As Integer = -1
    Private Const HWND_NOTOPMOST As Integer = -2
    Private Const HWND_BOTTOM As Integer = 1
    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2

    Public Declare Function PostMessage Lib "user32" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function ReleaseCapture Lib "user32" () As Integer
    ' LPStr, so that a class or title left out goes as a null pointer.
    Public Declare Function FindWindowEx Lib "user32" (ByVal hWndParent As Integer, ByVal hWndChildAfter As Integer, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpszClass As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpszWindow As String) As Integer
    Private Declare Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function SetCurrentDirectory Lib "kernel32" (ByVal lpPathName As String) As Integer

    ''' <summary>
    ''' Handle of the desktop's worker window, 0 when there is none.
    ''' </summary>
    Public Function GetDesktopWorkerWindow() As Integer
        Return FindWindowEx(0, 0, "WorkerW", Nothing)
    End Function

    ' The callers pass only z-order flags, so the position and the size are always kept.
    Public Sub SetWindowTopMost(ByVal hWnd As IntPtr, ByVal wFlags As Integer)
        SetWindowPos(hWnd, HWND_TOPMOST, 0, 0, 0, 0, wFlags Or SWP_NOMOVE Or SWP_NOSIZE)
    End Sub

    Public Sub SetWindowNoTopMost(ByVal hWnd As IntPtr, ByVal wFlags As Integer)
        SetWindowPos(hWnd, HWND_NOTOPMOST, 0, 0, 0, 0, wFlags Or SWP_NOMOVE Or SWP_NOSIZE)
    End Sub

    Public Sub SetWindowBottom(ByVal hWnd As IntPtr, ByVal wFlags As Integer)
        SetWindowPos(hWnd, HWND_BOTTOM, 0, 0, 0, 0, wFlags Or SWP_NOMOVE Or SWP_NOSIZE)
    End Sub

End Module
