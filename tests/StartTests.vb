''' <summary>
''' Checks what Form1 does when first shown: it asks for a folder through FolderBrowserDialog1,
''' which the timer from Svar answers.
''' </summary>
Public Class StartTests

    <Fact>
    Sub StartViserValgtMappe()
        Dim rot As String = NyRot()
        Lag(Path.Combine(rot, "VirtualDub.exe"))
        Dim mappe As String = Environment.CurrentDirectory
        ' virtualdubpath is expected to be found in the working directory, so that is set to the
        ' folder holding VirtualDub.exe. It is restored before any assert can fail.
        Environment.CurrentDirectory = rot
        Dim form As New Form1()
        form.FolderBrowserDialog1.SelectedPath = rot
        Dim t As Timer = Svar("OK")
        form.Show()
        t.Stop()
        Environment.CurrentDirectory = mappe
        Assert.Equal(Path.Combine(rot, "VirtualDub.exe"), Felt("virtualdubpath").GetValue(form))
        Assert.Equal(rot, form.Label2.Text)
        Assert.True(form.Visible)
        form.Close()
    End Sub

    <Fact>
    Sub AvbrytLukker()
        Dim form As New Form1()
        Dim t As Timer = Svar("Cancel")
        form.Show()
        t.Stop()
        ' Cancel in the first dialog is expected to close and dispose the form.
        Assert.True(form.IsDisposed)
    End Sub

End Class
