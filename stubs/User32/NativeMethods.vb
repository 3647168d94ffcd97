' Stand-in for Windows' user32 (ClipCursor, GetWindowRect, GetDesktopWindow, SendMessageA with
' EM_GETLINECOUNT, GetAsyncKeyState): managed functions answering from WinForms' own state, and
' from the X server's keyboard for the keys held down now.
Imports System.Drawing
Imports System.Windows.Forms
Namespace User32
    Public Module NativeMethods
        Private Const WM_KEYDOWN As Integer = &H100
        Private Const WM_SYSKEYDOWN As Integer = &H104
        Private Const EM_GETLINECOUNT As Integer = &HBA
        ' The desktop window's handle as Windows numbers it; no control has it here.
        Private Const HWND_DESKTOP As Integer = &H10010

        ' The X keysyms of the keys asked for other than the modifiers.
        Private Const XK_Tab As Integer = &HFF09
        Private Const XK_Return As Integer = &HFF0D

        Private ReadOnly moLock As New Object
        Private ReadOnly moPremuti As New HashSet(Of Integer)
        Private moDisplay As IntPtr

        Private Declare Function XOpenDisplay Lib "libX11" (ByVal psNome As IntPtr) As IntPtr
        Private Declare Function XQueryKeymap Lib "libX11" (ByVal poDisplay As IntPtr, ByVal pabTasti As Byte()) As Integer
        Private Declare Function XKeysymToKeycode Lib "libX11" (ByVal poDisplay As IntPtr, ByVal piKeysym As IntPtr) As Byte

        ' The key messages are watched from the first call on: every dialog calls ClipCursor from
        ' HandleCreated before any key reaches it.
        Sub New()
            Application.AddMessageFilter(New FiltroTasti)
        End Sub

        Private Class FiltroTasti
            Implements IMessageFilter
            Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
                Dim liTasto = m.WParam.ToInt32() And &HFF
                SyncLock moLock
                    Select Case m.Msg
                        Case WM_KEYDOWN, WM_SYSKEYDOWN
                            moPremuti.Add(liTasto)
                    End Select
                End SyncLock
                Return False
            End Function
        End Class

        ' The rectangle is a RECT: X, Y, Width and Height hold left, top, right and bottom.
        Public Function ClipCursor(ByRef lpRect As Rectangle) As Integer
            Cursor.Clip = Rectangle.FromLTRB(lpRect.X, lpRect.Y, lpRect.Width, lpRect.Height)
            Return 1
        End Function

        ' Screen bounds of the control behind the handle (the screen for the desktop), as a RECT.
        Public Function GetWindowRect(ByVal hwnd As Integer, ByRef lpRect As Rectangle) As Integer
            Dim loRett As Rectangle
            If hwnd = HWND_DESKTOP Then
                loRett = Screen.PrimaryScreen.Bounds
            Else
                Dim loControllo = Control.FromHandle(New IntPtr(hwnd))
                If loControllo Is Nothing Then Return 0
                loRett = loControllo.Bounds
                If loControllo.Parent IsNot Nothing Then loRett = loControllo.Parent.RectangleToScreen(loRett)
            End If
            lpRect = New Rectangle(loRett.Left, loRett.Top, loRett.Right, loRett.Bottom)
            Return 1
        End Function

        Public Function GetDesktopWindow() As Integer
            Return HWND_DESKTOP
        End Function

        ' EM_GETLINECOUNT: the lines the text box shows, each line of its text wrapped at the
        ' box's width in its font (at least 1, as for an empty box).
        Public Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
            If wMsg <> EM_GETLINECOUNT Then Throw New NotSupportedException("Message &H" & Hex(wMsg))
            Dim loTesto = TryCast(Control.FromHandle(hwnd), TextBoxBase)
            If loTesto Is Nothing Then Return 0
            If Not loTesto.Multiline Then Return 1
            Dim loArea As New Size(loTesto.ClientSize.Width, 0)
            Dim liFlag = TextFormatFlags.WordBreak Or TextFormatFlags.TextBoxControl
            Dim liRiga = TextRenderer.MeasureText("0", loTesto.Font, loArea, liFlag).Height
            Dim liRighe = 0
            For Each lsRiga In loTesto.Text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
                If lsRiga = "" Or Not loTesto.WordWrap Then
                    liRighe += 1
                Else
                    liRighe += Math.Max(1, CInt(TextRenderer.MeasureText(lsRiga, loTesto.Font, loArea, liFlag).Height / liRiga))
                End If
            Next
            Return liRighe
        End Function

        ' Whether the key with this keysym is held down on the X server's keyboard, as Windows
        ' reads the keyboard itself: a key let go while another window had the focus is up.
        Private Function GiuSullaTastiera(piKeysym As Integer) As Boolean
            Dim labTasti(31) As Byte
            If moDisplay = IntPtr.Zero Then moDisplay = XOpenDisplay(IntPtr.Zero)
            XQueryKeymap(moDisplay, labTasti)
            Dim liCodice = XKeysymToKeycode(moDisplay, New IntPtr(piKeysym))
            Return (labTasti(liCodice \ 8) And (1 << (liCodice Mod 8))) <> 0
        End Function

        ' Bit &H8000: the key is down now; bit 1: it was pressed since the last call for it.
        Public Function GetAsyncKeyState(ByVal vKey As Keys) As Short
            Dim liTasto = CInt(vKey) And &HFF
            Dim lbGiu As Boolean, lbPremuto As Boolean
            SyncLock moLock
                lbPremuto = moPremuti.Remove(liTasto)
            End SyncLock
            Select Case liTasto
                Case Keys.ShiftKey : lbGiu = (Control.ModifierKeys And Keys.Shift) <> 0
                Case Keys.ControlKey : lbGiu = (Control.ModifierKeys And Keys.Control) <> 0
                Case Keys.Menu : lbGiu = (Control.ModifierKeys And Keys.Alt) <> 0
                Case Keys.Tab : lbGiu = GiuSullaTastiera(XK_Tab)
                Case Keys.Return : lbGiu = GiuSullaTastiera(XK_Return)
            End Select
            Return If(lbGiu, &H8000S, 0S) Or If(lbPremuto, 1S, 0S)
        End Function
    End Module
End Namespace
