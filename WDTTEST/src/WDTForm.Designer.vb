Partial Public Class WDTForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Win Form Designer
    'It can be modified using the Win Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RebootBtn As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents StrobeBtn As System.Windows.Forms.Button
    Friend WithEvents EnableBtn As System.Windows.Forms.Button
    Friend WithEvents TimeSpanBox As System.Windows.Forms.ComboBox
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.RebootBtn = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.TimeSpanBox = New System.Windows.Forms.ComboBox
        Me.StrobeBtn = New System.Windows.Forms.Button
        Me.EnableBtn = New System.Windows.Forms.Button
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Size = New System.Drawing.Size(128, 20)
        Me.Label1.Text = "WatchDog Time Span:"
        '
        'RebootBtn
        '
        Me.RebootBtn.Location = New System.Drawing.Point(16, 120)
        Me.RebootBtn.Size = New System.Drawing.Size(72, 24)
        Me.RebootBtn.Text = "Test"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 40)
        Me.Label2.Size = New System.Drawing.Size(320, 80)
        Me.Label2.Text = "When the watchdog is enabled, if user clicks the ""Test"" button, NO periodically r" & _
            "esetting signal will be sent to the watchdog hardware, unless user clicks ""Strob" & _
            "e"" button. Without ""Strobe"",  the watchdog will reset device when timeout."
        '
        'TimeSpanBox
        '
        Me.TimeSpanBox.Location = New System.Drawing.Point(144, 8)
        Me.TimeSpanBox.Size = New System.Drawing.Size(168, 22)
        '
        'StrobeBtn
        '
        Me.StrobeBtn.Location = New System.Drawing.Point(128, 120)
        Me.StrobeBtn.Size = New System.Drawing.Size(72, 24)
        Me.StrobeBtn.Text = "Strobe"
        '
        'EnableBtn
        '
        Me.EnableBtn.Location = New System.Drawing.Point(248, 120)
        Me.EnableBtn.Size = New System.Drawing.Size(72, 24)
        Me.EnableBtn.Text = "Enable"
        '
        'WDTForm
        '
        Me.ClientSize = New System.Drawing.Size(338, 151)
        Me.Controls.Add(Me.EnableBtn)
        Me.Controls.Add(Me.StrobeBtn)
        Me.Controls.Add(Me.TimeSpanBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.RebootBtn)
        Me.Controls.Add(Me.Label1)
        Me.Location = New System.Drawing.Point(50, 50)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "WatchDog Test"

    End Sub

End Class
