''' <summary>
''' Opens one of the plug-in's two forms as a dialog, as any caller can: ValnoLin.Tests.exe WinForm
''' (or AboutBox1), under a display (xvfb-run). With --answer, each window that opens is printed
''' with its controls and answered (message boxes closed, the form's OK clicked), so a test can
''' follow the dialog to its end.
''' </summary>
Public Module FormProbe

    Public Sub Main(ByVal args As String())
        Host.NewDocument()
        AddHandler Windows.Forms.Application.ThreadException, Sub(sender, e) Console.WriteLine("Exception: " & e.Exception.Message)
        If args.Contains("--answer") Then
            Dim timer As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler timer.Tick, AddressOf Answer
            timer.Start()
        End If
        Try
            Dim form As Windows.Forms.Form = CType(Activator.CreateInstance(GetType(ValnoLin.Apps).Assembly.GetType("ValnoLin." & args(0)), True), Windows.Forms.Form)
            form.ShowDialog()
        Catch ex As Exception
            Dim inner As Exception = If(ex.InnerException, ex)
            Console.WriteLine("Exception: " & inner.GetType().Name & ": " & inner.Message)
        End Try
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each form As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList()
            Dim controls As IEnumerable(Of Windows.Forms.Control) = form.Controls.Cast(Of Windows.Forms.Control)()
            Console.WriteLine("Open: " & form.GetType().Name & " [" & form.Text & "] " & String.Join(" | ", controls.Select(Function(c) c.GetType().Name & ": " & c.Text)))
            Dim ok As Windows.Forms.Button = controls.OfType(Of Windows.Forms.Button)().FirstOrDefault(Function(b) b.Text = "OK")
            If TypeOf form Is ValnoLin.WinForm AndAlso ok IsNot Nothing Then ok.PerformClick() Else form.Close()
        Next
    End Sub

End Module
