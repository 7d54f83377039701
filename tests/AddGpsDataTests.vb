''' <summary>
''' Runs Add GPS Data from start to finish. Each test builds a fresh job folder with MakeJob, starts
''' the form, fills the path boxes through Run and gets back the text of the message box that
''' ClickForMessage closed. Results are read from the waypoints listed in ListBox1 and from the
''' sorted file names in src and dst. Files named after a waypoint (GC1AAA_1.jpg, GC1BBB.jpg) are
''' expected to be tagged, while OTHER.jpg keeps the bytes of camera.jpg. One test calls the
''' non-public TRATPut through reflection.
''' </summary>
Public Class AddGpsDataTests
    Inherits FormTest

    ''' <summary>Fills in the job's paths (the destination only with separate folders) and runs Add GPS Data.</summary>
    Private Function Run(form As Form1, job As String, waypoints As String, Optional dest As String = "dst") As String
        form.TextBox1.Text = Path.Combine(job, waypoints)
        form.TextBox2.Text = Path.Combine(job, "src")
        ' TextBox3 is disabled when CheckBox1 (separate folders) is unchecked, and then the
        ' destination follows the source path instead of being typed here.
        If form.TextBox3.Enabled Then form.TextBox3.Text = Path.Combine(job, dest)
        ' The result is Nothing if no message box was caught while Button4 ran.
        Return ClickForMessage(form.Button4)
    End Function

    <Fact>
    Sub GpxRunTagsMatchingFilesIntoTheDestination()
        Dim job = MakeJob()
        Dim form = StartForm()
        Assert.Equal("Processing Complete.", Run(form, job, "wp.gpx"))
        ' Each entry pairs a waypoint name with the lat and lon attributes taken straight from
        ' wp.gpx.
        Assert.Equal({"GC1AAA   47.123456  -122.5", "GC1BBB  -33.75   151.25"}, form.ListBox1.Items.Cast(Of String)())
        Assert.Equal({"GC1AAA_1.jpg", "GC1AAA_2.jpg", "GC1BBB.jpg"}, FileNames(Path.Combine(job, "dst")))
        ' CheckBox2 is unchecked by default, so the tagged copies go to dst and every source file
        ' stays in src.
        Assert.Equal({"GC1AAA_1.jpg", "GC1AAA_2.jpg", "GC1BBB.jpg", "OTHER.jpg"}, FileNames(Path.Combine(job, "src")))
        Assert.Equal(File.ReadAllBytes("camera.jpg"), File.ReadAllBytes(Path.Combine(job, "src", "OTHER.jpg")))
        form.Close()
    End Sub

    <Fact>
    Sub DeleteSourceAndSingleFolderRunsReplaceTheSources()
        Dim job = MakeJob()
        Dim form = StartForm()
        ' Checking CheckBox2 deletes the source of each tagged file, which leaves only OTHER.jpg
        ' in src.
        form.CheckBox2.Checked = True
        Assert.Equal("Processing Complete.", Run(form, job, "wp.gpx"))
        Assert.Equal({"GC1AAA_1.jpg", "GC1AAA_2.jpg", "GC1BBB.jpg"}, FileNames(Path.Combine(job, "dst")))
        Assert.Equal({"OTHER.jpg"}, FileNames(Path.Combine(job, "src")))

        ' A matching file that is no image is reported and kept, and the run goes on.
        job = MakeJob()
        File.WriteAllText(Path.Combine(job, "src", "GC1AAA_bad.jpg"), "not a picture")
        ' With one folder the destination follows src, so tagged files replace their sources there
        ' and dst stays empty.
        form.CheckBox1.Checked = False
        Assert.Equal("Processing Complete.", Run(form, job, "wp.gpx"))
        Assert.Equal({"GC1AAA_1.jpg", "GC1AAA_2.jpg", "GC1AAA_bad.jpg", "GC1BBB.jpg", "OTHER.jpg"}, FileNames(Path.Combine(job, "src")))
        Assert.Equal("not a picture", File.ReadAllText(Path.Combine(job, "src", "GC1AAA_bad.jpg")))
        ' GC1BBB.jpg was rewritten in place, so its bytes no longer match camera.jpg.
        Assert.NotEqual(File.ReadAllBytes("camera.jpg"), File.ReadAllBytes(Path.Combine(job, "src", "GC1BBB.jpg")))
        Assert.Empty(FileNames(Path.Combine(job, "dst")))
        form.Close()
    End Sub

    <Fact>
    Sub MissingPathsStopBeforeAnythingIsWritten()
        Dim job = MakeJob()
        Dim form = StartForm()
        Assert.EndsWith("wp.txt' not found.", Run(form, job, "wp.txt"))
        Assert.StartsWith("Destination directory - ", Run(form, job, "wp.gpx", dest:="none"))
        form.TextBox2.Text = Path.Combine(job, "none")
        ' TextBox3 still names the missing none folder from the last Run, so getting the source
        ' message shows that the source is checked before the destination.
        Assert.StartsWith("Source directory - ", ClickForMessage(form.Button4))
        form.TextBox2.Text = ""
        ' This empty-field message wins even though the destination is still missing, so emptiness
        ' is checked before existence.
        Assert.Equal("GPXPath File, Source Path & Destination Path are ALL required", ClickForMessage(form.Button4))
        Assert.Empty(FileNames(Path.Combine(job, "dst")))
        Assert.Equal(0, form.ListBox1.Items.Count)
        form.Close()
    End Sub

    <Fact>
    Sub LocFileChosenAfterStartIsReadAsLoc()
        Dim job = MakeJob()
        Dim form = StartForm()
        ' For a .loc file, names come from the id attribute and coordinates from the coord
        ' element, not from the CDATA text.
        Assert.Equal("Processing Complete.", Run(form, job, "wp.loc"))
        Assert.Equal({"GC1AAA   10.5   20.25", "GC1BBB  -1.5  -2.75"}, form.ListBox1.Items.Cast(Of String)())
        Assert.Equal({"GC1AAA_1.jpg", "GC1AAA_2.jpg", "GC1BBB.jpg"}, FileNames(Path.Combine(job, "dst")))

        Run(form, job, "wp.gpx")
        ' The list is replaced rather than appended, and the .gpx file is parsed as GPX again
        ' after the .loc run.
        Assert.Equal("GC1AAA   47.123456  -122.5", form.ListBox1.Items(0))
        form.Close()
    End Sub

    <Fact>
    Sub TRATPutWritesDegreesMinutesAndSecondsAsRationals()
        Dim form As New Form1()
        ' TRATPut is a non-public instance method, so it is found by reflection and invoked with a
        ' boxed Double.
        Dim tratPut = GetType(Form1).GetMethod("TRATPut", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' 47.123456 = 47° 7' 24.4416", seconds over 2500
        Assert.Equal(New Byte() {47, 0, 0, 0, 1, 0, 0, 0, 7, 0, 0, 0, 1, 0, 0, 0, &HB0, &HEE, 0, 0, &HC4, 9, 0, 0},
                     CType(tratPut.Invoke(form, {47.123456}), Byte()))
        ' 12.5125 = 12° 30' 45", whole seconds over 1
        Assert.Equal(New Byte() {12, 0, 0, 0, 1, 0, 0, 0, 30, 0, 0, 0, 1, 0, 0, 0, 45, 0, 0, 0, 1, 0, 0, 0},
                     CType(tratPut.Invoke(form, {12.5125}), Byte()))
    End Sub
End Class
