''' <summary>
''' Tests frmMain through its controls and, by reflection, its private fields. A bash script named
''' device, next to the test binaries, plays the board: it creates com1 in the current folder, where
''' the serial port opens its name, and serves the lines written to readings.txt. Each test opens
''' the port by picking an item in cmbCom and clicking btnStart, then polls with WaitFor. WaitFor
''' keeps pumping window messages, so the form's event handlers run while the test thread waits.
''' </summary>
Public Class FrmMainTests

    Private Shared Function Field(ByVal form As frmMain, ByVal name As String) As Object
        ' GetField gives Nothing for a misspelt name, so a wrong name ends in a
        ' NullReferenceException rather than a clear failure.
        Return GetType(frmMain).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)
    End Function

    ' Starts the board stand-in on com1 in the current folder, with the given readings.
    Private Shared Function StartDevice(ByVal ParamArray readings As String()) As Process
        System.IO.File.WriteAllLines("readings.txt", readings)
        Dim device = Process.Start("bash", System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "device") & " readings.txt")
        ' The test stops here if com1 has not appeared within WaitFor's timeout, so the form never
        ' tries to open a port the device has not yet made.
        Assert.True(WaitFor(Function() System.IO.File.Exists("com1")))
        Return device
    End Function

    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        ' Polls every 10 ms for up to 10 seconds.
        Dim until As Date = Now.AddSeconds(10)
        While Not condition() AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        ' The condition is checked once more, so a condition that turns true just as time runs out
        ' still counts as met.
        Return condition()
    End Function

    Private Shared Function Connect(ByVal form As frmMain, Optional ByVal port As String = "com1") As Button
        form.Show()
        ' The item is chosen by its text, which matches because the combo box holds strings such
        ' as "com1".
        CType(form.Controls("cmbCom"), ComboBox).SelectedItem = port
        Dim start = CType(form.Controls("btnStart"), Button)
        start.PerformClick()
        Return start
    End Function

    <Fact>
    Public Sub LoadsPortsCom1ToCom12()
        Using form As New frmMain
            form.Show()
            Dim ports = CType(form.Controls("cmbCom"), ComboBox).Items
            Assert.Equal(12, ports.Count)
            Assert.Equal("com1", ports(0))
            Assert.Equal("com12", ports(11))
        End Using
    End Sub

    <Fact>
    Public Sub StartOpensPortSendsStartSignalAndDisablesStart()
        Dim device = StartDevice("2048,2048,2048")
        Using form As New frmMain
            Assert.False(Connect(form).Enabled)
            ' The board sends its readings only after it has received "*".
            Assert.True(WaitFor(Function() form.Controls("lblRcv").Text = "2048,2048,2048"))
        End Using
        Assert.True(device.WaitForExit(5000))
    End Sub

    <Fact>
    Public Sub ReadingsMoveTheCharacterTowardTheTiltInsideTheStatusPanel()
        ' The first line is cut short, as when the port opens mid-reading.
        Dim device = StartDevice({"48,2048"}.Concat(Enumerable.Repeat("4000,100,2048", 9)).Concat({"3900,200,2048"}).ToArray())
        Using form As New frmMain
            Connect(form)
            ' This last line differs from the nine before it, so seeing it in lblRcv shows that
            ' every reading has been handled.
            Assert.True(WaitFor(Function() form.Controls("lblRcv").Text = "3900,200,2048"))
            Dim status = form.Controls("picStatus")
            ' Right in x and, Y being inverted, down in y, up to the edges less half the 16x15 character.
            Assert.InRange(CInt(Field(form, "ux")), status.Width \ 2 + 1, status.Width - 8 - 2)
            Assert.InRange(CInt(Field(form, "uy")), status.Height \ 2 + 1, status.Height - 7 - 2)
        End Using
        Assert.True(device.WaitForExit(5000))
    End Sub

    <Fact>
    Public Sub StartWithNoPortChosenDoesNothing()
        Using form As New frmMain
            form.Show()
            Dim start = CType(form.Controls("btnStart"), Button)
            start.PerformClick()
            Assert.True(start.Enabled)
            Assert.False(Field(form, "_SerialPort").IsOpen)
        End Using
    End Sub

    <Fact>
    Public Sub StartOnAPortThatCannotBeOpenedShowsAnErrorAndStaysReady()
        Dim shown As New List(Of String)
        ' The timer ticks on the UI thread, and the error box's modal loop keeps dispatching those
        ' ticks while Connect waits inside the click.
        Using form As New frmMain, closer As New Timer With {.Interval = 100}
            ' Closes the error box, which waits for the user.
            AddHandler closer.Tick, Sub()
                                        ' ToList copies the open forms first, because closing a
                                        ' box removes it from OpenForms during the loop.
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
                                            shown.Add(box.Text)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            ' No device has created com12, so opening it fails and the form should show exactly
            ' one box, with the asserted title.
            Dim start = Connect(form, "com12")
            Assert.Equal({"エラー"}, shown)
            Assert.True(start.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DisposingTheWindowClosesThePort()
        Dim device = StartDevice("2048,2048,2048")
        ' No Using block here, because the test disposes the form itself and then checks the
        ' device.
        Dim form As New frmMain
        Connect(form)
        Assert.True(WaitFor(Function() form.Controls("lblRcv").Text <> ""))
        ' The device is still running while the port is open, so its exit below can only come from
        ' Dispose.
        Assert.False(device.HasExited)
        form.Dispose()
        ' The board stays connected until the port is closed.
        Assert.True(device.WaitForExit(5000))
    End Sub

End Class
