' Child mode of the test program: runs the updater's own Sub Main. A timer logs each message box to
' driver.log and answers it (VV_ANSWER: Yes, the default, or No; OK otherwise); once the window is
' shown it logs its state, may drag it by its title (VV_DRAG), set the version box (VV_VERSION),
' run SQL on the vendor DB once the update has read its version (VV_MEANWHILE), press a button
' (VV_CLICK) and then close it (VV_CLOSE).
Imports System.Reflection

Module Driver
    Private driven As Boolean

    Sub Run()
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, AddressOf Tick
        t.Start()
        modUpdate.Main()
        Log("end")
    End Sub

    Private Function Env(name As String) As String
        Return If(Environment.GetEnvironmentVariable(name), "")
    End Function

    Private Sub Log(line As String)
        File.AppendAllText(Path.Combine(Application.StartupPath, "driver.log"), line & vbLf)
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.GetType().Name = "MessageBoxForm" AndAlso f.Tag Is Nothing Then
                f.Tag = "answered"
                Log("msg " & CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                Dim answer = If(Env("VV_ANSWER") = "", "Yes", Env("VV_ANSWER"))
                Dim b = f.Controls.OfType(Of Button).First(Function(x) x.Text = answer OrElse x.Text = "OK")
                f.BeginInvoke(New MethodInvoker(AddressOf b.PerformClick))
            ElseIf TypeOf f Is frmMainUpdate AndAlso f.Visible AndAlso Not driven Then
                driven = True
                f.BeginInvoke(New MethodInvoker(Sub() Drive(DirectCast(f, frmMainUpdate))))
            End If
        Next
    End Sub

    Private Sub Drive(m As frmMainUpdate)
        Log($"form {m.txtVersion.Text} panel={m.pnlOption.Visible} close={m.btnExit.Visible}")
        If Env("VV_DRAG") <> "" Then
            Dim x = m.Left, y = m.Top
            Dim mouse = Sub(name As String, at As Integer) GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).
                Invoke(m.Label1, {New MouseEventArgs(MouseButtons.Left, 1, at, at, 0)})
            mouse("OnMouseDown", 10) : mouse("OnMouseMove", 40)
            Log($"moved {m.Left - x} {m.Top - y}")
        End If
        If Env("VV_VERSION") <> "" Then m.txtVersion.Text = Env("VV_VERSION")
        If Env("VV_MEANWHILE") <> "" Then AddHandler m.lblDown.TextChanged, Sub() If m.lblDown.Text = "병원서버 파일체크" Then MySqlHelper.ExecuteNonQuery(VendDb, Env("VV_MEANWHILE"))
        If Env("VV_CLICK") <> "" Then
            CType(m.GetType().GetProperty(Env("VV_CLICK"), BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m), Button).PerformClick()
        End If
        If Env("VV_CLOSE") <> "" AndAlso Not m.IsDisposed Then m.btnExit.PerformClick()
    End Sub
End Module
