' Helpers that drive the running program. Dialogs: a click that may open a modal dialog or message
' box is posted (BeginInvoke), since Invoke would wait for the modal loop to end; the dialog is then
' found in Application.OpenForms and driven with Invoke, which the modal loop still serves.
Imports System.Reflection
Imports System.Windows.Forms

Public Module Drive
    ''' <summary>
    ''' Connects and waits for the program's first bytes, so that it has taken the connection before
    ''' the next one comes (connections taken out of turn are lost from gvaIPClients).
    ''' </summary>
    Public Function Joined(port As Integer) As Peer
        Dim c = Peer.Connect(port)
        Assert.True(WaitUntil(Function() c.Text().Length > 0), "port " & port)
        Return c
    End Function

    ''' <summary>Clicks the button or menu item on the program's thread without waiting for it.</summary>
    Public Sub Post(p As ProgramFixture, click As Action)
        p.Form.BeginInvoke(click)
    End Sub

    ''' <summary>Waits for a shown form that matches.</summary>
    Public Function WaitForm(p As ProgramFixture, match As Func(Of Form, Boolean)) As Form
        Dim found As Form = Nothing
        WaitUntil(Function()
                      found = p.Ui(Function() Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso match(f)))
                      Return found IsNot Nothing
                  End Function)
        Return found
    End Function

    ''' <summary>Clicks the menu item, then waits for the dialog it opens.</summary>
    Public Function Open(Of T As Form)(p As ProgramFixture, item As ToolStripMenuItem) As T
        Post(p, Sub() item.PerformClick())
        Return DirectCast(WaitForm(p, Function(f) TypeOf f Is T), T)
    End Function

    ''' <summary>Waits for a message box (Mono's MessageBoxForm), presses its button and returns its text.</summary>
    Public Function Answer(p As ProgramFixture, Optional button As String = "OK") As String
        Dim box = WaitForm(p, Function(f) f.GetType().Name = "MessageBoxForm")
        If box Is Nothing Then Return Nothing
        Dim text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
        p.Ui(Sub() box.Controls.OfType(Of Button)().First(Function(b) b.Text = button).PerformClick())
        WaitUntil(Function() p.Ui(Function() Not box.Visible))
        Return text
    End Function

    ''' <summary>True once only the main window is left; closes whatever else is still open.</summary>
    Public Function CloseDialogs(p As ProgramFixture) As Boolean
        Return WaitUntil(Function() p.Ui(Function()
                                             Dim others = Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot p.Form AndAlso f.Visible).ToList()
                                             If others.Count > 0 Then others.Last().Close()
                                             Return others.Count = 0
                                         End Function))
    End Function
End Module

''' <summary>
''' Plays the part of the window manager that Xvfb lacks: marks the program's window minimised
''' (_NET_WM_STATE_HIDDEN) or restored, as a window manager does when asked to. Call on the
''' program's thread.
''' </summary>
Public Module WindowManager
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
    Private Declare Function XInternAtom Lib "libX11.so.6" (display As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
    Private Declare Function XChangeProperty Lib "libX11.so.6" (display As IntPtr, window As IntPtr, prop As IntPtr, type As IntPtr, format As Integer, mode As Integer, ByRef data As IntPtr, count As Integer) As Integer
    Private Declare Function XDeleteProperty Lib "libX11.so.6" (display As IntPtr, window As IntPtr, prop As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (display As IntPtr) As Integer

    Public Sub SetMinimised(form As Form, minimised As Boolean)
        Dim hwnd = Type.GetType("System.Windows.Forms.Hwnd, System.Windows.Forms").GetMethod("ObjectFromHandle").Invoke(Nothing, {form.Handle})
        Dim window = DirectCast(hwnd.GetType().GetField("whole_window", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(hwnd), IntPtr)
        Dim display = XOpenDisplay(IntPtr.Zero)
        Dim state = XInternAtom(display, "_NET_WM_STATE", False)
        If minimised Then
            XChangeProperty(display, window, state, XInternAtom(display, "ATOM", False), 32, 0, XInternAtom(display, "_NET_WM_STATE_HIDDEN", False), 1)
        Else
            XDeleteProperty(display, window, state)
        End If
        XCloseDisplay(display)
    End Sub
End Module
