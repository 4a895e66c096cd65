''' <summary>
''' Reads lines of three comma-separated readings from a serial port and uses them to roll a sprite
''' around picStatus. The DataReceived handler runs off the UI thread and only appends raw text to
''' rcvBuf under rcvLock. Timer1, on the UI thread, drains complete CR-terminated lines and parses
''' the latest one into cx, cy and cz. It then integrates these into a damped velocity (uv, uw) and
''' a position (ux, uy), bounces the sprite off the edges and redraws. btnStart opens the port and
''' enables the timer.
''' </summary>
Public Class frmMain

    Private WithEvents SerialPort As New IO.Ports.SerialPort
    Dim rcvBuf As String
    Dim rcvLock As New Object
    Dim cx, cy, cz As Integer
    Dim ux, uy, uv, uw As Integer

    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If SerialPort.IsOpen Then
            SerialPort.Close()
        End If
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        For i As Integer = 1 To 12
            cmbCom.Items.Add("com" & i)
        Next
        ' ux and uy hold the sprite's centre, not its top-left corner, and start at the middle of
        ' picStatus with zero velocity.
        ux = picStatus.Width >> 1
        uy = picStatus.Height >> 1
        uv = 0
        uw = 0

        rcvBuf = ""
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click

        If cmbCom.SelectedItem Is Nothing Then
            Exit Sub
        End If
        SerialPort.PortName = cmbCom.SelectedItem.ToString
        If SerialPort.IsOpen Then
            MessageBox.Show("すでに" & SerialPort.PortName & "は接続されています。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Try
            SerialPort.Open()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        SerialPort.Write("*")

        btnStart.Enabled = False
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim g As Graphics = picStatus.CreateGraphics
        Dim s As String = ""
        SyncLock rcvLock
            ' Consumes every complete line but keeps only the last in s, so older readings are
            ' dropped; a trailing partial line stays in rcvBuf for a later tick.
            While InStr(rcvBuf, vbCr) > 0
                s = rcvBuf.Substring(0, InStr(rcvBuf, vbCr) - 1)
                rcvBuf = rcvBuf.Substring(InStr(rcvBuf, vbCr))
            End While
        End SyncLock
        If s <> "" Then
            lblRcv.Text = s
            Dim bx As Integer = InStr(s, ",")
            Dim by As Integer = InStr(bx + 1, s, ",")
            ' Expects "x,y,z" with two commas, else keeps the last tilt; each value is centred on
            ' 2048 and scaled by 1/16, with Y and Z inverted, e.g. 2208 gives cx = 10.
            If by > 0 Then
                cx = (Val(s.Substring(0, bx - 1)) - 2048) / 16
                cy = (Val(s.Substring(bx, by - bx)) - 2048) / -16
                cz = (Val(s.Substring(by, s.Length - by)) - 2048) / -16
            End If
        End If

        ' Velocity adds the tilt, then decays by 15/16 each tick and is rounded to Integer, e.g.
        ' uv = 0 and cx = 10 gives 150/16 = 9.375, stored as 9.
        uv = (uv + cx) * 15 / 16
        uw = (uw + cy) * 15 / 16

        ' Position moves by 1/32 of velocity after rounding, so uv = 9 adds 0.28, which rounds to
        ' 0; small velocities leave the sprite still.
        ux += uv / 32
        uy += uw / 32

        ' Clamps the centre so the whole sprite stays inside and bounces by reversing and halving
        ' velocity; the right and bottom limits keep 2 extra pixels.
        If ux < (picChara.Width >> 1) Then
            ux = picChara.Width >> 1
            uv = -uv / 2
        End If
        If ux > picStatus.Width - (picChara.Width >> 1) - 2 Then
            ux = picStatus.Width - (picChara.Width >> 1) - 2
            uv = -uv / 2
        End If

        If uy < (picChara.Height >> 1) Then
            uy = picChara.Height >> 1
            uw = -uw / 2
        End If
        If uy > picStatus.Height - (picChara.Height >> 1) - 2 Then
            uy = picStatus.Height - (picChara.Height >> 1) - 2
            uw = -uw / 2
        End If

        Dim ox As Integer = picStatus.Width >> 1
        Dim oy As Integer = picStatus.Height >> 1
        g.Clear(Me.BackColor)
        g.DrawLine(Pens.Red, ox, oy, ox + cx, oy)
        g.DrawLine(Pens.Blue, ox, oy, ox, oy + cy)
        ' The z reading is drawn as a vertical bar at the left edge rather than from the centre.
        g.DrawLine(Pens.Green, 0, oy, 0, oy + cz)
        g.DrawLine(Pens.Black, ox, oy, ox + cx, oy + cy)
        g.DrawImage(picChara.Image, ux - (picChara.Width >> 1), uy - (picChara.Height >> 1))
        g.Dispose()
    End Sub

    Private Sub SerialPort_DataReceived(ByVal sender As Object, _
        ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort.DataReceived
        Dim mes As String
        Try
            ' If reading fails, that event's data is skipped and rcvBuf is left unchanged.
            mes = SerialPort.ReadExisting()
        Catch ex As Exception
            Exit Sub
        End Try

        SyncLock rcvLock
            rcvBuf &= mes
        End SyncLock
    End Sub

End Class
