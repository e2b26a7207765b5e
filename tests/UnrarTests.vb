''' <summary>
''' Builds small RAR archives byte by byte and checks that unrar_all extracts them through the
''' WinRAR stub set by BrukStub. LagRar writes the file header body into a memory stream first, so
''' Hode can put a checksum in front of each header. Crc gives both that checksum and the checksum
''' of the file data.
''' </summary>
Public Class UnrarTests

    ''' <summary>Sets WinRAR to stubs/winrar.exe as Button1 leaves it, and puts stubs/ on PATH, where Mono looks.</summary>
    Shared Sub BrukStub(ByVal form As Form1)
        Dim stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs"))
        Environment.SetEnvironmentVariable("PATH", stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Felt("winrarfolder").SetValue(form, stubs)
        Felt("winrarfile").SetValue(form, "winrar.exe")
    End Sub

    ''' <summary>Writes a stored RAR 4 archive holding one file; no package here writes RAR.</summary>
    Shared Sub LagRar(ByVal arkiv As String, ByVal navn As String, ByVal størrelse As Integer)
        Directory.CreateDirectory(Path.GetDirectoryName(arkiv))
        Dim data(størrelse - 1) As Byte
        Dim navnet() As Byte = Text.Encoding.ASCII.GetBytes(navn)
        Dim fil As New MemoryStream()
        Using b As New BinaryWriter(fil)
            ' The size field is 32 plus the name length. The body written here holds 30 bytes
            ' besides the name, since &H21 and &H20 are Integer literals and write 4 bytes each.
            ' Hode then adds 2 checksum bytes.
            b.Write(CByte(&H74)) : b.Write(CUShort(&H8000)) : b.Write(CUShort(32 + navnet.Length))
            ' størrelse fills both size fields, and Crc(data) is the checksum of the zero bytes
            ' that ut.Write(data) later stores unchanged.
            b.Write(størrelse) : b.Write(størrelse) : b.Write(CByte(0)) : b.Write(Crc(data))
            b.Write(&H21) : b.Write(CByte(20)) : b.Write(CByte(&H30)) : b.Write(CUShort(navnet.Length))
            b.Write(&H20) : b.Write(navnet)
        End Using
        Using ut As New BinaryWriter(File.Create(arkiv))
            ut.Write(New Byte() {&H52, &H61, &H72, &H21, &H1A, &H7, 0})
            Hode(ut, New Byte() {&H73, 0, 0, 13, 0, 0, 0, 0, 0, 0, 0})
            Hode(ut, fil.ToArray())
            ut.Write(data)
            Hode(ut, New Byte() {&H7B, 0, &H40, 7, 0})
        End Using
    End Sub

    Shared Sub Hode(ByVal ut As BinaryWriter, ByVal kropp() As Byte)
        ' Only the low 16 bits of the CRC go in front of each header, and they cover the body
        ' alone.
        ut.Write(CUShort(Crc(kropp) And &HFFFF))
        ut.Write(kropp)
    End Sub

    Shared Function Crc(ByVal data() As Byte) As UInteger
        ' The 256-entry table is rebuilt on every call. Each entry is its index run through eight
        ' shift-and-xor steps with the reflected CRC-32 polynomial.
        Dim tabell(255) As UInteger
        For i As UInteger = 0 To 255
            Dim c As UInteger = i
            For k As Integer = 1 To 8
                c = If((c And 1UI) <> 0, &HEDB88320UI Xor (c >> 1), c >> 1)
            Next
            tabell(i) = c
        Next
        ' The sum starts at all ones and is inverted at the end, which gives the usual CRC-32
        ' value.
        Dim sum As UInteger = &HFFFFFFFFUI
        For Each b As Byte In data
            sum = tabell((sum Xor b) And &HFFUI) Xor (sum >> 8)
        Next
        Return Not sum
    End Function

    <Fact>
    Sub UnrarPakkerUtOgGirMappensNavn()
        Dim rot As String = NyRot()
        Dim stor As String = Path.Combine(rot, "Big.Movie.2001.DVDRip.XviD-GRP")
        LagRar(Path.Combine(stor, "grp-bm.rar"), "grp-bm.avi", 10000000)
        LagRar(Path.Combine(rot, "Small", "sm.rar"), "sm.avi", 1000)
        Dim form As New Form1()
        BrukStub(form)
        Kall(form, "unrar_all", rot)
        Assert.True(File.Exists(Path.Combine(stor, "Big.Movie.2001.DVDRip.XviD-GRP.avi")))
        ' The 10,000,000-byte archive is extracted and named after its folder, while nothing is
        ' expected from the 1000-byte one.
        Assert.Empty(Directory.GetFiles(Path.Combine(rot, "Small"), "*.avi"))
        Directory.Delete(rot, True)
    End Sub

End Class
