''' <summary>
''' Checks what rename does to the names of files under a folder by calling the private rename
''' method through Kall on a new Form1, then looking at which files exist. Each test builds its own
''' tree under a new temporary folder, so the tests share no state. Each Theory case puts one file
''' alone in a folder named x, so only the file's own name drives the result.
''' </summary>
Public Class KorrektNavnTests

    <Fact>
    Sub KorrektNavnRenserNavnene()
        Dim rot As String = NyRot()
        Lag(Path.Combine(rot, "The.Matrix.1999.DVDRip.XviD-KLAXXON.avi"))
        Lag(Path.Combine(rot, "rocky.iii.1982.dvdrip.avi"))
        Lag(Path.Combine(rot, "Some.Movie.2004", "CD1", "x.avi"))
        Kall(New Form1(), "rename", rot)
        Assert.True(File.Exists(Path.Combine(rot, "The Matrix.avi")))
        Assert.True(File.Exists(Path.Combine(rot, "Rocky III.avi")))
        ' A file inside a CD1 folder is expected to take its name from the folder above:
        ' Some.Movie.2004 becomes Some Movie, and CD1 adds Part - 1.
        Assert.True(File.Exists(Path.Combine(rot, "Some.Movie.2004", "CD1", "Some Movie Part - 1.avi")))
    End Sub

    ''' <summary>Each case is alone in a folder named "x", short enough that wrongnamefix leaves it.</summary>
    <Theory>
    <InlineData("[GRP].Alien.1979.avi", "Alien.avi")>
    <InlineData("Alien (Directors Cut).avi", "Alien.avi")>
    <InlineData("Movie.LIMITED.DVDRip.avi", "Movie.avi")>
    <InlineData("DVD.avi", "DVD.avi")>
    <InlineData("1984.avi", "1984.avi")>
    <InlineData("the_big_sleep.avi", "The Big Sleep.avi")>
    <InlineData("the matrix-reloaded.avi", "The Matrix - Reloaded.avi")>
    <InlineData("Lost.S01E05.Pilot.HDTV.avi", "Lost S01e05.avi")>
    <InlineData("(Movie.avi", "Movie.avi")>
    <InlineData("Movie).avi", "Movie.avi")>
    <InlineData("-(movie.avi", "Movie.avi")>
    <InlineData("Movie.2004.cd01.avi", "Movie Part - 1.avi")>
    <InlineData("Movie.2004.disc_2.avi", "Movie Part - 2.avi")>
    <InlineData("Movie CD1.avi", "Movie Cd1.avi")>
    Sub Regler(ByVal navn As String, ByVal ventet As String)
        Dim rot As String = Path.Combine(NyRot(), "x")
        Lag(Path.Combine(rot, navn))
        Kall(New Form1(), "rename", rot)
        ' The whole list of names is compared, not one file's existence, so the test also shows
        ' the file was renamed and not copied: exactly one file must remain.
        Assert.Equal({ventet}, Directory.GetFiles(rot).Select(Function(f) Path.GetFileName(f)))
    End Sub

    <Fact>
    Sub OpptattNavnFårNummer()
        Dim rot As String = Path.Combine(NyRot(), "x")
        Lag(Path.Combine(rot, "Movie.avi"))
        Lag(Path.Combine(rot, "Movie.XviD.avi"))
        Kall(New Form1(), "rename", rot)
        ' Movie.XviD.avi cleans to Movie.avi, which is already taken, so (1) is expected before
        ' the extension.
        Assert.True(File.Exists(Path.Combine(rot, "Movie(1).avi")))
    End Sub

    <Fact>
    Sub KortNavnFårMappensNavn()
        Dim rot As String = NyRot()
        Lag(Path.Combine(rot, "Big.Movie.2001.DVDRip", "bm.avi"))
        Kall(New Form1(), "rename", rot)
        ' bm.avi is too short to stand as a title, so the cleaned folder name, Big Movie, is
        ' expected instead.
        Assert.True(File.Exists(Path.Combine(rot, "Big.Movie.2001.DVDRip", "Big Movie.avi")))
    End Sub

    <Fact>
    Sub UtenAutoRenameSpørNei()
        Dim rot As String = Path.Combine(NyRot(), "x")
        Lag(Path.Combine(rot, "Movie.XviD.avi"))
        Dim form As New Form1()
        ' With CheckBox1 cleared, rename asks before renaming; the timer answers No, and the file
        ' must keep its old name.
        form.CheckBox1.Checked = False
        Dim t As Timer = Svar("No")
        Kall(form, "rename", rot)
        t.Stop()
        Assert.True(File.Exists(Path.Combine(rot, "Movie.XviD.avi")))
    End Sub

End Class
