' Turns a Windows CE form into a full-screen kiosk. Start hides and disables the shell taskbar,
' removes the control box, maximizes the form and stretches its window over the primary screen. It
' then adds a small button that toggles the soft input panel, and Stop shows the taskbar again.
' The form's window handle is found once through mouse capture and cached for the coredll.dll
' calls.
#Region " Imports "

Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms

#End Region

Namespace CEKiosk
Public Class Kiosk

#Region " DLL Imports "

    <DllImport("coredll.dll")> _
    Private Shared Function SetWindowPos(ByVal handle As IntPtr, ByVal hwnd2 As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean
    End Function

    <DllImport("coredll.dll")> _
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal _
    lpWindowName As String) As IntPtr
    End Function

    <DllImport("coredll.dll")> _
    Private Shared Function GetCapture() As IntPtr
    End Function

    <DllImport("coredll.dll")> _
    Private Shared Function ShowWindow(ByVal handle As IntPtr, ByVal visible As Integer) As IntPtr
    End Function

    <DllImport("coredll.dll")> _
    Private Shared Function EnableWindow(ByVal hwnd As IntPtr, ByVal enabled As Boolean) As Boolean
    End Function

    <DllImport("coredll.dll")> _
    Private Shared Sub SipShowIM(ByVal dwFlag As Integer)
    End Sub

    <DllImport("coredll.dll")> _
    Private Shared Function SipGetInfo(ByVal sipInfo As SIPINFO) As Boolean
    End Function

#End Region

#Region " Private fields "

    Private _mainForm As Form

    ''' <summary>
    ''' Cached window handle, where zero means the Hwnd property has not looked it up yet.
    ''' </summary>
    Private _hwnd As IntPtr = IntPtr.Zero

#End Region

#Region " Constants "

    Private Const SIPF_OFF As Integer = &H0
    Private Const SIPF_ON As Integer = &H1

    Private Const HWND_TOPMOST As Integer = -1
    Private Const SWP_SHOWWINDOW As Integer = 64

    Private Const SW_HIDE As Integer = 0
    Private Const SW_SHOW As Integer = 1

#End Region

#Region " Structures "

    Private Structure RECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Private Class SIPINFO

        Public cbSize As Integer
        Public fdwFlags As Integer
        Public rcVisibleDesktop As RECT
        Public rcSipRect As RECT
        Public dwImDataSize As Integer
        Public pvImData As Integer

        Public Sub New()
            ' Sets cbSize to the marshalled size of the class, which is 48 bytes: four integers
            ' plus two 16-byte RECTs. SipGetInfo reads this size to know which structure it fills.
            cbSize = Marshal.SizeOf(GetType(SIPINFO))
        End Sub

    End Class

#End Region

    ' window handle of the main form, obtained by capturing the mouse
    Private ReadOnly Property Hwnd() As IntPtr
        Get
            If _hwnd.Equals(IntPtr.Zero) Then
                ' Capturing the mouse makes the form the capture window, so GetCapture returns its
                ' handle. Capture is released at once so that input is not held.
                _mainForm.Capture = True
                _hwnd = GetCapture()
                _mainForm.Capture = False
            End If

            Return _hwnd
        End Get
    End Property

#Region " Public methods "

    Public Sub New(ByVal mainForm As Form)
        If mainForm Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Me._mainForm = mainForm
    End Sub

    Public Sub Start()
        _mainForm.ControlBox = False
        ' The taskbar is hidden first, and SetWindowPos below then sizes the window from 0,0 to
        ' the full primary screen.
        EnableToolbar(False)
        _mainForm.WindowState = FormWindowState.Maximized

        SetWindowPos(Hwnd, 0, 0, 0, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height, SWP_SHOWWINDOW)

        ' show soft input panel
        Dim sip As New Button()
        sip.Width = 40
        sip.Height = 20
        sip.Text = "SIP"

        AddHandler sip.Click, AddressOf sip_Click

        ' Places the button 2 pixels in from the bottom-right corner of the client area. With a
        ' 240 by 294 client area, it lands at 198, 272.
        sip.Location = New Point(_mainForm.ClientRectangle.Width - sip.Width - 2, _mainForm.ClientRectangle.Height - sip.Height - 2)

        _mainForm.Controls.Add(sip)
    End Sub

    Public Sub [Stop]()
        ' Only restores the taskbar and leaves the control box and window state as Start set them.
        EnableToolbar(True)
    End Sub

    Public Shared Sub EnableToolbar(ByVal enabled As Boolean)
        ' Finds the taskbar by its window class name and returns without doing anything when it is
        ' not found. The method is Shared, so it needs no Kiosk instance.
        Dim hTaskBar As IntPtr = FindWindow("HHTaskBar", Nothing)

        If hTaskBar.Equals(IntPtr.Zero) Then
            Return
        End If

        If enabled Then
            ShowWindow(hTaskBar, SW_SHOW)
        Else
            ShowWindow(hTaskBar, SW_HIDE)
        End If
        EnableWindow(hTaskBar, enabled)
    End Sub

    Public Sub ShowSIP(ByVal value As Boolean)
        If value Then
            SipShowIM(SIPF_ON)
        Else
            SipShowIM(SIPF_OFF)
        End If
    End Sub

#End Region

#Region " Private methods "

    Private Sub sip_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sipInfo As New SIPINFO()
        ' Fills fdwFlags with the current panel state. If the on bit is set, (1 And 1) equals
        ' SIPF_ON, so ShowSIP receives False.
        SipGetInfo(sipInfo)

        ' The click shows the panel when it is off and hides it when it is on.
        ShowSIP((sipInfo.fdwFlags And SIPF_ON) <> SIPF_ON)

    End Sub

#End Region

End Class
End Namespace
