''' <summary>
''' Tidies a folder tree of .avi films chosen at start-up and held in Label2. It extracts .avi
''' entries from .rar archives, rewrites file names into a title form, removes duplicate copies,
''' sorts the films into per-letter folders, and passes pairs of part files through an external
''' program driven by keystrokes. Each button runs one stage as a recursive walk over Label2's path,
''' and Button6 chains all of them. ListBox1 and ListBox2 are shared work lists: several stages use
''' ListBox1 as scratch space, and the pairing stage leaves parallel entries in both, which
''' Timer1_Tick reads by listindex, so they are cleared before each stage that fills them. The
''' keystroke stage is a state machine in Timer1_Tick that keeps its step in timermode and uses
''' runall to go on with the remaining stages after the last pair; paths are taken apart by
''' reversing strings so that InStr finds the last separator and the last dot.
''' </summary>
Public Class Form1

    Delegate Function CallBack(ByVal hwnd As Int32, ByVal lParam As Int32) As String

    ''' <summary>
    ''' EnumWindows calls the callback once for each top-level window, passing the lParam given here
    ''' unchanged, and goes on as long as the callback returns nonzero.
    ''' </summary>
    Public Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As Form1.CallBack, ByVal lParam As Int32) As Int32
    Public Declare Function GetForegroundWindow Lib "user32" () As Int32
    Public Declare Function GetParent Lib "user32" (ByVal hwnd As Int32) As Int32
    Public Declare Function GetWindow Lib "user32" (ByVal hwnd As Int32, ByVal wCmd As Int32) As Int32
    ''' <summary>
    ''' The ANSI variant, used with GWL_EXSTYLE to read a window's extended style bits.
    ''' </summary>
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Int32, ByVal nIndex As Int32) As Int32
    ''' <summary>
    ''' Copies at most cch characters of the window title into the string passed in, which must
    ''' already have that much room, and returns the number of characters copied, 0 when there is no
    ''' title.
    ''' </summary>
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Int32, ByVal lpString As String, ByVal cch As Int32) As Int32
    Public Declare Function IsIconic Lib "user32" (ByVal hwnd As Int32) As Int32
    Public Declare Function IsWindowVisible Lib "user32" (ByVal hwnd As Int32) As Int32

    Public Const SW_SHOW = 5
    Public Const SW_RESTORE = 9

    Public Const GW_OWNER = 4

    ''' <summary>
    ''' Negative indexes for GetWindowLong; the callback reads only GWL_EXSTYLE, and its
    ''' WS_EX_TOOLWINDOW and WS_EX_APPWINDOW bits decide whether a window counts as a taskbar
    ''' window.
    ''' </summary>
    Public Const GWL_HWNDPARENT = (-8)
    Public Const GWL_EXSTYLE = (-20)
    Public Const WS_EX_TOOLWINDOW = &H80
    Public Const WS_EX_APPWINDOW = &H40000

    ''' <summary>
    ''' Runs once for each top-level window during dubtest's EnumWindows call. It sets indub through
    ''' Form1's default instance when a visible taskbar window's title begins with the fixed program
    ''' name and also contains the progress marker text checked below. The callback only ever sets
    ''' the flag, so one matching window anywhere in the enumeration is enough, and dubtest clears
    ''' it after reading it.
    ''' </summary>
    Public Shared Function fEnumWindowsCallBack(ByVal hwnd As Int32, ByVal lParam As Int32) As String
        ' The form's own window is skipped first, then invisible windows and windows with a
        ' parent, so only visible top-level windows reach the style test.
        If hwnd <> Form1.Handle Then
            If IsWindowVisible(hwnd) Then
                If GetParent(hwnd) = 0 Then
                    ' An unowned window appears in the taskbar unless it has WS_EX_TOOLWINDOW, and
                    ' an owned one only with WS_EX_APPWINDOW; the condition below keeps exactly
                    ' these two cases.
                    Dim bTaskbarWindow As Boolean = GetWindow(hwnd, GW_OWNER) = 0
                    Dim lWindowExStyle As Int32 = GetWindowLong(hwnd, GWL_EXSTYLE)
                    If (((lWindowExStyle And WS_EX_TOOLWINDOW) = 0) And bTaskbarWindow) Or _
                       ((lWindowExStyle And WS_EX_APPWINDOW) And Not bTaskbarWindow) Then
                        ' The buffer is 256 spaces so GetWindowText has room to write into. A zero
                        ' Status, meaning no title, skips the test, and Trim drops the unused
                        ' padding.
                        Dim Status As Integer, sTitle As String = Space(256)
                        Status = GetWindowText(hwnd, sTitle, Len(sTitle))
                        If Status Then
                            sTitle = Trim(sTitle)
                            Dim tekst As String
                            ' Only as many leading characters as the program name has are
                            ' compared, so a title that continues after the name still matches,
                            ' and the marker may stand anywhere in the rest.
                            tekst = Mid(sTitle, 1, Len("VirtualDub"))
                            If tekst = "VirtualDub" Then
                                If InStr(sTitle, "(dub in progress)") > 0 Then
                                    Form1.indub = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' A nonzero result tells EnumWindows to continue, and there is no early exit, so each
        ' top-level window is checked.
        fEnumWindowsCallBack = True
    End Function

    ''' <summary>
    ''' Builds the reverse by appending characters from the last to the first, e.g. 'ab.c' gives
    ''' 'c.ba'. Every path split in this form relies on it: the first separator or dot in the
    ''' reversed text is the last one in the original. An empty input never enters the loop, so the
    ''' result is Nothing, which Len and comparison with "" treat as an empty string.
    ''' </summary>
    Public Function ReverseString(ByVal InputString As String) As String
        Dim i As Long
        For i = Len(InputString) To 1 Step -1
            Dim tegn As String
            tegn = Mid(InputString, i, 1)
            ReverseString = ReverseString & tegn
        Next
    End Function

    ''' <summary>
    ''' Recognises a season-episode token: 's' at position 1 and 'e' at position 4 in either case,
    ''' with the two characters after each convertible to Integer. 'S01E05' and 's02e1' pass.
    ''' 'Sometimes' has 'e' fourth, but 'om' fails the conversion and the Catch leads to False. The
    ''' converted values are not used; the conversions only serve as the number test.
    ''' </summary>
    Private Function sesong(ByVal text As String) As Boolean
        If LCase(Mid(text, 1, 1)) = "s" And LCase(Mid(text, 4, 1)) = "e" Then
            Try
                Dim s As Integer
                s = Mid(text, 2, 2)
                Dim e As Integer
                e = Mid(text, 5, 2)
                Return True
            Catch ex As Exception
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns an empty string for a word that starts with an opening or closing bracket, and
    ''' otherwise the word reversed. rename only compares the result with "", so the reversal does
    ''' not reach the new name.
    ''' </summary>
    Private Function swesub(ByVal text As String) As String
        Try
            If Mid(text, 1, 1) = "(" Or Mid(text, 1, 1) = "[" Or Mid(text, 1, 1) = "{" Or Mid(text, 1, 1) = ")" Or Mid(text, 1, 1) = "]" Or Mid(text, 1, 1) = "}" Then
                Return ""
            End If
        Catch ex As Exception
        End Try
        Return ReverseString(text)
    End Function

    ''' <summary>
    ''' Renames the whole tree under Label2's path; the lists are cleared first because wrongnamefix
    ''' and unrarnamefix use ListBox1 as scratch space.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        rename(Label2.Text)
        MsgBox("Ferdig", MsgBoxStyle.Information, "Film Ohoy")
    End Sub

    ''' <summary>
    ''' Handles one folder. wrongnamefix may first rename .avi files after their folder, then each
    ''' subfolder is processed recursively, and only then are this folder's own files cleaned, so
    ''' the cleanup works on the folder-derived names. Each name goes through a fixed pipeline:
    ''' leading groups are stripped, the name is cut before the last plausible year and before known
    ''' tags, dots and underscores become spaces, words get their case, and a part number lost on
    ''' the way is added back as 'Part - N'. Failures on one file are swallowed by the inner Catch,
    ''' and the loop goes on.
    ''' </summary>
    Private Sub rename(ByVal path As String)
        wrongnamefix(path)

        'Variabler
        Try
            ' Subfolders come before the files here; an exception while listing them is swallowed,
            ' and the files are still handled.
            For Each mappe In System.IO.Directory.GetDirectories(path) ' Gå gjennom undermappene til path. OBS ingen filter siden vi trenger å gå inn i alle undermappene
                If mappe <> Nothing Then
                    rename(mappe) ' Gå inn i mappen
                End If
            Next
        Catch ex As Exception

        End Try

        Try
            For Each fil In System.IO.Directory.GetFiles(path) ' Gå gjennom alle filene i denne mappen som hittil ikke har blitt behandlet
                Dim gammeltfilnavn As String
                Dim gammelping As String
                Dim nyttnavn As String = ""
                Dim filnavnskilt() As String
                Try
                    Dim onedotvekk As String

                    ' The full path is split into gammeltfilnavn, the folder with its trailing
                    ' separator; onedotvekk, the bare name; and gammelping, the extension with its
                    ' dot, taken at the last dot. 'C:\M\Alien.1979.avi' gives 'C:\M\',
                    ' 'Alien.1979' and '.avi'. A name without a dot keeps an empty extension. The
                    ' same split recurs throughout the form.
                    onedotvekk = fil
                    gammeltfilnavn = fil
                    If InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) > 0 Then
                        gammeltfilnavn = ReverseString(gammeltfilnavn)
                        onedotvekk = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) - 1))
                        gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar)))
                    End If

                    gammelping = ""
                    If InStr(onedotvekk, ".") > 0 Then
                        onedotvekk = ReverseString(onedotvekk)
                        gammelping = ReverseString(Mid(onedotvekk, 1, InStr(onedotvekk, ".")))
                        onedotvekk = ReverseString(Mid(onedotvekk, InStr(onedotvekk, ".") + 1))
                    End If


                    ' A name containing 'sample' in any case is sent to the recycle bin when
                    ' CheckBox2 is ticked, and is never renamed.
                    If InStr(LCase(onedotvekk), "sample") > 0 And CheckBox2.Checked = True Then
                        FileIO.FileSystem.DeleteFile(fil, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                        Continue For
                    End If

                    ' Leading groups such as "[GRP]" or "(2004)" and leading dots are cut off one
                    ' after another until the name starts with something else. A bracket that is
                    ' never closed is cut off alone.
                    Do While Mid(onedotvekk, 1, 1) = "(" Or Mid(onedotvekk, 1, 1) = "[" Or Mid(onedotvekk, 1, 1) = "{" Or Mid(onedotvekk, 1, 1) = "." 'Fjerner starten av filnavnet fra start til ) ] eller }


                        ' Each pass tests the four characters in turn on the text already
                        ' shortened, so '[GRP].(2004).Alien' loses '[GRP]' and the dot in the
                        ' first pass and '(2004)' and its dot in the second, leaving 'Alien'.
                        If Mid(onedotvekk, 1, 1) = "(" Then
                            onedotvekk = Mid(onedotvekk, Math.Max(InStr(onedotvekk, ")"), 1) + 1)
                        End If

                        If Mid(onedotvekk, 1, 1) = "[" Then
                            onedotvekk = Mid(onedotvekk, Math.Max(InStr(onedotvekk, "]"), 1) + 1)
                        End If

                        If Mid(onedotvekk, 1, 1) = "{" Then
                            onedotvekk = Mid(onedotvekk, Math.Max(InStr(onedotvekk, "}"), 1) + 1)
                        End If

                        If Mid(onedotvekk, 1, 1) = "." Then
                            onedotvekk = Mid(onedotvekk, 2)
                        End If
                    Loop

                    ' cdtegn saves a part number before the year and tag cuts below can remove the
                    ' marker it came from. It is appended at the end only if the finished name no
                    ' longer shows such a marker.
                    Dim cdtegn As String
                    cdtegn = ""
                    ' Each marker is read by up to three Integer conversions: the two characters
                    ' after it, then one, then the character after next. So 'cd12' gives 12,
                    ' 'cd2of2' gives 2 after '2o' fails, and 'cd_1' gives 1. Only the first
                    ' occurrence of each marker is read, so 'Film.cd1.cd2' gives 1. A later marker
                    ' overwrites an earlier one, so 'part', read last, wins over 'disc' and 'cd'.
                    If InStr(LCase(onedotvekk), "cd") > 0 Then
                        Try
                            Dim cd As Integer
                            cd = Mid(onedotvekk, InStr(LCase(onedotvekk), "cd") + 2, 2)
                            cdtegn = "Part - " & cd
                        Catch ex As Exception
                            Try
                                Dim cd As Integer
                                cd = Mid(onedotvekk, InStr(LCase(onedotvekk), "cd") + 2, 1)
                                cdtegn = "Part - " & cd
                            Catch ex2 As Exception
                                Try
                                    Dim cd As Integer
                                    cd = Mid(onedotvekk, InStr(LCase(onedotvekk), "cd") + 3, 1)
                                    cdtegn = "Part - " & cd
                                Catch ex3 As Exception
                                End Try
                            End Try
                        End Try
                    End If

                    If InStr(LCase(onedotvekk), "disc") > 0 Then
                        Try
                            Dim cd As Integer
                            cd = Mid(onedotvekk, InStr(LCase(onedotvekk), "disc") + 4, 2)
                            cdtegn = "Part - " & cd
                        Catch ex As Exception
                            Try
                                Dim cd As Integer
                                cd = Mid(onedotvekk, InStr(LCase(onedotvekk), "disc") + 4, 1)
                                cdtegn = "Part - " & cd
                            Catch ex2 As Exception
                                Try
                                    Dim cd As Integer
                                    cd = Mid(onedotvekk, InStr(LCase(onedotvekk), "disc") + 5, 1)
                                    cdtegn = "Part - " & cd
                                Catch ex3 As Exception
                                End Try
                            End Try
                        End Try
                    End If

                    If InStr(LCase(onedotvekk), "part") > 0 Then
                        Try
                            Dim cd As Integer
                            cd = Mid(onedotvekk, InStr(LCase(onedotvekk), "part") + 4, 2)
                            cdtegn = "Part - " & cd
                        Catch ex As Exception
                            Try
                                Dim cd As Integer
                                cd = Mid(onedotvekk, InStr(LCase(onedotvekk), "part") + 4, 1)
                                cdtegn = "Part - " & cd
                            Catch ex2 As Exception
                                Try
                                    Dim cd As Integer
                                    cd = Mid(onedotvekk, InStr(LCase(onedotvekk), "part") + 5, 1)
                                    cdtegn = "Part - " & cd
                                Catch ex3 As Exception
                                End Try
                            End Try
                        End Try
                    End If
                    ' The year search runs on the reversed name, so the first match is the year
                    ' nearest the end. Each 4-character window is reversed back and converted, and
                    ' the first value above 1950 and below the current year cuts the name just
                    ' before it. 'Alien.1979.DVDRip' reversed is 'piRDVD.9791.neilA'; window 8
                    ' reads 1979, and keeping from position 12 gives '.neilA', which is 'Alien.'
                    ' after the second reversal.
                    onedotvekk = ReverseString(onedotvekk)

                    ' The loop stops at Len - 4, so the window covering the name's first four
                    ' characters is never tested, and '1984' keeps its title. In
                    ' '2001.A.Space.Odyssey.1968' the later 1968 is met first, leaving
                    ' '2001.A.Space.Odyssey.'. A year equal to the current year is not cut.
                    For i As Integer = 1 To Len(onedotvekk) - 4
                        Try
                            Dim årstall As Long
                            årstall = ReverseString(Mid(onedotvekk, i, 4))
                            If årstall > 1950 And årstall < My.Computer.Clock.LocalTime.Year Then
                                onedotvekk = Mid(onedotvekk, (i + 4))
                                Exit For
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                    onedotvekk = ReverseString(onedotvekk)

                    ' Each tag cuts the name at its first occurrence in any case and keeps only
                    ' the text before it. The search is a plain substring match, so a tag found
                    ' inside a title word cuts there too. The cuts run in sequence, and each later
                    ' tag only sees what the earlier ones left; a name that begins with a tag
                    ' becomes empty.
                    If InStr(UCase(onedotvekk), "DVD") > 0 Then
                        onedotvekk = Mid(onedotvekk, 1, InStr(UCase(onedotvekk), "DVD") - 1)
                    End If

                    If InStr(UCase(onedotvekk), "XVID") > 0 Then
                        onedotvekk = Mid(onedotvekk, 1, InStr(UCase(onedotvekk), "XVID") - 1)
                    End If

                    If InStr(UCase(onedotvekk), "CAM") > 0 Then
                        onedotvekk = Mid(onedotvekk, 1, InStr(UCase(onedotvekk), "CAM") - 1)
                    End If

                    If InStr(UCase(onedotvekk), "DIVX") > 0 Then
                        onedotvekk = Mid(onedotvekk, 1, InStr(UCase(onedotvekk), "DIVX") - 1)
                    End If

                    If InStr(UCase(onedotvekk), "KLAXXON") > 0 Then
                        onedotvekk = Mid(onedotvekk, 1, InStr(UCase(onedotvekk), "KLAXXON") - 1)
                    End If

                    If InStr(UCase(onedotvekk), "GIZMO") > 0 Then
                        onedotvekk = Mid(onedotvekk, 1, InStr(UCase(onedotvekk), "GIZMO") - 1)
                    End If

                    If InStr(UCase(onedotvekk), "WS") > 0 Then
                        onedotvekk = Mid(onedotvekk, 1, InStr(UCase(onedotvekk), "WS") - 1)
                    End If

                    If InStr(UCase(onedotvekk), "|") > 0 Then
                        onedotvekk = Mid(onedotvekk, 1, InStr(UCase(onedotvekk), "|") - 1)
                    End If

                    If InStr(UCase(onedotvekk), "LIMITED") > 0 Then
                        onedotvekk = Mid(onedotvekk, 1, InStr(UCase(onedotvekk), "LIMITED") - 1)
                    End If

                    If InStr(UCase(onedotvekk), "SPECIAL") > 0 Then
                        onedotvekk = Mid(onedotvekk, 1, InStr(UCase(onedotvekk), "SPECIAL") - 1)
                    End If

                    ' Replaces dots with spaces by appending the split pieces one by one until the
                    ' index runs past the last piece. The resulting exception ends the loop, and
                    ' the Catch finishes the work. 'Alien.Resurrection.' gives ' Alien
                    ' Resurrection ', which, without its leading space, has the original length
                    ' and replaces onedotvekk. mellomrom is reset there because the underscore
                    ' pass below reuses it from 0.
                    Dim mellomrom As Integer
                    mellomrom = 0

                    Try
                        Dim ting As String
                        ting = onedotvekk.Split(".")(mellomrom)
                        Do
                            nyttnavn = nyttnavn & " " & ting
                            mellomrom = mellomrom + 1
                            ting = onedotvekk.Split(".")(mellomrom)
                        Loop
                    Catch ex As Exception
                        nyttnavn = Mid(nyttnavn, 2)
                        If Len(nyttnavn) = Len(onedotvekk) Then
                            onedotvekk = nyttnavn
                        End If
                        nyttnavn = ""
                        mellomrom = 0
                    End Try

                    ' The same pass for underscores, so 'Blade_Runner' becomes 'Blade Runner'.
                    Try
                        Dim ting As String
                        ting = onedotvekk.Split("_")(mellomrom)
                        Do
                            nyttnavn = nyttnavn & " " & ting
                            mellomrom = mellomrom + 1
                            ting = onedotvekk.Split("_")(mellomrom)
                        Loop
                    Catch ex As Exception
                        nyttnavn = Mid(nyttnavn, 2)
                        If Len(nyttnavn) = Len(onedotvekk) Then
                            onedotvekk = nyttnavn
                        End If
                        nyttnavn = ""
                        mellomrom = 0
                    End Try

                    ' Removes trailing spaces, opening brackets and dashes one character at a
                    ' time, then leading spaces, dashes and dots. On an empty name Mid receives
                    ' start 0 and throws, and the file is skipped by the surrounding Catch.
                    While Mid(onedotvekk, Len(onedotvekk), 1) = " " Or Mid(onedotvekk, Len(onedotvekk), 1) = "(" Or Mid(onedotvekk, Len(onedotvekk), 1) = "[" Or Mid(onedotvekk, Len(onedotvekk), 1) = "-"
                        onedotvekk = Mid(onedotvekk, 1, Len(onedotvekk) - 1)
                    End While

                    Do While Mid(onedotvekk, 1, 1) = " " Or Mid(onedotvekk, 1, 1) = "-" Or Mid(onedotvekk, 1, 1) = "." 'Fjerner starten av filnavnet fra start til )
                        onedotvekk = Mid(onedotvekk, 2)
                    Loop
                    nyttnavn = ""

                    ' Splits on dashes and joins with ' - ', upper-casing each piece's first
                    ' character and lower-casing the rest. 'alien-RESURRECTION' gives ' - Alien -
                    ' Resurrection', and Mid from 4 drops the leading separator. A piece that
                    ' starts with a space keeps a lower-case first letter here; the word pass
                    ' below sets the case again.
                    filnavnskilt = onedotvekk.Split("-")
                    For i = 1 To filnavnskilt.Length
                        nyttnavn = nyttnavn & " - " & UCase(Mid(filnavnskilt(i - 1), 1, 1)) & LCase(Mid(filnavnskilt(i - 1), 2))
                    Next
                    onedotvekk = Mid(nyttnavn, 4)

                    ' Brackets that the earlier cuts moved to the front are removed again by the
                    ' same rule as the first stripping loop; leading dots are left alone this
                    ' time.
                    While Mid(onedotvekk, 1, 1) = "(" Or Mid(onedotvekk, 1, 1) = "[" Or Mid(onedotvekk, 1, 1) = "{"
                        If Mid(onedotvekk, 1, 1) = "(" Then
                            onedotvekk = Mid(onedotvekk, Math.Max(InStr(onedotvekk, ")"), 1) + 1)
                        End If

                        If Mid(onedotvekk, 1, 1) = "[" Then
                            onedotvekk = Mid(onedotvekk, Math.Max(InStr(onedotvekk, "]"), 1) + 1)
                        End If

                        If Mid(onedotvekk, 1, 1) = "{" Then
                            onedotvekk = Mid(onedotvekk, Math.Max(InStr(onedotvekk, "}"), 1) + 1)
                        End If
                    End While

                    ' Trailing groups are cut on the reversed text, where they come first. ")tuC
                    ' srotceriD( neilA" loses everything up to "(" and turns back into "Alien ". A
                    ' bracket that was never opened is cut off alone.
                    onedotvekk = ReverseString(onedotvekk)

                    While Mid(onedotvekk, 1, 1) = ")" Or Mid(onedotvekk, 1, 1) = "]" Or Mid(onedotvekk, 1, 1) = "}"
                        If Mid(onedotvekk, 1, 1) = ")" Then
                            onedotvekk = Mid(onedotvekk, Math.Max(InStr(onedotvekk, "("), 1) + 1)
                        End If

                        If Mid(onedotvekk, 1, 1) = "]" Then
                            onedotvekk = Mid(onedotvekk, Math.Max(InStr(onedotvekk, "["), 1) + 1)
                        End If

                        If Mid(onedotvekk, 1, 1) = "}" Then
                            onedotvekk = Mid(onedotvekk, Math.Max(InStr(onedotvekk, "{"), 1) + 1)
                        End If
                    End While

                    onedotvekk = ReverseString(onedotvekk)
                    nyttnavn = ""

                    ' Splitting on spaces gives empty pieces for double spaces. swesub returns
                    ' Nothing for those, which equals "", so runs of spaces collapse to one.
                    ' Pieces starting with a bracket are dropped the same way, and iiitest sets
                    ' the case of each word kept. A season token such as "S01E05" is the last
                    ' word kept.
                    filnavnskilt = onedotvekk.Split(" ")
                    For i = 1 To filnavnskilt.Length
                        Dim ordet As String
                        ordet = swesub(filnavnskilt(i - 1))
                        If ordet <> "" Then
                            nyttnavn = nyttnavn & " " & iiitest(filnavnskilt(i - 1))
                            If sesong(filnavnskilt(i - 1)) = True Then
                                Exit For
                            End If
                        End If
                    Next

                    ' Drops the space before the first word. A file with no word left is skipped
                    ' and keeps its old name.
                    nyttnavn = Mid(nyttnavn, 2)

                    If nyttnavn = "" Then
                        Continue For
                    End If
                    ' The part suffix is added only when the marker is gone. 'Alien.1979.cd1' is
                    ' cut at the year to 'Alien' and becomes 'Alien Part - 1', whereas 'Alien cd1'
                    ' still contains ' CD' and gets nothing added.
                    If cdtegn <> "" Then
                        If InStr(UCase(onedotvekk), " CD") <= 0 And InStr(UCase(onedotvekk), " (CD") <= 0 And InStr(UCase(onedotvekk), " DISC") <= 0 And InStr(UCase(onedotvekk), " (DISC") <= 0 And InStr(UCase(onedotvekk), " PART") <= 0 And InStr(UCase(onedotvekk), " (PART") <= 0 Then
                            nyttnavn = nyttnavn & " " & cdtegn
                        End If
                    End If

                    ' The rename happens only when the rebuilt path differs from the current one.
                    ' With CheckBox1 ticked it goes ahead unasked; otherwise a Yes/No prompt shows
                    ' the old and new full paths.
                    If gammeltfilnavn & nyttnavn & gammelping <> fil Then
                        Dim svar As Boolean
                        svar = CheckBox1.Checked
                        If svar = False Then
                            If MsgBox("Forandre navn FRA:" & vbNewLine & fil & vbNewLine & "TIL:" & vbNewLine & gammeltfilnavn & nyttnavn & gammelping, MsgBoxStyle.YesNo, "Gi nytt navn?") = MsgBoxResult.Yes Then
                                svar = True
                            End If
                        End If
                        If svar = True Then
                            Try
                                ' RenameFile takes only the new name, so the file stays in its
                                ' folder; that is why the comparison above adds the folder back.
                                My.Computer.FileSystem.RenameFile(fil, nyttnavn & gammelping)
                            Catch ex As Exception
                                ' When the rename fails and the target differs by more than letter
                                ' case, an existing file of that name gives the new one a counter:
                                ' with 'Alien.avi' taken the result is 'Alien(1).avi', then '(2)'
                                ' and so on until a name is free. slettdoble later treats such
                                ' counters as duplicates. If no such file exists, the failure is
                                ' left as it is.
                                If UCase(gammeltfilnavn & nyttnavn & gammelping) <> UCase(fil) Then
                                    If My.Computer.FileSystem.FileExists(gammeltfilnavn & nyttnavn & gammelping) Then
                                        Dim i As Integer
                                        Dim nynyttnavn As String
                                        i = 1
                                        nynyttnavn = nyttnavn & "(" & i & ")"

                                        Do While My.Computer.FileSystem.FileExists(gammeltfilnavn & nynyttnavn & gammelping)
                                            i = i + 1
                                            nynyttnavn = nyttnavn & "(" & i & ")"
                                        Loop
                                        My.Computer.FileSystem.RenameFile(fil, nynyttnavn & gammelping)
                                    End If
                                Else
                                    ' A target that differs only in letter case is reached in two
                                    ' steps through the temporary name 'Tempnavn' plus the
                                    ' extension.
                                    My.Computer.FileSystem.RenameFile(fil, "Tempnavn" & gammelping)
                                    My.Computer.FileSystem.RenameFile(gammeltfilnavn & "Tempnavn" & gammelping, nyttnavn & gammelping)
                                End If
                            End Try
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try

        Exit Sub
    End Sub

    ''' <summary>
    ''' Renames .avi files after their folder when their names are short compared with the folder's
    ''' name, and names the single .avi inside each subfolder containing CD, DISC or PART after the
    ''' parent and the subfolder. mappe is the last folder name of path and stays Nothing when path
    ''' has no separator. The first loop only measures; unrarnamefix does the renaming for this
    ''' folder itself.
    ''' </summary>
    Private Sub wrongnamefix(ByVal path As String)
        Dim mappe As String
        path = ReverseString(path)
        If InStr(path, IO.Path.DirectorySeparatorChar) > 0 Then
            mappe = ReverseString(Mid(path, 1, InStr(path, IO.Path.DirectorySeparatorChar) - 1))
        End If
        path = ReverseString(path)
        Dim gjøreddette As Boolean
        gjøreddette = True
        Dim antallavifiler As Integer
        antallavifiler = 0
        Try
            For Each fil In System.IO.Directory.GetFiles(path) ' Gå gjennom alle filene i denne mappen som hittil ikke har blitt behandlet
                Dim gammeltfilnavn As String
                Dim gammelping As String
                Dim onedotvekk As String

                Try
                    onedotvekk = fil
                    gammeltfilnavn = fil
                    If InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) > 0 Then
                        gammeltfilnavn = ReverseString(gammeltfilnavn)
                        onedotvekk = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) - 1))
                        gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar)))
                    End If

                    gammelping = ""
                    If InStr(onedotvekk, ".") > 0 Then
                        onedotvekk = ReverseString(onedotvekk)
                        gammelping = ReverseString(Mid(onedotvekk, 1, InStr(onedotvekk, ".")))
                        onedotvekk = ReverseString(Mid(onedotvekk, InStr(onedotvekk, ".") + 1))
                    End If
                    ' Counts .avi files and clears gjøreddette when a base name is more than half
                    ' as long as the folder name. With folder 'The.Matrix.1999.720p' (20
                    ' characters), base 'tm-720' (6) still allows renaming, while
                    ' 'The.Matrix.1999' (15) stops it because 20 is below 30.
                    If LCase(gammelping) = ".avi" Then
                        antallavifiler = antallavifiler + 1
                        If Len(mappe) < (Len(onedotvekk) * 2) Then
                            gjøreddette = False
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
            ' unrarnamefix runs for at most two .avi files, and only when all of them are short;
            ' with none it still recycles sample files when CheckBox2 is ticked.
            If gjøreddette = True And antallavifiler <= 2 Then
                Try
                    unrarnamefix(path)
                Catch ex As Exception
                End Try
            End If
            For Each mappen In System.IO.Directory.GetDirectories(path) ' Gå gjennom undermappene til path. OBS ingen filter siden vi trenger å gå inn i alle undermappene
                Dim mappe2 As String
                Dim gammeltfilnavn As String
                Dim gammelping As String
                Dim onedotvekk As String
                Dim nyttfilnavn As String

                Try
                    ListBox1.Items.Clear()
                    ' mappe2 is the subfolder's own name, found by skipping path and one
                    ' separator: 'C:\M\Alien' and 'C:\M\Alien\CD1' give 'CD1'.
                    mappe2 = Mid(mappen, Len(path) + 2)

                    ' For such subfolders ListBox1 collects the .avi files, while a file whose
                    ' base name is exactly 'sample' is recycled under CheckBox2. With exactly one
                    ' .avi, it is renamed to the parent name, a dot and the subfolder name, so
                    ' 'Alien\CD1\a-cd1.avi' becomes 'Alien.CD1.avi' in the same subfolder.
                    If InStr(UCase(mappe2), "CD") > 0 Or InStr(UCase(mappe2), "DISC") > 0 Or InStr(UCase(mappe2), "PART") > 0 Then


                        For Each fil In System.IO.Directory.GetFiles(mappen) ' Gå gjennom alle filene i denne mappen som hittil ikke har blitt behandlet
                            onedotvekk = fil
                            gammeltfilnavn = fil
                            If InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) > 0 Then
                                gammeltfilnavn = ReverseString(gammeltfilnavn)
                                onedotvekk = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) - 1))
                                gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar)))
                            End If

                            gammelping = ""
                            If InStr(onedotvekk, ".") > 0 Then
                                onedotvekk = ReverseString(onedotvekk)
                                gammelping = ReverseString(Mid(onedotvekk, 1, InStr(onedotvekk, ".")))
                                onedotvekk = ReverseString(Mid(onedotvekk, InStr(onedotvekk, ".") + 1))
                            End If

                            If UCase(onedotvekk) = "SAMPLE" Then
                                If CheckBox2.Checked = True Then
                                    FileIO.FileSystem.DeleteFile(fil, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                                End If
                            ElseIf UCase(gammelping) = ".AVI" Then
                                ListBox1.Items.Add(fil)
                            End If
                        Next
                        If ListBox1.Items.Count = 1 Then
                            Dim fil As String
                            fil = ListBox1.Items(0)
                            gammeltfilnavn = ListBox1.Items(0)
                            If InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) > 0 Then
                                gammeltfilnavn = ReverseString(gammeltfilnavn)
                                fil = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) - 1))
                                gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar)))
                            End If
                            gammelping = ""
                            If InStr(fil, ".") > 0 Then
                                fil = ReverseString(fil)
                                gammelping = ReverseString(Mid(fil, 1, InStr(fil, ".")))
                                fil = ReverseString(Mid(fil, InStr(fil, ".") + 1))
                            End If

                            nyttfilnavn = mappe & "." & mappe2
                            If Mid(nyttfilnavn, 1, 1) = IO.Path.DirectorySeparatorChar Then
                                nyttfilnavn = Mid(nyttfilnavn, 2)
                            End If

                            ' Renames only when the name changes and the current base name is
                            ' shorter than the proposed one; 'a-cd1' (5) against 'Alien.CD1' (9)
                            ' qualifies. With CheckBox1 ticked there is no prompt, and Continue
                            ' For moves on to the next subfolder whether or not the rename worked.
                            If ListBox1.Items(0) <> gammeltfilnavn & nyttfilnavn & gammelping And Len(fil) < Len(nyttfilnavn) Then
                                If CheckBox1.Checked = True Then
                                    Try
                                        My.Computer.FileSystem.RenameFile(ListBox1.Items(0), nyttfilnavn & gammelping)
                                        Continue For
                                    Catch ex As Exception
                                        Continue For
                                    End Try
                                End If
                                If MsgBox("Forandre navn FRA:" & vbNewLine & fil & vbNewLine & "TIL:" & vbNewLine & nyttfilnavn, MsgBoxStyle.OkCancel, "Gi nytt navn.") = MsgBoxResult.Ok Then
                                    Try
                                        My.Computer.FileSystem.RenameFile(ListBox1.Items(0), nyttfilnavn & gammelping)
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Extracts .avi files from .rar archives in path and all its subfolders, one archive after
    ''' another. On Error Resume Next makes any failing statement be skipped so the rest of the walk
    ''' goes on.
    ''' </summary>
    Private Sub unrar_all(ByVal path As String)
        On Error Resume Next

        'Variabler
        Dim filer As Integer
        filer = 0
        ' filer counts the .avi files present before extraction. Only a folder that had none gets
        ' its newly extracted files renamed after the folder by unrarnamefix.
        For Each fil In System.IO.Directory.GetFiles(path) ' Gå gjennom alle filene i denne mappen som hittil ikke har blitt behandlet
            Dim gammeltfilnavn As String
            Dim gammelping As String
            Dim gammelfil As String

            gammeltfilnavn = fil
            gammelfil = fil
            If InStr(gammelfil, IO.Path.DirectorySeparatorChar) > 0 Then
                gammelfil = ReverseString(gammelfil)
                gammeltfilnavn = ReverseString(Mid(gammelfil, 1, InStr(gammelfil, IO.Path.DirectorySeparatorChar) - 1))
                gammelfil = ReverseString(Mid(gammelfil, InStr(gammelfil, IO.Path.DirectorySeparatorChar)))
            End If

            gammelping = ""
            If InStr(gammeltfilnavn, ".") > 0 Then
                gammeltfilnavn = ReverseString(gammeltfilnavn)
                gammelping = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, ".")))
                gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, ".") + 1))
            End If

            If LCase(gammelping) = ".avi" Then
                filer = filer + 1
            End If
        Next

        For Each fil In System.IO.Directory.GetFiles(path) ' Gå gjennom alle filene i denne mappen som hittil ikke har blitt behandlet
            Dim gammeltfilnavn As String
            Dim gammelping As String
            Dim gammelfil As String

            gammeltfilnavn = fil
            gammelfil = fil
            If InStr(gammelfil, IO.Path.DirectorySeparatorChar) > 0 Then
                gammelfil = ReverseString(gammelfil)
                gammeltfilnavn = ReverseString(Mid(gammelfil, 1, InStr(gammelfil, IO.Path.DirectorySeparatorChar) - 1))
                gammelfil = ReverseString(Mid(gammelfil, InStr(gammelfil, IO.Path.DirectorySeparatorChar)))
            End If

            gammelping = ""
            If InStr(gammeltfilnavn, ".") > 0 Then
                gammeltfilnavn = ReverseString(gammeltfilnavn)
                gammelping = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, ".")))
                gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, ".") + 1))
            End If

            ' Files ending in .rar, in any letter case, are handed to unrar, which itself skips
            ' archives under its size limit.
            If LCase(gammelping) = ".rar" Then
                unrar(fil)
            End If
        Next
        If filer = 0 Then
            unrarnamefix(path)
        End If

        For Each mappen In System.IO.Directory.GetDirectories(path) ' Gå gjennom undermappene til path. OBS ingen filter siden vi trenger å gå inn i alle undermappene
            If mappen <> Nothing Then
                unrar_all(mappen) ' Gå inn i mappen
            End If
        Next
        Exit Sub
    End Sub

    ''' <summary>
    ''' Renames .avi files after the folder they are in. ListBox1 is cleared and then collects the
    ''' folder's .avi files, while files whose base name is exactly 'sample' are recycled when
    ''' CheckBox2 is ticked. A single .avi takes the folder's name. With several, only names
    ''' carrying a cd, disc or part number are renamed, to the folder name plus 'CD' and that
    ''' number. Any exception ends the method through the outer Catch.
    ''' </summary>
    Private Sub unrarnamefix(ByVal path As String)
        Dim mappe As String
        Try
            ListBox1.Items.Clear()
            path = ReverseString(path)
            If InStr(path, IO.Path.DirectorySeparatorChar) > 0 Then
                mappe = ReverseString(Mid(path, 1, InStr(path, IO.Path.DirectorySeparatorChar) - 1))
            End If
            path = ReverseString(path)

            For Each fil In System.IO.Directory.GetFiles(path) ' Gå gjennom alle filene i denne mappen som hittil ikke har blitt behandlet
                Try
                    Dim gammeltfilnavn As String
                    Dim gammelping As String
                    Dim gammelfil As String

                    gammeltfilnavn = fil
                    gammelfil = fil
                    If InStr(gammelfil, IO.Path.DirectorySeparatorChar) > 0 Then
                        gammelfil = ReverseString(gammelfil)
                        gammeltfilnavn = ReverseString(Mid(gammelfil, 1, InStr(gammelfil, IO.Path.DirectorySeparatorChar) - 1))
                        gammelfil = ReverseString(Mid(gammelfil, InStr(gammelfil, IO.Path.DirectorySeparatorChar)))
                    End If

                    gammelping = ""
                    If InStr(gammeltfilnavn, ".") > 0 Then
                        gammeltfilnavn = ReverseString(gammeltfilnavn)
                        gammelping = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, ".")))
                        gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, ".") + 1))
                    End If

                    If UCase(gammeltfilnavn) = "SAMPLE" Then
                        If CheckBox2.Checked = True Then
                            FileIO.FileSystem.DeleteFile(fil, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                        End If
                    ElseIf UCase(gammelping) = ".AVI" Then
                        ListBox1.Items.Add(fil)
                    End If
                Catch ex As Exception
                End Try
            Next
            If ListBox1.Items.Count = 1 Then
                Dim fil As String
                fil = ListBox1.Items(0)
                Dim gammeltfilnavn As String
                Dim gammelping As String
                gammeltfilnavn = ListBox1.Items(0)
                If InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) > 0 Then
                    gammeltfilnavn = ReverseString(gammeltfilnavn)
                    fil = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) - 1))
                    gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar)))
                End If
                gammelping = ""
                If InStr(fil, ".") > 0 Then
                    fil = ReverseString(fil)
                    gammelping = ReverseString(Mid(fil, 1, InStr(fil, ".")))
                    fil = ReverseString(Mid(fil, InStr(fil, ".") + 1))
                End If

                Dim nyttfilnavn As String
                nyttfilnavn = mappe
                If Mid(nyttfilnavn, 1, 1) = IO.Path.DirectorySeparatorChar Then
                    nyttfilnavn = Mid(nyttfilnavn, 2)
                End If

                ' The single file is renamed only if the name changes and its base name is shorter
                ' than the folder name: 'ali-dvd' (7) in folder 'Alien.1979.DVDRip' (17) becomes
                ' 'Alien.1979.DVDRip.avi'. In this branch Exit Sub ends the method once the rename
                ' was considered.
                If ListBox1.Items(0) <> gammeltfilnavn & nyttfilnavn & gammelping And Len(fil) < Len(nyttfilnavn) Then
                    If CheckBox1.Checked = True Then
                        Try
                            My.Computer.FileSystem.RenameFile(ListBox1.Items(0), nyttfilnavn & gammelping)
                            Exit Sub
                        Catch ex As Exception
                            Exit Sub
                        End Try
                    End If
                    If MsgBox("Forandre navn FRA:" & vbNewLine & fil & vbNewLine & "TIL:" & vbNewLine & nyttfilnavn, MsgBoxStyle.YesNo, "Gi nytt navn?") = MsgBoxResult.Yes Then
                        Try
                            My.Computer.FileSystem.RenameFile(ListBox1.Items(0), nyttfilnavn & gammelping)
                        Catch ex As Exception
                        End Try
                    End If
                    Exit Sub
                End If
            ElseIf ListBox1.Items.Count > 1 Then
                For i = 1 To ListBox1.Items.Count
                    Dim fil As String
                    Dim gammeltfilnavn As String
                    Dim gammelping As String
                    fil = ListBox1.Items(i - 1)
                    gammeltfilnavn = ListBox1.Items(i - 1)
                    If InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) > 0 Then
                        gammeltfilnavn = ReverseString(gammeltfilnavn)
                        fil = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) - 1))
                        gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar)))
                    End If
                    gammelping = ""
                    If InStr(fil, ".") > 0 Then
                        fil = ReverseString(fil)
                        gammelping = ReverseString(Mid(fil, 1, InStr(fil, ".")))
                        fil = ReverseString(Mid(fil, InStr(fil, ".") + 1))
                    End If

                    ' Each name containing cd, disc or part gets the folder name plus 'CD' and the
                    ' number, read with the same three conversions as in rename; 'ali-cd2.avi' in
                    ' folder 'Alien' becomes 'AlienCD2.avi'. If no number can be read, the suffix
                    ' stays empty and the proposed name is the folder name alone.
                    If InStr(UCase(fil), "CD") > 0 Or InStr(UCase(fil), "DISC") > 0 Or InStr(UCase(fil), "PART") > 0 Then
                        Dim tilleggsnavn As String
                        tilleggsnavn = ""

                        If InStr(LCase(fil), "cd") > 0 Then
                            Try
                                Dim cd As Integer
                                cd = Mid(fil, InStr(LCase(fil), "cd") + 2, 2)
                                tilleggsnavn = "CD" & cd
                            Catch ex As Exception
                                Try
                                    Dim cd As Integer
                                    cd = Mid(fil, InStr(LCase(fil), "cd") + 2, 1)
                                    tilleggsnavn = "CD" & cd
                                Catch ex2 As Exception
                                    Try
                                        Dim cd As Integer
                                        cd = Mid(fil, InStr(LCase(fil), "cd") + 3, 1)
                                        tilleggsnavn = "CD" & cd
                                    Catch ex3 As Exception
                                    End Try
                                End Try
                            End Try
                        End If

                        If InStr(LCase(fil), "disc") > 0 Then
                            Try
                                Dim cd As Integer
                                cd = Mid(fil, InStr(LCase(fil), "disc") + 4, 2)
                                tilleggsnavn = "CD" & cd
                            Catch ex As Exception
                                Try
                                    Dim cd As Integer
                                    cd = Mid(fil, InStr(LCase(fil), "disc") + 4, 1)
                                    tilleggsnavn = "CD" & cd
                                Catch ex2 As Exception
                                    Try
                                        Dim cd As Integer
                                        cd = Mid(fil, InStr(LCase(fil), "disc") + 5, 1)
                                        tilleggsnavn = "CD" & cd
                                    Catch ex3 As Exception
                                    End Try
                                End Try
                            End Try
                        End If

                        If InStr(LCase(fil), "part") > 0 Then
                            Try
                                Dim cd As Integer
                                cd = Mid(fil, InStr(LCase(fil), "part") + 4, 2)
                                tilleggsnavn = "CD" & cd
                            Catch ex As Exception
                                Try
                                    Dim cd As Integer
                                    cd = Mid(fil, InStr(LCase(fil), "part") + 4, 1)
                                    tilleggsnavn = "CD" & cd
                                Catch ex2 As Exception
                                    Try
                                        Dim cd As Integer
                                        cd = Mid(fil, InStr(LCase(fil), "part") + 5, 1)
                                        tilleggsnavn = "CD" & cd
                                    Catch ex3 As Exception
                                    End Try
                                End Try
                            End Try
                        End If

                        Dim nyttfilnavn As String
                        nyttfilnavn = mappe
                        nyttfilnavn = nyttfilnavn & tilleggsnavn

                        ' Same condition as for a single file. Under CheckBox1, Continue For goes
                        ' on to the next listed file without prompting; otherwise an OK/Cancel
                        ' prompt decides.
                        If ListBox1.Items(i - 1) <> gammeltfilnavn & nyttfilnavn & gammelping And Len(fil) < Len(nyttfilnavn) Then
                            If CheckBox1.Checked = True Then
                                Try
                                    My.Computer.FileSystem.RenameFile(ListBox1.Items(i - 1), nyttfilnavn & gammelping)
                                    Continue For
                                Catch ex As Exception
                                    Continue For
                                End Try
                            End If
                            If MsgBox("Forandre navn FRA:" & vbNewLine & fil & vbNewLine & "TIL:" & vbNewLine & nyttfilnavn, MsgBoxStyle.OkCancel, "Gi nytt navn?") = MsgBoxResult.Ok Then
                                Try
                                    My.Computer.FileSystem.RenameFile(ListBox1.Items(i - 1), nyttfilnavn & gammelping)
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Asks once for the archiver executable when Form1_Load did not find it, stores its folder and
    ''' file name in winrarfolder and winrarfile, and then extracts archives under Label2's path.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If winrarfolder = "" Then
            OpenFileDialog1.FileName = "winrar.exe"
            OpenFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.ProgramFiles
            If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            Dim winrarsti As String
            Dim winrarfil As String
            winrarsti = OpenFileDialog1.FileName
            winrarfil = OpenFileDialog1.FileName
            ' winrarfil becomes the file name and winrarsti the folder with a trailing backslash.
            ' The split on the dot below only joins the same name back, so winrarfile ends as, for
            ' example, "WinRAR.exe".
            If InStr(winrarsti, IO.Path.DirectorySeparatorChar) > 0 Then
                winrarsti = ReverseString(winrarsti)
                winrarfil = ReverseString(Mid(winrarsti, 1, InStr(winrarsti, IO.Path.DirectorySeparatorChar) - 1))
                winrarsti = ReverseString(Mid(winrarsti, InStr(winrarsti, IO.Path.DirectorySeparatorChar)))
            End If

            Dim onedotvekk As String
            onedotvekk = winrarfil
            Dim nyttfilnavn As String
            nyttfilnavn = ""
            If InStr(onedotvekk, ".") > 0 Then
                onedotvekk = ReverseString(onedotvekk)
                nyttfilnavn = ReverseString(Mid(onedotvekk, 1, InStr(onedotvekk, ".")))
                onedotvekk = ReverseString(Mid(onedotvekk, InStr(onedotvekk, ".") + 1))
            End If

            ' A three-character folder such as the drive root 'C:\' keeps its separator; any
            ' longer folder loses the trailing one, e.g. 'C:\Tools\Rar\' becomes 'C:\Tools\Rar'.
            If Len(winrarsti) <> 3 Then
                winrarsti = ReverseString(winrarsti)
                If Mid(winrarsti, 1, 1) = IO.Path.DirectorySeparatorChar Then
                    winrarsti = Mid(winrarsti, 2)
                End If
                winrarsti = ReverseString(winrarsti)
            End If
            winrarfolder = winrarsti
            winrarfile = onedotvekk & nyttfilnavn
        End If

        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        unrar_all(Label2.Text)
        MsgBox("Ferdig", MsgBoxStyle.Information, "Film Ohoy")
    End Sub

    ''' <summary>
    ''' Sets a word's case. A word made only of the letters i, v and x, in any case, is upper-cased,
    ''' so 'ii' gives 'II' and 'xiv' gives 'XIV'. Any other word gets a capital first letter and the
    ''' rest in lower case, so 'aLIEN' gives 'Alien'. The first other letter returns at once, and an
    ''' empty word skips the loop and stays empty.
    ''' </summary>
    Private Function iiitest(ByVal text As String) As String
        For i = 1 To Len(text)
            Dim testbokstav As String
            testbokstav = LCase(Mid(text, i, 1))
            If testbokstav <> "i" And testbokstav <> "v" And testbokstav <> "x" Then
                Return UCase(Mid(text, 1, 1)) & LCase(Mid(text, 2))
            End If
        Next
        Return UCase(text)
    End Function

    ''' <summary>
    ''' Warns that keystrokes will be sent, lists pairs of part files under Label2's path, asks for
    ''' the external program's path if it is not known, and starts Timer1 at step 1 with the first
    ''' pair. Without pairs it only shows the closing message.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        MsgBox("Deler av denne funksjonen er et rent 'sendkey' script. Det er derfor meget viktig at du ikke bruker maskinen intill scriptet er ferdig.", MsgBoxStyle.Exclamation, "Viktig!")
        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        listdelvise(Label2.Text)
        If ListBox1.Items.Count > 0 Then
            If virtualdubpath = "" Then
                OpenFileDialog1.FileName = "VirtualDub.exe"
                OpenFileDialog1.InitialDirectory = My.Computer.FileSystem.CurrentDirectory
                If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
                virtualdubpath = OpenFileDialog1.FileName
            End If
            Timer1.Enabled = True
            listindex = 0
            timermode = 1
        Else
            MsgBox("Ferdig", MsgBoxStyle.Information, "Film Ohoy")
        End If
    End Sub


    ''' <summary>
    ''' Finds pairs of part files in each folder of the tree. A file's base is the text before '
    ''' cd', ' disc' or ' part ' in any case, where only 'part' needs a trailing space; 'Alien Part
    ''' - 1' and 'Alien CD2' both give 'Alien'. A file is paired with the first other file in the
    ''' same folder that has the same base, and the pair goes into ListBox1 and ListBox2 at the same
    ''' index. Extensions are not compared.
    ''' </summary>
    Private Sub listdelvise(ByVal path As String)
        On Error Resume Next
        For Each fil In System.IO.Directory.GetFiles(path)
            Dim gammeltfilnavn As String
            Dim gammelping As String
            Dim gammelfil As String
            Dim filnavn As String
            Dim filnavnet2 As String
            Dim filen2 As String
            Dim gammeltfilnavn2 As String
            Dim gammelping2 As String
            Dim gammelfil2 As String
            Dim filnavn2 As String

            gammeltfilnavn = fil
            gammelfil = fil
            If InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) > 0 Then
                gammeltfilnavn = ReverseString(gammeltfilnavn)
                gammelfil = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) - 1))
                gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar)))
            End If
            gammelping = ""
            If InStr(gammelfil, ".") > 0 Then
                gammelfil = ReverseString(gammelfil)
                gammelping = ReverseString(Mid(gammelfil, 1, InStr(gammelfil, ".")))
                gammelfil = ReverseString(Mid(gammelfil, InStr(gammelfil, ".") + 1))
            End If
            filnavn = ""
            If InStr(LCase(gammelfil), " cd") > 0 Then
                filnavn = Mid(gammelfil, 1, InStr(LCase(gammelfil), " cd") - 1)
            Else
                If InStr(LCase(gammelfil), " disc") > 0 Then
                    filnavn = Mid(gammelfil, 1, InStr(LCase(gammelfil), " disc") - 1)
                Else
                    If InStr(LCase(gammelfil), " part ") > 0 Then
                        filnavn = Mid(gammelfil, 1, InStr(LCase(gammelfil), " part ") - 1)
                    End If
                End If
            End If

            If filnavn <> "" Then
                If Mid(filnavn, 1, 1) = IO.Path.DirectorySeparatorChar Then
                    filnavn = Mid(filnavn, 2)
                End If

                For Each fil2 In System.IO.Directory.GetFiles(path)
                    If fil2 <> fil Then
                        gammeltfilnavn2 = fil2
                        gammelfil2 = fil2
                        If InStr(gammeltfilnavn2, IO.Path.DirectorySeparatorChar) > 0 Then
                            gammeltfilnavn2 = ReverseString(gammeltfilnavn2)
                            gammelfil2 = ReverseString(Mid(gammeltfilnavn2, 1, InStr(gammeltfilnavn2, IO.Path.DirectorySeparatorChar) - 1))
                            gammeltfilnavn2 = ReverseString(Mid(gammeltfilnavn2, InStr(gammeltfilnavn2, IO.Path.DirectorySeparatorChar)))
                        End If
                        gammelping2 = ""
                        If InStr(gammelfil2, ".") > 0 Then
                            gammelfil2 = ReverseString(gammelfil2)
                            gammelping2 = ReverseString(Mid(gammelfil2, 1, InStr(gammelfil2, ".")))
                            gammelfil2 = ReverseString(Mid(gammelfil2, InStr(gammelfil2, ".") + 1))
                        End If
                        filnavnet2 = ""
                        If InStr(LCase(gammelfil2), " cd") > 0 Then
                            filnavnet2 = Mid(gammelfil2, 1, InStr(LCase(gammelfil2), " cd") - 1)
                        Else
                            If InStr(LCase(gammelfil2), " disc") > 0 Then
                                filnavnet2 = Mid(gammelfil2, 1, InStr(LCase(gammelfil2), " disc") - 1)
                            Else
                                If InStr(LCase(gammelfil2), " part ") > 0 Then
                                    filnavnet2 = Mid(gammelfil2, 1, InStr(LCase(gammelfil2), " part ") - 1)
                                End If
                            End If
                        End If


                        ' Only the first matching file becomes the partner; later matches are
                        ' passed over by Continue For.
                        If filnavn = filnavnet2 Then
                            If filen2 <> "" Then
                                Continue For
                            Else
                                filen2 = fil
                                filnavn2 = fil2
                            End If
                        End If
                    End If
                Next
            End If
            ' When the partner's own turn comes, it finds itself already in ListBox2, so each pair
            ' is listed once, with whichever file comes first in the listing as the first part.
            If filen2 <> "" Then
                Dim finnes As Boolean
                finnes = False
                For i = 1 To ListBox2.Items.Count
                    If ListBox2.Items(i - 1) = filen2 Then
                        finnes = True
                        Exit For
                    End If
                Next

                If finnes = False Then
                    ListBox1.Items.Add(filen2)
                    ListBox2.Items.Add(filnavn2)
                End If

            End If
            ' Variables declared in a loop body keep their value across iterations in VB, so the
            ' pair is cleared here before the next file.
            filen2 = ""
            filnavn2 = ""
        Next

        For Each mappen In System.IO.Directory.GetDirectories(path) ' Gå gjennom undermappene til path. OBS ingen filter siden vi trenger å gå inn i alle undermappene
            If mappen <> Nothing Then
                listdelvise(mappen) ' Gå inn i mappen
            End If
        Next
    End Sub

    ''' <summary>
    ''' ListBox1 is cleared because finndoble uses it as its list of kept files across the whole
    ''' tree. slettdoble runs first, so numbered copies inside a folder are settled before copies
    ''' across folders are compared.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ListBox1.Items.Clear()
        slettdoble(Label2.Text)
        finndoble(Label2.Text)
        MsgBox("Ferdig", MsgBoxStyle.Information, "Film Ohoy")
    End Sub

    ''' <summary>
    ''' Settles numbered copies inside one folder. A base name containing '(1)', '(2)', '(3)' or ' -
    ''' kopi', tested in that order, names its original as the text before the marker, and the
    ''' larger of the two files survives under the original name. 'Alien(1).avi' at 650 MB beside a
    ''' 700 MB 'Alien.avi' is recycled, while at 750 MB it replaces the original. Without an
    ''' original, the copy is simply renamed. The text before the marker is taken as it is, so
    ''' 'Alien (1)' looks for 'Alien .avi'.
    ''' </summary>
    Private Sub slettdoble(ByVal path As String)
        On Error Resume Next

        'Variabler
        For Each fil In System.IO.Directory.GetFiles(path)
            Dim gammeltfilnavn As String
            Dim gammelping As String
            Dim gammelfil As String
            Dim filnavn As String

            gammeltfilnavn = fil
            gammelfil = fil
            If InStr(gammelfil, IO.Path.DirectorySeparatorChar) > 0 Then
                gammelfil = ReverseString(gammelfil)
                gammeltfilnavn = ReverseString(Mid(gammelfil, 1, InStr(gammelfil, IO.Path.DirectorySeparatorChar) - 1))
                gammelfil = ReverseString(Mid(gammelfil, InStr(gammelfil, IO.Path.DirectorySeparatorChar)))
            End If

            gammelping = ""
            If InStr(gammeltfilnavn, ".") > 0 Then
                gammeltfilnavn = ReverseString(gammeltfilnavn)
                gammelping = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, ".")))
                gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, ".") + 1))
            End If

            filnavn = ""
            If InStr(LCase(gammeltfilnavn), "(1)") > 0 Then
                filnavn = Mid(gammeltfilnavn, 1, InStr(LCase(gammeltfilnavn), "(1)") - 1)
            ElseIf InStr(LCase(gammeltfilnavn), "(2)") > 0 Then
                filnavn = Mid(gammeltfilnavn, 1, InStr(LCase(gammeltfilnavn), "(2)") - 1)
            ElseIf InStr(LCase(gammeltfilnavn), "(3)") > 0 Then
                filnavn = Mid(gammeltfilnavn, 1, InStr(LCase(gammeltfilnavn), "(3)") - 1)
            ElseIf InStr(LCase(gammeltfilnavn), " - kopi") > 0 Then
                filnavn = Mid(gammeltfilnavn, 1, InStr(LCase(gammeltfilnavn), " - kopi") - 1)
            End If

            If filnavn <> "" Then
                If My.Computer.FileSystem.FileExists(gammelfil & filnavn & gammelping) Then
                    ' Only a strictly larger original is kept; on equal sizes the original is
                    ' recycled and the copy takes its name.
                    If My.Computer.FileSystem.GetFileInfo(gammelfil & filnavn & gammelping).Length > My.Computer.FileSystem.GetFileInfo(fil).Length Then
                        FileIO.FileSystem.DeleteFile(fil, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                    Else
                        FileIO.FileSystem.DeleteFile(gammelfil & filnavn & gammelping, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                        My.Computer.FileSystem.RenameFile(fil, filnavn & gammelping)
                    End If
                Else
                    My.Computer.FileSystem.RenameFile(fil, filnavn & gammelping)
                End If
            End If
        Next

        For Each mappen In System.IO.Directory.GetDirectories(path) ' Gå gjennom undermappene til path. OBS ingen filter siden vi trenger å gå inn i alle undermappene
            If mappen <> Nothing Then
                slettdoble(mappen) ' Gå inn i mappen
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds .avi files with the same name, without extension, in different folders anywhere under
    ''' the root. ListBox1 holds every .avi kept so far, and each new file is compared with them
    ''' until a name matches. The smaller copy is deleted and leaves the list, or the new file on
    ''' equal sizes. Names containing "sample" are ignored.
    ''' </summary>
    Private Sub finndoble(ByVal path As String)
        On Error Resume Next

        For Each fil In System.IO.Directory.GetFiles(path)
            Dim gammeltfilnavn As String
            Dim gammelping As String
            Dim gammelfil As String

            gammeltfilnavn = fil
            gammelfil = fil
            If InStr(gammelfil, IO.Path.DirectorySeparatorChar) > 0 Then
                gammelfil = ReverseString(gammelfil)
                gammeltfilnavn = ReverseString(Mid(gammelfil, 1, InStr(gammelfil, IO.Path.DirectorySeparatorChar) - 1))
                gammelfil = ReverseString(Mid(gammelfil, InStr(gammelfil, IO.Path.DirectorySeparatorChar)))
            End If

            gammelping = ""
            If InStr(gammeltfilnavn, ".") > 0 Then
                gammeltfilnavn = ReverseString(gammeltfilnavn)
                gammelping = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, ".")))
                gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, ".") + 1))
            End If

            If LCase(gammelping) = ".avi" And InStr(LCase(gammeltfilnavn), "sample") <= 0 Then
                For i = 1 To ListBox1.Items.Count
                    Dim fil2 As String
                    Dim gammeltfilnavn2 As String
                    Dim gammelping2 As String
                    fil2 = ListBox1.Items(i - 1)
                    gammeltfilnavn2 = ListBox1.Items(i - 1)
                    If InStr(gammeltfilnavn2, IO.Path.DirectorySeparatorChar) > 0 Then
                        gammeltfilnavn2 = ReverseString(gammeltfilnavn2)
                        fil2 = ReverseString(Mid(gammeltfilnavn2, 1, InStr(gammeltfilnavn2, IO.Path.DirectorySeparatorChar) - 1))
                        gammeltfilnavn2 = ReverseString(Mid(gammeltfilnavn2, InStr(gammeltfilnavn2, IO.Path.DirectorySeparatorChar)))
                    End If
                    gammelping2 = ""
                    If InStr(fil2, ".") > 0 Then
                        fil2 = ReverseString(fil2)
                        gammelping2 = ReverseString(Mid(fil2, 1, InStr(fil2, ".")))
                        fil2 = ReverseString(Mid(fil2, InStr(fil2, ".") + 1))
                    End If

                    ' The base names must match, and the listed path must not be this very file.
                    If gammeltfilnavn = fil2 And fil <> ListBox1.Items(i - 1) Then
                        ' On equal sizes the listed copy stays and the new file is recycled. A
                        ' larger new file recycles the listed one, which is removed from the list;
                        ' Exit For is needed because the indexes after it have shifted.
                        If My.Computer.FileSystem.GetFileInfo(ListBox1.Items(i - 1)).Length >= My.Computer.FileSystem.GetFileInfo(fil).Length Then
                            FileIO.FileSystem.DeleteFile(fil, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                        Else
                            FileIO.FileSystem.DeleteFile(ListBox1.Items(i - 1), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                            ListBox1.Items.RemoveAt(i - 1)
                        End If
                        Exit For
                    End If
                Next
                ' Only a surviving file is listed, so a recycled new file is not compared with
                ' later ones.
                If My.Computer.FileSystem.FileExists(fil) Then ListBox1.Items.Add(fil)
            End If
        Next

        For Each mappen In System.IO.Directory.GetDirectories(path) ' Gå gjennom undermappene til path. OBS ingen filter siden vi trenger å gå inn i alle undermappene
            If mappen <> Nothing Then
                finndoble(mappen) ' Gå inn i mappen
            End If
        Next
    End Sub


    ''' <summary>
    ''' Asks for the target folder and gives its path a trailing separator, so that folder and file
    ''' names can be appended directly, then moves the .avi files under Label2's path into it.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        FolderBrowserDialog1.Description = "Velg en (tom) mappe du ønsker å sortere filmene dine i."
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        Dim nypath As String
        nypath = ReverseString(FolderBrowserDialog1.SelectedPath)
        If Mid(nypath, 1, 1) <> IO.Path.DirectorySeparatorChar Then
            nypath = IO.Path.DirectorySeparatorChar & nypath
        End If
        nypath = ReverseString(nypath)
        flyttfiler(Label2.Text, nypath)
        MsgBox("Ferdig", MsgBoxStyle.Information, "Film Ohoy")
    End Sub

    ''' <summary>
    ''' Moves each .avi under path into a subfolder of nypath named by the first character of the
    ''' file name, or '0-9' when that character converts to an Integer. 'Alien.avi' goes to nypath
    ''' &amp; 'A\' and '2012.avi' to nypath &amp; '0-9\'. Names starting with '$' or containing
    ''' 'sample' stay where they are. nypath must end with a separator. A failed move, for example
    ''' onto an existing name, is ignored and leaves the file in place.
    ''' </summary>
    Private Sub flyttfiler(ByVal path As String, ByVal nypath As String)
        Try
            For Each fil In System.IO.Directory.GetFiles(path)
                Dim gammeltfilnavn As String
                Dim gammelping As String
                Dim gammelfil As String
                Dim bokstavmappe As String
                gammeltfilnavn = fil
                gammelfil = fil
                If InStr(gammelfil, IO.Path.DirectorySeparatorChar) > 0 Then
                    gammelfil = ReverseString(gammelfil)
                    gammeltfilnavn = ReverseString(Mid(gammelfil, 1, InStr(gammelfil, IO.Path.DirectorySeparatorChar) - 1))
                    gammelfil = ReverseString(Mid(gammelfil, InStr(gammelfil, IO.Path.DirectorySeparatorChar)))
                End If
                gammelping = ""
                If InStr(gammeltfilnavn, ".") > 0 Then
                    gammeltfilnavn = ReverseString(gammeltfilnavn)
                    gammelping = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, ".")))
                    gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, ".") + 1))
                End If


                If LCase(gammelping) = ".avi" And Mid(gammeltfilnavn, 1, 1) <> "$" And InStr(LCase(gammeltfilnavn), "sample") < 1 Then


                    bokstavmappe = ""
                    Try
                        Dim siffer As Integer
                        siffer = Mid(gammeltfilnavn, 1, 1)
                        bokstavmappe = nypath & "0-9" & IO.Path.DirectorySeparatorChar
                    Catch ex As Exception
                        bokstavmappe = nypath & Mid(gammeltfilnavn, 1, 1) & IO.Path.DirectorySeparatorChar
                    End Try

                    Try
                        My.Computer.FileSystem.MoveFile(fil, bokstavmappe & gammeltfilnavn & gammelping)
                    Catch ex As Exception

                    End Try


                End If
            Next
        Catch ex As Exception
        End Try

        Try
            For Each mappen In System.IO.Directory.GetDirectories(path) ' Gå gjennom undermappene til path. OBS ingen filter siden vi trenger å gå inn i alle undermappene
                If path <> Nothing Then
                    flyttfiler(mappen, nypath) ' Gå inn i mappen
                End If
            Next
        Catch ex As Exception
        End Try

        Exit Sub
    End Sub

    ''' <summary>
    ''' Enumerates all top-level windows so the callback can set indub, returns what it found and
    ''' clears the flag, so each poll in Timer1_Tick starts from False.
    ''' </summary>
    Private Function dubtest() As Boolean
        EnumWindows(AddressOf fEnumWindowsCallBack, 0)
        dubtest = indub
        indub = False
    End Function

    ''' <summary>
    ''' Set by fEnumWindowsCallBack during an enumeration and cleared by dubtest after reading it.
    ''' </summary>
    Dim indub As Boolean = False

    ''' <summary>
    ''' Extracts the .avi entries of one archive with the archiver named by winrarfolder and
    ''' winrarfile, which must be set first by Form1_Load, Button1 or Button6. Archives under
    ''' 10,000,000 bytes are skipped, as is the case where the path built from gammelfil, the
    ''' archive's base name and '.avi' exists.
    ''' </summary>
    Private Sub unrar(ByVal fil As String)
        On Error Resume Next
        Dim hermetegn As String
        hermetegn = Label1.Text

        Dim Proc As New Process
        Dim ProcSI As New ProcessStartInfo

        ProcSI.WorkingDirectory = winrarfolder
        ProcSI.FileName = winrarfile

        Dim gammeltfilnavn As String
        Dim gammelping As String
        Dim gammelfil As String

        gammeltfilnavn = fil
        gammelfil = fil
        If InStr(gammelfil, IO.Path.DirectorySeparatorChar) > 0 Then
            gammelfil = ReverseString(gammelfil)
            gammeltfilnavn = ReverseString(Mid(gammelfil, 1, InStr(gammelfil, IO.Path.DirectorySeparatorChar) - 1))
            ' Unlike the other splits, +1 leaves the separator out, so gammelfil is the folder
            ' without a trailing separator, e.g. 'C:\M' for 'C:\M\a.rar'.
            gammelfil = ReverseString(Mid(gammelfil, InStr(gammelfil, IO.Path.DirectorySeparatorChar) + 1))
        End If

        gammelping = ""
        If InStr(gammeltfilnavn, ".") > 0 Then
            gammeltfilnavn = ReverseString(gammeltfilnavn)
            gammelping = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, ".")))
            gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, ".") + 1))
        End If

        If My.Computer.FileSystem.FileExists(gammelfil & gammeltfilnavn & ".avi") Or My.Computer.FileSystem.GetFileInfo(fil).Length < 10000000 Then
            Exit Sub
        End If
        ' The command line is ' x ', the archive path, the mask *.avi and gammelfil as target,
        ' with Label1's text placed around both paths.
        ProcSI.Arguments = " x " & hermetegn & fil & hermetegn & " *.avi  " & hermetegn & gammelfil & hermetegn

        Proc.StartInfo = ProcSI
        Proc.Start()
        ' Waiting here keeps extraction sequential, so unrar_all's later steps see the extracted
        ' files before they run.
        Proc.WaitForExit()
        Proc.Dispose()
    End Sub

    ''' <summary>
    ''' Current step of the Timer1_Tick state machine, 1 to 11; listindex is the row of ListBox1 and
    ''' ListBox2 being processed.
    ''' </summary>
    Dim timermode As Integer
    Dim listindex As Integer
    ''' <summary>
    ''' Drives the external program one step per tick. The timer is disabled on entry and enabled
    ''' again at the end, so no tick fires while a step runs; the interval is reset to 1000 ms and a
    ''' step may change it. Steps 1 to 4 start the program and type the first file's path, 5 and 8
    ''' press Enter until the progress marker shows, 6 and 7 add the second file, 9 and 10 type the
    ''' output path, and 11 waits for the end and checks the result.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Timer1.Interval = 1000
        Dim filen As String
        ' Both lists are read at listindex on every tick, so they must stay filled and in step
        ' while the timer runs.
        filen = ListBox1.Items(listindex)
        Dim filen2 As String
        filen2 = ListBox2.Items(listindex)

        Select Case timermode
            Case 1
                ' The program gets 2000 ms to open before the first keys are sent.
                Process.Start(virtualdubpath)
                timermode = 2
                Timer1.Interval = 2000
            Case 2
                ' Opens the Alt+V menu and picks the entry five Down presses further; the next
                ' step follows 200 ms later.
                SendKeys.SendWait("%V")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{ENTER}")
                timermode = 3
                Timer1.Interval = 200
            Case 3
                ' Alt+F and Enter pick the Alt+F menu's first entry; step 4 types into the dialog
                ' it is expected to open.
                SendKeys.SendWait("%F")
                SendKeys.SendWait("{ENTER}")
                Timer1.Interval = 200
                timermode = 4
            Case 4
                ' sendkeyfix escapes characters that SendKeys would read as commands. If the file
                ' is gone, the program is closed and the run starts again with the first pair.
                If My.Computer.FileSystem.FileExists(filen) Then
                    SendKeys.SendWait(sendkeyfix(filen))
                    SendKeys.SendWait("{ENTER}")
                    Timer1.Interval = 200
                    timermode = 5
                Else
                    kill()
                    listindex = 0
                    timermode = 1
                End If
            Case 5
                SendKeys.SendWait("{ENTER}")
                ' The step repeats every 200 ms, pressing Enter each time, until a window title
                ' shows the progress marker; then the Alt+F menu's second entry is chosen and step
                ' 6 follows.
                If dubtest() = True Then
                    SendKeys.SendWait("%F")
                    SendKeys.SendWait("{DOWN}")
                    SendKeys.SendWait("{ENTER}")
                    timermode = 6
                End If
                Timer1.Interval = 200
            Case 6
                ' Picks the Alt+F menu's third entry; step 7 types the second file's path into the
                ' dialog.
                SendKeys.SendWait("%F")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{ENTER}")
                timermode = 7
                Timer1.Interval = 200
            Case 7
                If My.Computer.FileSystem.FileExists(filen2) Then
                    SendKeys.SendWait(sendkeyfix(filen2))
                    SendKeys.SendWait("{ENTER}")
                    Timer1.Interval = 200
                    timermode = 8
                Else
                    kill()
                    listindex = 0
                    timermode = 1
                End If
            Case 8
                SendKeys.SendWait("{ENTER}")
                If dubtest() = True Then
                    SendKeys.SendWait("%F")
                    SendKeys.SendWait("{DOWN}")
                    SendKeys.SendWait("{ENTER}")
                    timermode = 9
                End If
                Timer1.Interval = 200
            Case 9
                ' Picks the entry seven Down presses into the Alt+F menu; step 10 types the output
                ' path.
                SendKeys.SendWait("%F")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{DOWN}")
                SendKeys.SendWait("{ENTER}")
                Timer1.Interval = 200
                timermode = 10
            Case 10
                ' nyfilpath keeps the output path for step 11. This step leaves the interval at
                ' the 1000 ms set on entry, so step 11 polls once a second.
                nyfilpath = nypath(filen)
                SendKeys.SendWait(sendkeyfix(nyfilpath))
                SendKeys.SendWait("{ENTER}")
                timermode = 11
            Case 11
                ' Once no window shows the progress marker, the program is closed. The output is
                ' kept only when it reaches 90 percent of both inputs together, and then the
                ' inputs are recycled; otherwise the output is recycled and the inputs stay. With
                ' inputs of 700,000,000 and 690,000,000 bytes, the bar is 1,251,000,000 bytes.
                If dubtest() = False Then
                    kill()
                    If My.Computer.FileSystem.GetFileInfo(nyfilpath).Length >= (My.Computer.FileSystem.GetFileInfo(filen).Length * 0.9) + (My.Computer.FileSystem.GetFileInfo(filen2).Length * 0.9) Then
                        FileIO.FileSystem.DeleteFile(filen, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                        FileIO.FileSystem.DeleteFile(filen2, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                    Else
                        FileIO.FileSystem.DeleteFile(nyfilpath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                    End If

                    ' Moves to the next pair after 500 ms, or finishes. When Button6 set runall,
                    ' finishing runs the duplicate removal and the move into the target folder and
                    ' then looks for pairs there; runall is cleared before the timer restarts, so
                    ' that second round ends with the closing message.
                    If ListBox1.Items.Count > listindex + 1 Then
                        timermode = 1
                        listindex = listindex + 1
                        Timer1.Interval = 500
                    Else
                        Timer1.Enabled = False
                        ' This local hides the nypath function inside the block. It is rebuilt
                        ' from the dialog's last chosen folder with a trailing separator.
                        Dim nypath As String
                        nypath = ReverseString(FolderBrowserDialog1.SelectedPath)
                        If Mid(nypath, 1, 1) <> IO.Path.DirectorySeparatorChar Then
                            nypath = IO.Path.DirectorySeparatorChar & nypath
                        End If
                        nypath = ReverseString(nypath)
                        If runall = True Then
                            ListBox1.Items.Clear()
                            slettdoble(Label2.Text)
                            finndoble(Label2.Text)
                            flyttfiler(Label2.Text, nypath)
                            ListBox1.Items.Clear()
                            ListBox2.Items.Clear()
                            listdelvise(nypath)
                            runall = False
                            If ListBox1.Items.Count > 0 Then
                                Timer1.Enabled = True
                                listindex = 0
                                timermode = 1
                                Exit Sub
                            End If
                        End If
                        MsgBox("Ferdig", MsgBoxStyle.Information, "Film Ohoy")
                        Exit Sub
                    End If
                End If
        End Select
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds the output path from a pair's first file: the same folder and extension, with the
    ''' base cut before ' cd', ' disc' or ' part ' as in listdelvise. 'C:\M\Alien Part - 1.avi'
    ''' gives 'C:\M\Alien.avi'. If that exists, '(1)' is appended until the name is free, giving
    ''' 'Alien(1).avi' and then 'Alien(1)(1).avi'. Without a marker the base is empty, and the
    ''' result is the folder plus the extension alone.
    ''' </summary>
    Private Function nypath(ByVal file As String) As String
        Dim gammeltfilnavn As String
        Dim onedotvekk As String
        onedotvekk = file
        gammeltfilnavn = file
        If InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) > 0 Then
            gammeltfilnavn = ReverseString(gammeltfilnavn)
            onedotvekk = ReverseString(Mid(gammeltfilnavn, 1, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar) - 1))
            gammeltfilnavn = ReverseString(Mid(gammeltfilnavn, InStr(gammeltfilnavn, IO.Path.DirectorySeparatorChar)))
        End If
        Dim nyping As String
        nyping = ""
        If InStr(onedotvekk, ".") > 0 Then
            onedotvekk = ReverseString(onedotvekk)
            nyping = ReverseString(Mid(onedotvekk, 1, InStr(onedotvekk, ".")))
            onedotvekk = ReverseString(Mid(onedotvekk, InStr(onedotvekk, ".") + 1))
        End If
        Dim nybase As String
        nybase = ""
        If InStr(LCase(onedotvekk), " cd") > 0 Then
            nybase = Mid(onedotvekk, 1, InStr(LCase(onedotvekk), " cd") - 1)
        Else
            If InStr(LCase(onedotvekk), " disc") > 0 Then
                nybase = Mid(onedotvekk, 1, InStr(LCase(onedotvekk), " disc") - 1)
            Else
                If InStr(LCase(onedotvekk), " part ") > 0 Then
                    nybase = Mid(onedotvekk, 1, InStr(LCase(onedotvekk), " part ") - 1)
                End If
            End If
        End If
        Do While My.Computer.FileSystem.FileExists(gammeltfilnavn & nybase & nyping)
            nybase = nybase & "(1)"
        Loop
        Return gammeltfilnavn & nybase & nyping
    End Function

    ''' <summary>
    ''' Kills each process whose main window title starts with the same program name the window
    ''' check looks for, so the program is closed whatever state it is in.
    ''' </summary>
    Private Sub kill()
        For Each x As Process In System.Diagnostics.Process.GetProcesses
            Dim tekst As String
            tekst = Mid(x.MainWindowTitle, 1, Len("VirtualDub"))
            If tekst = "VirtualDub" Then
                x.Kill()
            End If
        Next

    End Sub


    ''' <summary>
    ''' SendKeys reads "(" and ")" as grouping characters, so each is wrapped in braces to be typed
    ''' literally. "Movie (1).avi" becomes "Movie {(}1{)}.avi". "+", "^", "%", "~", braces and square
    ''' brackets mean keys of their own and are wrapped first, so "A+B" becomes "A{+}B".
    ''' </summary>
    Private Function sendkeyfix(ByVal tekst As String) As String
        Dim tegnene As String = ""
        For Each tegn As Char In tekst
            If InStr("+^%~{}[]", tegn) > 0 Then
                tegnene = tegnene & "{" & tegn & "}"
            Else
                tegnene = tegnene & tegn
            End If
        Next
        tekst = tegnene
        If InStr(tekst, "(") > 0 Then
            Dim after As String
            Dim teksten() As String
            ' Splitting on '(' and joining every piece behind '{(}', then dropping the first three
            ' characters, puts '{(}' only between pieces: 'a(b' gives '{(}a{(}b' and then 'a{(}b'.
            ' The closing pass below does the same for ')', and the braces added here contain no
            ' ')', so they are left as they are.
            teksten = tekst.Split("(")
            Dim i As Integer
            For i = 1 To teksten.Length
                after = after & "{(}" & teksten(i - 1)
            Next
            tekst = Mid(after, 4)
        End If
        If InStr(tekst, ")") > 0 Then
            Dim after As String
            Dim teksten() As String
            teksten = tekst.Split(")")
            Dim i As Integer
            For i = 1 To teksten.Length
                after = after & "{)}" & teksten(i - 1)
            Next
            tekst = Mid(after, 4)
        End If
        Return tekst
    End Function
    ''' <summary>
    ''' Full path of the external program. Form1_Load sets it when the program lies in the current
    ''' directory; otherwise Button3 or Button6 asks for it.
    ''' </summary>
    Dim virtualdubpath As String
    ''' <summary>
    ''' Folder and executable name of the archiver used by unrar. Form1_Load fills them from two
    ''' fixed locations, and Button1 or Button6 asks while they are still empty.
    ''' </summary>
    Dim winrarfolder As String
    Dim winrarfile As String
    ''' <summary>
    ''' Output path of the current pair, kept from step 10 to step 11.
    ''' </summary>
    Dim nyfilpath As String
    ''' <summary>
    ''' Set by Button6 so that Timer1_Tick, after the last pair, goes on with duplicate removal,
    ''' moving and a second pairing round.
    ''' </summary>
    Dim runall As Boolean = False
    ''' <summary>
    ''' Looks for the archiver and the external program in fixed places, so later buttons need not
    ''' ask, and then asks for the film folder. Label2 keeps the chosen path as the root for every
    ''' stage.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If neither fixed location holds the archiver, winrarfolder stays empty and Button1 or
        ' Button6 asks for it.
        If My.Computer.FileSystem.FileExists(My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\winrar\winrar.exe") Then
            winrarfolder = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\winrar"
            winrarfile = "winrar.exe"
        Else
            If My.Computer.FileSystem.FileExists("c:\Program Files (x86)\winrar\winrar.exe") Then
                winrarfolder = "c:\Program Files (x86)\winrar"
                winrarfile = "winrar.exe"
            End If
        End If
        Dim tilleggsstring As String

        ' The current directory gets a trailing separator, checked on the first character of its
        ' reverse, so the program's file name can be appended directly.
        tilleggsstring = My.Computer.FileSystem.CurrentDirectory
        tilleggsstring = ReverseString(tilleggsstring)
        If Mid(tilleggsstring, 1, 1) <> IO.Path.DirectorySeparatorChar Then
            tilleggsstring = IO.Path.DirectorySeparatorChar & tilleggsstring
        End If
        tilleggsstring = ReverseString(tilleggsstring)
        If My.Computer.FileSystem.FileExists(tilleggsstring & "VirtualDub.exe") Then
            virtualdubpath = tilleggsstring & "VirtualDub.exe"
        End If


        FolderBrowserDialog1.Description = "Velg en mappe du har filmer i. Du kan også velge en hovedmappe som inneholder undermapper med filmer. INGEN ENDRINGER VIL BLI GJORT NÅ!"
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            ' Close does not end this method, so Label2 is still assigned afterwards.
            Close()
        End If
        Label2.Text = FolderBrowserDialog1.SelectedPath

    End Sub

    ''' <summary>
    ''' Runs every stage in order. It asks for anything missing (archiver, external program, target
    ''' folder), then extracts, renames and lists pairs. With pairs, the timer takes over and,
    ''' because runall is set, finishes the remaining stages itself. Without pairs, duplicate
    ''' removal and the move run here, followed by pairing in the target folder.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        MsgBox("Deler av denne funksjonen er et rent 'sendkey' script. Det er derfor meget viktig at du ikke bruker maskinen intill scriptet er ferdig.", MsgBoxStyle.Exclamation, "Viktig!")
        If winrarfolder = "" Then
            OpenFileDialog1.FileName = "winrar.exe"
            OpenFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.ProgramFiles
            If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            Dim winrarsti As String
            Dim winrarfil As String
            winrarsti = OpenFileDialog1.FileName
            winrarfil = OpenFileDialog1.FileName
            If InStr(winrarsti, IO.Path.DirectorySeparatorChar) > 0 Then
                winrarsti = ReverseString(winrarsti)
                winrarfil = ReverseString(Mid(winrarsti, 1, InStr(winrarsti, IO.Path.DirectorySeparatorChar) - 1))
                winrarsti = ReverseString(Mid(winrarsti, InStr(winrarsti, IO.Path.DirectorySeparatorChar)))
            End If

            Dim onedotvekk As String
            onedotvekk = winrarfil
            Dim nyttfilnavn As String
            nyttfilnavn = ""
            If InStr(onedotvekk, ".") > 0 Then
                onedotvekk = ReverseString(onedotvekk)
                nyttfilnavn = ReverseString(Mid(onedotvekk, 1, InStr(onedotvekk, ".")))
                onedotvekk = ReverseString(Mid(onedotvekk, InStr(onedotvekk, ".") + 1))
            End If

            If Len(winrarsti) <> 3 Then
                winrarsti = ReverseString(winrarsti)
                If Mid(winrarsti, 1, 1) = IO.Path.DirectorySeparatorChar Then
                    winrarsti = Mid(winrarsti, 2)
                End If
                winrarsti = ReverseString(winrarsti)
            End If
            winrarfolder = winrarsti
            winrarfile = onedotvekk & nyttfilnavn
        End If

        If virtualdubpath = "" Then
            OpenFileDialog1.FileName = "VirtualDub.exe"
            OpenFileDialog1.InitialDirectory = My.Computer.FileSystem.CurrentDirectory
            If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            virtualdubpath = OpenFileDialog1.FileName
        End If
        Dim nypath As String
        FolderBrowserDialog1.Description = "Velg en (tom) mappe du ønsker å sortere filmene dine i."
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        runall = True
        nypath = ReverseString(FolderBrowserDialog1.SelectedPath)
        If Mid(nypath, 1, 1) <> IO.Path.DirectorySeparatorChar Then
            nypath = IO.Path.DirectorySeparatorChar & nypath
        End If
        nypath = ReverseString(nypath)


        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        ' The lists are cleared before each stage because unrarnamefix, wrongnamefix and
        ' listdelvise leave entries in them.
        unrar_all(Label2.Text)
        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        rename(Label2.Text)
        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        listdelvise(Label2.Text)
        If ListBox1.Items.Count > 0 Then
            Timer1.Enabled = True
            listindex = 0
            timermode = 1
            runall = True
        Else
            ListBox1.Items.Clear()
            slettdoble(Label2.Text)
            finndoble(Label2.Text)
            ' In this branch the timer, if started, still has runall set, so after the last pair
            ' the duplicate removal, the move and the pairing run once more before the closing
            ' message.
            flyttfiler(Label2.Text, nypath)
            ListBox1.Items.Clear()
            ListBox2.Items.Clear()
            listdelvise(nypath)
            If ListBox1.Items.Count > 0 Then
                Timer1.Enabled = True
                listindex = 0
                timermode = 1
                Exit Sub
            Else

                MsgBox("Ferdig", MsgBoxStyle.Information, "Film Ohoy")
                runall = False
            End If
        End If
    End Sub


End Class
