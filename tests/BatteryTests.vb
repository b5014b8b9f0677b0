Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' Each test writes the battery list before creating frmMain, because the form enumerates batteries
''' in its Load handler.
''' </summary>
Public Class BatteryTests
    ''' <summary>
    ''' The fields follow the order ReadRawValues prints them, from DeviceName to Rate. A
    ''' Capabilities value of 2147483648 exceeds Int32, which checks the unsigned read, and -10520
    ''' checks the signed Rate.
    ''' </summary>
    Private Const First As String = "First Cell;2147483648;1;LION;57000;51420;2571;1285;0;214;2;39870;12408;-10520"
    Private Const Second As String = "Second Cell;1073741824;0;PbAc;24000;23310;1165;582;7;37;1;23310;12910;0"

    <Fact>
    Public Sub MainWindowListsTheBatteriesByDeviceName()
        ' The comment line and the blank line produce no entry, so exactly two batteries are
        ' expected.
        Ui.UseBatteries("# two batteries", First, "", Second)
        Using main As New frmMain()
            main.Show()
            Assert.Equal({"First Cell", "Second Cell"}, main.XpComboBox1.Items.Cast(Of Object)().Select(Function(item) item.ToString()))
            Assert.Equal(0, main.XpComboBox1.SelectedIndex)
            Assert.True(main.XpButton1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub RawValueShowsTheSelectedBatteryFields()
        Ui.UseBatteries(First, Second)
        Using main As New frmMain()
            main.Show()
            ' Selecting the second battery shows that the button reads the selected item and not
            ' the first one.
            main.XpComboBox1.SelectedIndex = 1
            Dim raw As frmRAW = Global.Low_Level_Battery_Info.My.MyProject.Forms.frmRAW
            Dim text As String = Nothing
            Ui.WhenShown(raw, Sub() text = raw.TextBox1.Text, main.XpButton1)
            ' The trailing empty string makes the join end with CRLF, matching the line break
            ' after Rate.
            Assert.Equal(String.Join(vbCrLf,
                "DeviceName          : Second Cell",
                "Capabilities        : 1073741824",
                "Technology          : 0",
                "Chemistry           : PbAc",
                "DesignedCapacity    : 24000",
                "FullChargedCapacity : 23310",
                "DefaultAlert1       : 1165",
                "DefaultAlert2       : 582",
                "CriticalBias        : 7",
                "CycleCount          : 37",
                "PowerState          : 1",
                "Capacity            : 23310",
                "Voltage             : 12910",
                "Rate                : 0", ""), text)
        End Using
    End Sub

    <Fact>
    Public Sub NoBatteryLeavesTheListEmptyAndRawValueDisabled()
        ' With only a comment line there is no battery, so the combo box stays empty and the
        ' button disabled.
        Ui.UseBatteries("# no battery")
        Using main As New frmMain()
            main.Show()
            Assert.Equal(0, main.XpComboBox1.Items.Count)
            Assert.False(main.XpButton1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ComboBoxDrawsItemTextSkipsMinusOneAndSizesItemsToFont()
        Ui.UseBatteries(First)
        Using main As New frmMain(), drawn As New Bitmap(200, 20), expected As New Bitmap(200, 20), g As Graphics = Graphics.FromImage(drawn)
            main.Show()
            Dim combo As XPComboBox = main.XpComboBox1
            ' OnDrawItem is not public, so it is invoked through reflection with a hand-made
            ' DrawItemEventArgs.
            Dim draw As MethodInfo = GetType(XPComboBox).GetMethod("OnDrawItem", BindingFlags.NonPublic Or BindingFlags.Instance)
            g.Clear(Color.Magenta)
            ' Index -1 must draw nothing, so the magenta fill stays untouched.
            draw.Invoke(combo, New Object() {New DrawItemEventArgs(g, combo.Font, New Rectangle(0, 0, 200, 20), -1, DrawItemState.None)})
            Assert.Equal(Color.Magenta.ToArgb(), drawn.GetPixel(10, 10).ToArgb())
            draw.Invoke(combo, New Object() {New DrawItemEventArgs(g, combo.Font, New Rectangle(0, 0, 200, 20), 0, DrawItemState.None)})
            Using e As Graphics = Graphics.FromImage(expected)
                ' The expected image is black text on white with an ellipsis, vertically centered;
                ' it must match pixel for pixel.
                e.Clear(Color.White)
                TextRenderer.DrawText(e, "First Cell", combo.Font, New Rectangle(0, 0, 200, 20), Color.Black, TextFormatFlags.EndEllipsis Or TextFormatFlags.VerticalCenter)
            End Using
            Dim differing As Integer = Enumerable.Range(0, 200 * 20).Count(Function(i) drawn.GetPixel(i Mod 200, i \ 200) <> expected.GetPixel(i Mod 200, i \ 200))
            Assert.Equal(0, differing)
            combo.Font = New Font("Tahoma", 14.0F)
            ' Item height is expected to follow the font height plus 4 pixels.
            Assert.Equal(combo.Font.Height + 4, combo.ItemHeight)
        End Using
    End Sub

    <Fact>
    Public Sub ReadingABatteryThatIsGoneFailsWithTheDriverError()
        Ui.UseBatteries(First)
        ' The battery is found while the list holds one entry.
        Dim battery As Battery = battery.GetBatteries().Single()
        ' Emptying the list afterwards makes ReadRawValues fail when it reopens the device.
        Ui.UseBatteries()
        Dim failure = Assert.Throws(Of Win32Exception)(Function() battery.ReadRawValues())
        ' Error code 2 is the one raised when the device can no longer be opened.
        Assert.Equal(2, failure.NativeErrorCode)
    End Sub
End Class
