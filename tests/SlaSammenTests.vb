''' <summary>
''' Checks the join steps that run without VirtualDub by calling listdelvise, nypath and sendkeyfix
''' in turn on one Form1.
''' </summary>
Public Class SlåSammenTests

    ''' <summary>The half of Slå Sammen that runs without VirtualDub: pairing, output name, key escaping.</summary>
    <Fact>
    Sub SlåSammenFinnerParOgUtnavn()
        Dim rot As String = NyRot()
        Dim del1 As String = Path.Combine(rot, "Movie Part - 1.avi")
        Lag(del1)
        Lag(Path.Combine(rot, "Movie Part - 2.avi"))
        Lag(Path.Combine(rot, "Other.avi"))
        Dim form As New Form1()
        Kall(form, "listdelvise", rot)
        ' Only Part - 1 goes to ListBox1, and its partner Part - 2 goes to ListBox2. Other.avi has
        ' no part number and appears in neither.
        Assert.Equal({del1}, form.ListBox1.Items.Cast(Of String)())
        Assert.Equal({Path.Combine(rot, "Movie Part - 2.avi")}, form.ListBox2.Items.Cast(Of String)())
        Assert.Equal(Path.Combine(rot, "Movie.avi"), Kall(form, "nypath", del1))
        ' Once Movie.avi exists, nypath must choose Movie(1).avi, so the first nypath result
        ' relied on the name being free.
        Lag(Path.Combine(rot, "Movie.avi"))
        Assert.Equal(Path.Combine(rot, "Movie(1).avi"), Kall(form, "nypath", del1))
        ' Braces around the parentheses keep SendKeys from reading them as grouping.
        Assert.Equal("Movie {(}1{)}.avi", Kall(form, "sendkeyfix", "Movie (1).avi"))
    End Sub

End Class
