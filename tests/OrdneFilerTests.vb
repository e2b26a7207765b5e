''' <summary>
''' Checks that flyttfiler moves files from a source tree into first-letter folders under a target,
''' which is passed with a trailing separator.
''' </summary>
Public Class OrdneFilerTests

    <Fact>
    Sub OrdneFilerFlytterTilBokstavmapper()
        Dim rot As String = NyRot()
        Dim mål As String = NyRot()
        Lag(Path.Combine(rot, "a", "Other.avi"))
        Lag(Path.Combine(rot, "2012.avi"))
        Lag(Path.Combine(rot, "sample.avi"))
        Lag(Path.Combine(rot, "$Tmp.avi"))
        Kall(New Form1(), "flyttfiler", rot, mål & Path.DirectorySeparatorChar)
        Assert.True(File.Exists(Path.Combine(mål, "O", "Other.avi")))
        ' A name starting with a digit goes to 0-9, while the sample and $Tmp files are expected
        ' to stay in the source.
        Assert.True(File.Exists(Path.Combine(mål, "0-9", "2012.avi")))
        Assert.True(File.Exists(Path.Combine(rot, "sample.avi")))
        Assert.True(File.Exists(Path.Combine(rot, "$Tmp.avi")))
    End Sub

End Class
