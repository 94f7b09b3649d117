Imports System.Reflection
Imports Advantech.WinCE.Driver
Imports WDT_TEST
Imports Xunit

''' <summary>
''' Tests drive WDTForm against a Watchdog whose board is chosen by the WDT_CHIPTYPE environment
''' variable, which each test sets before creating the form so that the form's Load opens that
''' board. Messages runs a step while a timer records and closes any message boxes, so that a modal
''' error box cannot block the test. Several tests also open a second Watchdog on the same device,
''' to preset the timeout and enable state that the form shows or to read back what it wrote.
''' </summary>
Public Class WDTFormTests

    ' Runs the action and returns the text of each MessageBox that it shows, closing each one.
    Private Shared Function Messages(ByVal action As Action) As List(Of String)
        Dim shown As New List(Of String)
        ' Ticks still arrive while a modal MessageBox pumps messages on this thread, which is how
        ' boxes shown inside the action get closed; only forms with a nonpublic instance field
        ' named msgbox_text are treated as message boxes.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' ToList copies the open forms first, because closing a box
                                   ' inside the loop changes Application.OpenForms.
                                   For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       Dim text As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       If text IsNot Nothing Then
                                           shown.Add(CStr(text.GetValue(box)))
                                           box.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        action()
        ' Disposing stops the ticks, so boxes shown after this call are not recorded by it.
        timer.Dispose()
        Return shown
    End Function

    ' Sets the stand-in's board up with a watchdog of this chip type and opens it.
    Private Shared Function OpenBoard(ByVal chipType As String) As Watchdog
        Environment.SetEnvironmentVariable("WDT_CHIPTYPE", chipType)
        Dim device As New Watchdog
        device.OpenDevice("WDT1:")
        Return device
    End Function

    ' Shows the form on a board (Nothing: without a watchdog) and returns the messages that a click
    ' on one of its buttons shows.
    Private Shared Function ClickMessages(ByVal chipType As String, ByVal button As Func(Of WDTForm, Button)) As List(Of String)
        Environment.SetEnvironmentVariable("WDT_CHIPTYPE", chipType)
        Dim form As New WDTForm
        ' Load's messages are drained here so that a failed open cannot block, and only the
        ' messages from the click are returned.
        Messages(Sub() form.Show())
        Dim shown As List(Of String) = Messages(Sub() button(form).PerformClick())
        form.Close()
        Return shown
    End Function

    <Fact>
    Public Sub LoadShowsTheDevicesTimeoutAndEnableState()
        Dim device As Watchdog = OpenBoard("3")
        ' On chip type 3 a timeout of 4 is item 4 of six entries, "30 Seconds", which shows that
        ' the index is used unchanged.
        device.TimeOut = 4
        device.Enable = True
        Dim form As New WDTForm
        Assert.Empty(Messages(Sub() form.Show()))
        Assert.Equal(6, form.TimeSpanBox.Items.Count)
        Assert.Equal("30 Seconds", form.TimeSpanBox.SelectedItem)
        Assert.Equal("Disable", form.EnableBtn.Text)
        form.Close()
        device.CloseDevice()
    End Sub

    <Theory>
    <InlineData("1", 7, "60 Seconds")>
    <InlineData("2", 14, "2 Hour 15 Seconds")>
    <InlineData("3", 6, "40 Seconds")>
    <InlineData("4", 6, "4 Minutes 15 Seconds")>
    <InlineData("5", 6, "4 Minutes 15 Seconds")>
    <InlineData("6", 6, "4 Minutes 15 Seconds")>
    <InlineData("7", 12, "19 Minutes")>
    <InlineData("8", 6, "4 Minutes 15 Seconds")>
    Public Sub EachChipTypeGetsItsTimeSpans(ByVal chipType As String, ByVal count As Integer, ByVal last As String)
        Dim device As Watchdog = OpenBoard(chipType)
        device.TimeOut = 0
        device.Enable = False
        Dim form As New WDTForm
        form.Show()
        Assert.Equal(count, form.TimeSpanBox.Items.Count)
        ' The last item ties the list to the chip's branch in Load; chip type 7, for example,
        ' gives 12 items ending with "19 Minutes".
        Assert.Equal(last, form.TimeSpanBox.Items(count - 1))
        Assert.Equal("Enable", form.EnableBtn.Text)
        form.Close()
        device.CloseDevice()
    End Sub

    <Fact>
    Public Sub LoadWithoutDeviceShowsOpenDeviceError()
        ' With the variable cleared, the open is expected to fail, so Load stops after the error
        ' and adds no items.
        Environment.SetEnvironmentVariable("WDT_CHIPTYPE", Nothing)
        Dim form As New WDTForm
        Assert.Equal({"Open Device Error"}, Messages(Sub() form.Show()))
        Assert.Empty(form.TimeSpanBox.Items)
        form.Close()
    End Sub

    <Fact>
    Public Sub PickingATimeSpanWritesItsIndex()
        Dim device As Watchdog = OpenBoard("4")
        device.TimeOut = 1
        Dim form As New WDTForm
        form.Show()
        Assert.Equal(1, form.TimeSpanBox.SelectedIndex)
        ' A timeout still at 1 shows that the change event raised by Load's own SelectedIndex
        ' assignment was skipped, so the set to 3 below is the first value written.
        Assert.Equal(1, device.TimeOut)
        form.TimeSpanBox.SelectedIndex = 3
        Assert.Equal(3, device.TimeOut)
        form.Close()
        device.CloseDevice()
    End Sub

    <Fact>
    Public Sub EnableButtonTogglesTheWatchdog()
        Dim device As Watchdog = OpenBoard("4")
        device.Enable = False
        Dim form As New WDTForm
        form.Show()
        form.EnableBtn.PerformClick()
        Assert.True(device.Enable)
        Assert.Equal("Disable", form.EnableBtn.Text)
        form.EnableBtn.PerformClick()
        Assert.False(device.Enable)
        Assert.Equal("Enable", form.EnableBtn.Text)
        form.Close()
        device.CloseDevice()
    End Sub

    <Fact>
    Public Sub StrobeButtonStrobesOrShowsError()
        Assert.Empty(ClickMessages("4", Function(form) form.StrobeBtn))
        ' Without a board the strobe call is expected to return False, so the click shows the
        ' error message.
        Assert.Equal({"Strobe Watchdog Error!"}, ClickMessages(Nothing, Function(form) form.StrobeBtn))
    End Sub

    <Fact>
    Public Sub TestButtonRequestsRebootOrShowsError()
        Assert.Empty(ClickMessages("4", Function(form) form.RebootBtn))
        Assert.Equal({"Reboot Watchdog Error!"}, ClickMessages(Nothing, Function(form) form.RebootBtn))
    End Sub

    <Fact>
    Public Sub ClosingTheWindowClosesTheDevice()
        Environment.SetEnvironmentVariable("WDT_CHIPTYPE", "4")
        Dim form As New WDTForm
        form.Show()
        Dim field As FieldInfo = GetType(WDTForm).GetField("m_Watchdog", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim watchdog As Watchdog = CType(field.GetValue(form), Watchdog)
        Assert.NotEqual(IntPtr.Zero, watchdog.handle)
        form.Close()
        ' The handle was nonzero after Load opened the device, and the CloseDevice call in Closed
        ' is expected to return it to IntPtr.Zero.
        Assert.Equal(IntPtr.Zero, watchdog.handle)
    End Sub
End Class
