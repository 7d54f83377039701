''' <summary>
''' Starts Form1 as the program does and answers its message boxes. Each test begins and ends
''' without the INI files in the program's folder (under a test, the test host's folder).
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Sub New()
        Dispose()
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        File.Delete(ProgramFile("GPSAdd.ini"))
        File.Delete(ProgramFile("spoilersync.ini"))
    End Sub

    Shared Function ProgramFile(name As String) As String
        Return Path.Combine(Application.StartupPath, name)
    End Function

    Shared Function StartForm() As Form1
        Dim form As New Form1()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Clicks the button, closes the message box it opens and returns its text.</summary>
    Shared Function ClickForMessage(button As Button) As String
        Dim message As String = Nothing
        Using timer As New Timer() With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    For Each open As Form In Application.OpenForms
                        If open.GetType().Name = "MessageBoxForm" Then
                            message = open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(open)
                            open.Close()
                            Exit For
                        End If
                    Next
                End Sub
            timer.Start()
            button.PerformClick()
        End Using
        Return message
    End Function

    ''' <summary>
    ''' A new folder with src/ holding GC1AAA_1.jpg, GC1AAA_2.jpg, GC1BBB.jpg and OTHER.jpg (each a
    ''' camera JPEG with one EXIF tag), an empty dst/, wp.gpx and wp.loc naming GC1AAA and GC1BBB.
    ''' </summary>
    Shared Function MakeJob() As String
        Dim root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(root, "src"))
        Directory.CreateDirectory(Path.Combine(root, "dst"))
        For Each name In {"GC1AAA_1", "GC1AAA_2", "GC1BBB", "OTHER"}
            File.Copy("camera.jpg", Path.Combine(root, "src", name & ".jpg"))
        Next
        File.WriteAllText(Path.Combine(root, "wp.gpx"),
            "<gpx><wpt lat=""47.123456"" lon=""-122.5""><name>GC1AAA</name></wpt>" &
            "<wpt lat=""-33.75"" lon=""151.25""><name>GC1BBB</name></wpt></gpx>")
        File.WriteAllText(Path.Combine(root, "wp.loc"),
            "<loc><waypoint><name id=""GC1AAA""><![CDATA[One]]></name><coord lat=""10.5"" lon=""20.25""/></waypoint>" &
            "<waypoint><name id=""GC1BBB""><![CDATA[Two]]></name><coord lat=""-1.5"" lon=""-2.75""/></waypoint></loc>")
        Return root
    End Function

    Shared Function FileNames(folder As String) As String()
        Return Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function
End Class
