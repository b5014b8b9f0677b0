Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' These tests share process-wide state such as PATH and the default form instances, which is why
''' the assembly disables parallel test runs.
''' </summary>
Public Class AppTests

    <Fact>
    Public Sub StartShowsTheMainWindow()
        Dim shown As String = Nothing
        ' The program's entry point runs on its own STA thread, because Windows Forms needs STA
        ' and Application.Run blocks until the main window closes.
        Dim app As New Thread(Sub()
                                  ' The handler is declared before it is assigned so that the
                                  ' lambda can remove itself.
                                  Dim idle As EventHandler = Nothing
                                  idle = Sub(sender, e)
                                             Dim main As Form = Application.OpenForms.OfType(Of frmMain)().FirstOrDefault()
                                             ' Idle can fire before the main form exists or is
                                             ' visible, so the handler waits for a visible
                                             ' frmMain.
                                             If main Is Nothing OrElse Not main.Visible Then Return
                                             RemoveHandler Application.Idle, idle
                                             shown = main.Text
                                             ' Closing the main window ends Application.Run, so
                                             ' the entry point returns and the thread finishes.
                                             main.Close()
                                         End Sub
                                  AddHandler Application.Idle, idle
                                  GetType(frmMain).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}})
                              End Sub)
        app.SetApartmentState(ApartmentState.STA)
        app.Start()
        ' The 30-second join keeps a program that never exits from hanging the test run.
        Assert.True(app.Join(30000), "the program did not end after its main window was closed")
        Assert.Equal("Low-Level Battery Info", shown)
    End Sub

    <Fact>
    Public Sub AboutShowsLogoNamesAndUserThenOkCloses()
        ' The window is shown so its buttons have handles that can receive the sent mouse
        ' messages.
        Using main As New frmMain()
            main.Show()
            ' This is the default instance that XpButton2_Click shows, so the Shown handler is
            ' attached to the dialog that actually opens.
            Dim about As frmAbout = Global.Low_Level_Battery_Info.My.MyProject.Forms.frmAbout
            Dim seen As String = Nothing
            Ui.WhenShown(about, Sub()
                                    ' The values are joined with "|" so that a single assertion
                                    ' reports every mismatch at once.
                                    seen = String.Join("|", about.Label23.Text, about.Label24.Text, about.Label1.Text, about.Label2.Text, about.PictureBox1.Image IsNot Nothing)
                                    Ui.Click(about.XpButton1)
                                    Assert.False(about.Visible)
                                End Sub, main.XpButton2)
            Assert.Equal("Low-Level Battery Info 1.5|Copyright © 2015 - 2026 Contoso Studio. All Rights Reserved.|Registered to :|" & Environment.UserName & "|True", seen)
        End Using
    End Sub

    <Fact>
    Public Sub HomePageRunsTheSystemHandlerForTheAddress()
        ' Mono looks the address up as a program on PATH, so a handler stands at that path.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim handler As String = Path.Combine(folder, "https:", "contoso-studio.example", "batteryinfo.htm")
        Dim opened As String = Path.Combine(folder, "opened")
        Directory.CreateDirectory(Path.GetDirectoryName(handler))
        ' The script writes its own invocation path, $0, to the opened file.
        File.WriteAllText(handler, "#!/bin/sh" & vbLf & "echo ""$0"" > '" & opened & "'" & vbLf)
        Process.Start("chmod", "+x """ & handler & """").WaitForExit()
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        ' The folder is put first on PATH so the lookup finds the handler before anything else.
        Environment.SetEnvironmentVariable("PATH", folder & ":" & oldPath)
        Try
            Using about As New frmAbout()
                Ui.Click(about.XpButton2)
            End Using
            ' The launch does not wait for the handler, so the file is polled every 100 ms for up
            ' to 15 seconds.
            Dim deadline As Date = Date.Now.AddSeconds(15)
            While Not File.Exists(opened) AndAlso Date.Now < deadline
                Thread.Sleep(100)
            End While
            ' Only the end of the path is compared, because $0 begins with the temporary folder.
            Assert.EndsWith("contoso-studio.example/batteryinfo.htm", File.ReadAllText(opened).Trim())
        Finally
            ' PATH is restored and the folder deleted even when an assertion fails.
            Environment.SetEnvironmentVariable("PATH", oldPath)
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub XPButtonClicksOnLeftClickAndOnSpaceOrEnterReleased()
        Using button As New XPButton()
            Dim clicks As Integer = 0
            AddHandler button.Click, Sub() clicks += 1
            Ui.Click(button)
            Assert.Equal(1, clicks)
            For Each key As Keys In {Keys.Space, Keys.Enter}
                ' A key-down followed by a key-up counts as one click, so Space and Enter bring
                ' the total from 1 to 3.
                Ui.Send(button, Ui.WM_KEYDOWN, key)
                Ui.Send(button, Ui.WM_KEYUP, key)
            Next
            Assert.Equal(3, clicks)
            ' A key-up without a preceding key-down must not click, so the count stays at 3.
            Ui.Send(button, Ui.WM_KEYUP, Keys.Space)
            Assert.Equal(3, clicks)
        End Using
    End Sub
End Class
