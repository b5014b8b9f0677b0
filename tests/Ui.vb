Imports System.Reflection

' Drives the program's controls as the message loop would, and points the battery stand-in at a
' file the test writes.
Friend Module Ui
    Friend Const WM_KEYDOWN As Integer = &H100
    Friend Const WM_KEYUP As Integer = &H101
    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private Const WM_LBUTTONUP As Integer = &H202

    Friend Sub Send(control As Control, message As Integer, wParam As Integer)
        GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, New Object() {System.Windows.Forms.Message.Create(control.Handle, message, New IntPtr(wParam), IntPtr.Zero)})
    End Sub

    Friend Sub Click(control As Control)
        Send(control, WM_LBUTTONDOWN, 1)
        Send(control, WM_LBUTTONUP, 0)
    End Sub

    ' Clicks the control that opens the dialog, runs check once the dialog is shown, and closes
    ' the dialog if check left it open.
    Friend Sub WhenShown(dialog As Form, check As Action, click As Control)
        Dim handler As EventHandler = Sub(sender, e)
                                          RemoveHandler dialog.Shown, handler
                                          Try
                                              check()
                                          Finally
                                              If dialog.Visible Then dialog.Close()
                                          End Try
                                      End Sub
        AddHandler dialog.Shown, handler
        Ui.Click(click)
    End Sub

    Friend Sub UseBatteries(ParamArray lines() As String)
        Dim file As String = Path.Combine(Path.GetTempPath(), "llbi-batteries.txt")
        System.IO.File.WriteAllLines(file, lines)
        Environment.SetEnvironmentVariable("BATTERY_STUB_FILE", file)
    End Sub
End Module
