' Lets the user control a watchdog device through a form: on load it opens "WDT1:", reads the chip
' type, and fills TimeSpanBox with the timeout labels for that chip. After that, the device and
' the form stay in step through shared state. The selected list position is written to the
' device's TimeOut. The Enable button flips the device's Enable state. Other buttons call strobe
' and reboot and report a false result. IniStatus links the load code to the selection handler so
' that the selection set during loading is not sent back to the device.
Imports Advantech.WinCE.Driver
Partial Public Class WDTForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Win Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' These constants are compared with the ChipType the driver reports to choose a timeout list,
    ''' so their numeric values must match what the driver returns.
    ''' </summary>
    Const WDT_CHIPSET_TYPE_443 As Integer = 1
    Const WDT_CHIPSET_TYPE_W83977AF As Integer = 2
    Const WDT_CHIPSET_TYPE_W83627HF As Integer = 4
    Const WDT_CHIPSET_TYPE_TPC60S As Integer = 3
    Const WDT_CHIPSET_TYPE_ADAM5550 As Integer = 5
    Const WDT_CHIPSET_TYPE_F75111R As Integer = 6
    Const WDT_CHIPSET_TYPE_XSC As Integer = 7
    Const WDT_CHIPSET_TYPE_SCH311X As Integer = 8

    ''' <summary>
    ''' Set just before Load assigns SelectedIndex, so the SelectedIndexChanged event raised by that
    ''' assignment is not written back to the device.
    ''' </summary>
    Private IniStatus As Boolean
    ''' <summary>
    ''' Created in Load and used by every handler afterwards, then closed in the Closed handler.
    ''' </summary>
    Private m_Watchdog As Watchdog

    Public Shared Sub Main()
        Application.Run(New WDTForm)
    End Sub

    Private Sub WDTForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_Watchdog = New Watchdog
        m_Watchdog.OpenDevice("WDT1:")
        ' A failed open leaves the handle at IntPtr.Zero, and the form then stays without any timeout
        ' items.
        If m_Watchdog.handle = IntPtr.Zero Then
            MessageBox.Show("Open Device Error")
            Exit Sub
        End If
        ' Each branch adds its labels in a fixed order because the label's position, not its text,
        ' becomes the TimeOut value. For example, picking "45 Seconds" from the W83977AF list
        ' writes index 1. A chip type with no branch adds no items.
        Dim ChipType As Integer = m_Watchdog.ChipType
        If ChipType = WDT_CHIPSET_TYPE_443 Then
            TimeSpanBox.Items.Add("2 Seconds")
            TimeSpanBox.Items.Add("5 Seconds")
            TimeSpanBox.Items.Add("10 Seconds")
            TimeSpanBox.Items.Add("15 Seconds")
            TimeSpanBox.Items.Add("30 Seconds")
            TimeSpanBox.Items.Add("45 Seconds")
            TimeSpanBox.Items.Add("60 Seconds")

        ElseIf ChipType = WDT_CHIPSET_TYPE_W83977AF Then
            TimeSpanBox.Items.Add("15 Seconds")
            TimeSpanBox.Items.Add("45 Seconds")
            TimeSpanBox.Items.Add("1 Minute 15 Seconds")
            TimeSpanBox.Items.Add("2 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("3 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("4 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("5 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("10 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("20 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("30 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("40 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("50 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("1 Hour 15 Seconds")
            TimeSpanBox.Items.Add("2 Hour 15 Seconds")

        ElseIf ChipType = WDT_CHIPSET_TYPE_W83627HF Then
            TimeSpanBox.Items.Add("15 Seconds")
            TimeSpanBox.Items.Add("45 Seconds")
            TimeSpanBox.Items.Add("1 Minute 15 Seconds")
            TimeSpanBox.Items.Add("2 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("3 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("4 Minutes 15 Seconds")

        ElseIf ChipType = WDT_CHIPSET_TYPE_TPC60S Then
            TimeSpanBox.Items.Add("2 Seconds")
            TimeSpanBox.Items.Add("5 Seconds")
            TimeSpanBox.Items.Add("10 Seconds")
            TimeSpanBox.Items.Add("15 Seconds")
            TimeSpanBox.Items.Add("30 Seconds")
            TimeSpanBox.Items.Add("40 Seconds")

        ElseIf ChipType = WDT_CHIPSET_TYPE_ADAM5550 Then
            TimeSpanBox.Items.Add("15 Seconds")
            TimeSpanBox.Items.Add("45 Seconds")
            TimeSpanBox.Items.Add("1 Minute 15 Seconds")
            TimeSpanBox.Items.Add("2 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("3 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("4 Minutes 15 Seconds")

        ElseIf ChipType = WDT_CHIPSET_TYPE_XSC Then
            TimeSpanBox.Items.Add("2 Seconds")
            TimeSpanBox.Items.Add("5 Seconds")
            TimeSpanBox.Items.Add("10 Seconds")
            TimeSpanBox.Items.Add("15 Seconds")
            TimeSpanBox.Items.Add("30 Seconds")
            TimeSpanBox.Items.Add("45 Seconds")
            TimeSpanBox.Items.Add("60 Seconds")
            TimeSpanBox.Items.Add("2 Minutes")
            TimeSpanBox.Items.Add("5 Minutes")
            TimeSpanBox.Items.Add("10 Minutes")
            TimeSpanBox.Items.Add("15 Minutes")
            TimeSpanBox.Items.Add("19 Minutes")

        ElseIf ChipType = WDT_CHIPSET_TYPE_F75111R Then
            TimeSpanBox.Items.Add("15 Seconds")
            TimeSpanBox.Items.Add("45 Seconds")
            TimeSpanBox.Items.Add("1 Minute 15 Seconds")
            TimeSpanBox.Items.Add("2 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("3 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("4 Minutes 15 Seconds")

        ElseIf ChipType = WDT_CHIPSET_TYPE_SCH311X Then
            TimeSpanBox.Items.Add("15 Seconds")
            TimeSpanBox.Items.Add("45 Seconds")
            TimeSpanBox.Items.Add("1 Minute 15 Seconds")
            TimeSpanBox.Items.Add("2 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("3 Minutes 15 Seconds")
            TimeSpanBox.Items.Add("4 Minutes 15 Seconds")
        End If

        IniStatus = True
        ' The device's current TimeOut is used directly as the list index, so the box opens
        ' showing the setting already stored in the chip.
        TimeSpanBox.SelectedIndex = m_Watchdog.TimeOut
        ' The button text names what a click will do, so it shows the opposite of the device's
        ' current state.
        If m_Watchdog.Enable Then
            EnableBtn.Text = "Disable"

        Else
            EnableBtn.Text = "Enable"
        End If
    End Sub

    Private Sub RebootBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RebootBtn.Click
        Dim rtn As Boolean
        rtn = m_Watchdog.WDT_Reboot()
        If Not (rtn) Then
            MessageBox.Show("Reboot Watchdog Error!")
        End If
    End Sub

    Private Sub StrobeBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StrobeBtn.Click
        Dim rtn As Boolean
        rtn = m_Watchdog.WDT_Strobe()
        If Not (rtn) Then
            MessageBox.Show("Strobe Watchdog Error!")
        End If
    End Sub

    Private Sub EnableBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableBtn.Click
        ' Uses the device's own Enable state rather than the button text, writes the opposite
        ' value, and then relabels the button to match.
        If m_Watchdog.Enable Then
            m_Watchdog.Enable = False
            EnableBtn.Text = "Enable"

        Else
            m_Watchdog.Enable = True
            EnableBtn.Text = "Disable"
        End If
    End Sub

    Private Sub TimeSpanBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeSpanBox.SelectedIndexChanged
        ' The flag is cleared the first time it is used, so every later selection change reaches
        ' the device.
        If IniStatus Then
            IniStatus = False
            Exit Sub
        End If

        ' Sends the zero-based position of the chosen label as the new timeout.
        m_Watchdog.TimeOut = TimeSpanBox.SelectedIndex
    End Sub

    ''' <summary>
    ''' Releases the device opened in Load.
    ''' </summary>
    Private Sub WDTForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        m_Watchdog.CloseDevice()
    End Sub
End Class
