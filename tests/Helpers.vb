<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests work on a new Form1 and on files made in a new temporary folder. Form1's buttons end
''' in MsgBox, so most tests call the methods that the buttons call.
''' </summary>
Module Helpers

    Function Kall(ByVal form As Form1, ByVal navn As String, ByVal ParamArray args() As Object) As Object
        Return GetType(Form1).GetMethod(navn, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
    End Function

    Function Felt(ByVal navn As String) As FieldInfo
        Return GetType(Form1).GetField(navn, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    Function NyRot() As String
        Dim rot As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(rot)
        Return rot
    End Function

    Sub Lag(ByVal fil As String, Optional ByVal størrelse As Integer = 1)
        Directory.CreateDirectory(Path.GetDirectoryName(fil))
        File.WriteAllBytes(fil, New Byte(størrelse - 1) {})
    End Sub

    ''' <summary>
    ''' Clicks the buttons named knapper in the dialogs that open over Form1, as a user would: one
    ''' dialog each in turn, and the last name in every dialog after, until the timer is stopped.
    ''' </summary>
    Function Svar(ByVal ParamArray knapper() As String) As Timer
        Dim t As New Timer With {.Interval = 200}
        Dim neste As Integer = 0
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   For Each c As Control In f.Controls
                                       If Not TypeOf f Is Form1 AndAlso TypeOf c Is Button AndAlso c.Text = knapper(Math.Min(neste, knapper.Length - 1)) Then
                                           neste += 1
                                           CType(c, Button).PerformClick()
                                           Exit Sub
                                       End If
                                   Next
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

End Module
