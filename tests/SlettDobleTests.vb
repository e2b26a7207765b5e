''' <summary>
''' Checks removal of duplicate and copied files. The SlettDoble helper runs slettdoble and then
''' finndoble on one Form1 over a tree, and each test checks which file of each set survives. Sizes
''' given to Lag decide which copy is larger, and text content tells apart copies of equal size.
''' </summary>
Public Class SlettDobleTests

    Sub SlettDoble(ByVal rot As String)
        Dim form As New Form1()
        Kall(form, "slettdoble", rot)
        Kall(form, "finndoble", rot)
    End Sub

    <Fact>
    Sub SlettDobleBeholderDenStørste()
        Dim rot As String = NyRot()
        Lag(Path.Combine(rot, "a", "Movie(1).avi"), 700)
        Lag(Path.Combine(rot, "a", "Movie.avi"), 650)
        ' Other - kopi.avi has no other copy, so it is expected to lose the suffix and become
        ' Other.avi rather than be deleted.
        Lag(Path.Combine(rot, "a", "Other - kopi.avi"))
        Lag(Path.Combine(rot, "b", "Movie.avi"), 300)
        SlettDoble(rot)
        ' The 700-byte Movie(1).avi is larger than the 650-byte Movie.avi, so it takes the
        ' Movie.avi name, and the 300-byte copy in b goes as the smaller one.
        Assert.Equal(700, New FileInfo(Path.Combine(rot, "a", "Movie.avi")).Length)
        Assert.False(File.Exists(Path.Combine(rot, "a", "Movie(1).avi")))
        Assert.True(File.Exists(Path.Combine(rot, "a", "Other.avi")))
        Assert.False(File.Exists(Path.Combine(rot, "b", "Movie.avi")))
    End Sub

    ''' <summary>Folders are walked after their files, so the copies are met in this order.</summary>
    <Fact>
    Sub TreKopierBeholderDenStørste()
        Dim rot As String = NyRot()
        Lag(Path.Combine(rot, "Movie.avi"), 1)
        Lag(Path.Combine(rot, "a", "Movie.avi"), 1)
        ' Only this 3-byte copy is larger than the two 1-byte ones, so it must be the single .avi
        ' left.
        Lag(Path.Combine(rot, "a", "b", "Movie.avi"), 3)
        SlettDoble(rot)
        Assert.Equal({Path.Combine(rot, "a", "b", "Movie.avi")}, Directory.GetFiles(rot, "*.avi", SearchOption.AllDirectories))
    End Sub

    <Fact>
    Sub LikeStørrelserOgSample()
        Dim rot As String = NyRot()
        File.WriteAllText(Path.Combine(rot, "Movie.avi"), "base")
        File.WriteAllText(Path.Combine(rot, "Movie(2).avi"), "kopi")
        Lag(Path.Combine(rot, "X.avi"), 5)
        Lag(Path.Combine(rot, "sub", "X.avi"), 5)
        Lag(Path.Combine(rot, "My sample.avi"), 5)
        Lag(Path.Combine(rot, "sub", "My sample.avi"), 9)
        SlettDoble(rot)
        ' The copy wins on equal sizes within a folder; across folders the file found later goes.
        Assert.Equal("kopi", File.ReadAllText(Path.Combine(rot, "Movie.avi")))
        Assert.True(File.Exists(Path.Combine(rot, "X.avi")))
        Assert.False(File.Exists(Path.Combine(rot, "sub", "X.avi")))
        ' Files with sample in the name are left alone, even when the same name appears in two
        ' folders.
        Assert.True(File.Exists(Path.Combine(rot, "My sample.avi")))
        Assert.True(File.Exists(Path.Combine(rot, "sub", "My sample.avi")))
    End Sub

End Class
