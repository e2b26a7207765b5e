Public Class KjørAlleTests

    ''' <summary>Button6 as a user clicks it, answering OK in each dialog; with no parts to join, VirtualDub is not started.</summary>
    <Fact>
    Sub KjørAlleRyddigerOgSorterer()
        Dim rot As String = NyRot()
        Dim mål As String = NyRot()
        UnrarTests.LagRar(Path.Combine(rot, "Big.Movie.2001.DVDRip.XviD-GRP", "grp-bm.rar"), "grp-bm.avi", 10000000)
        Lag(Path.Combine(rot, "a", "The.Matrix.1999.DVDRip.XviD-KLAXXON.avi"), 700)
        Lag(Path.Combine(rot, "b", "The Matrix.avi"), 300)
        Dim form As New Form1()
        UnrarTests.BrukStub(form)
        Felt("virtualdubpath").SetValue(form, "VirtualDub.exe")
        form.Label2.Text = rot
        form.FolderBrowserDialog1.SelectedPath = mål
        Dim t As Timer = Svar("OK")
        Kall(form, "Button6_Click", form.Button6, EventArgs.Empty)
        t.Stop()
        Assert.Equal(10000000, New FileInfo(Path.Combine(mål, "B", "Big Movie.avi")).Length)
        Assert.Equal(700, New FileInfo(Path.Combine(mål, "T", "The Matrix.avi")).Length)
        Assert.Empty(Directory.GetFiles(rot, "*.avi", SearchOption.AllDirectories))
        Directory.Delete(rot, True)
        Directory.Delete(mål, True)
    End Sub

    ''' <summary>Cancel in the sort-folder dialog ends the full run, so a later join is not taken for one.</summary>
    <Fact>
    Sub AvbruttSorteringsmappeErIkkeFullKjøring()
        Dim form As New Form1()
        UnrarTests.BrukStub(form)
        Felt("virtualdubpath").SetValue(form, "VirtualDub.exe")
        Dim t As Timer = Svar("OK", "Cancel")
        Kall(form, "Button6_Click", form.Button6, EventArgs.Empty)
        t.Stop()
        Assert.False(Felt("runall").GetValue(form))
    End Sub

End Class
