''' <summary>
''' Checks Form1's defaults at startup, how its settings persist in GPSAdd.ini, and how
''' spoilersync.ini overrides the paths. FormTest deletes both INI files before and after each test,
''' so each test starts from defaults. Settings are saved when the form closes and read by the next
''' StartForm, so the tests close and reopen the form to see what persisted.
''' </summary>
Public Class Form1Tests
    Inherits FormTest

    <Fact>
    Sub StartShowsForm1WithItsDefaults()
        Dim app As New Global.WindowsApplication1.My.MyApplication()
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' OnCreateMainForm is a non-public member of the application class, so it is invoked by
        ' reflection to create the main form the way program startup does.
        app.GetType().GetMethod("OnCreateMainForm", flags).Invoke(app, Nothing)
        Dim form As Form1 = app.GetType().GetProperty("MainForm", flags).GetValue(app)
        form.Show()
        Application.DoEvents()

        Assert.Equal("GPS Add - " & Application.ProductVersion, form.Text)
        Assert.NotNull(form.Icon)
        Assert.True(form.CheckBox1.Checked)
        Assert.True(form.CheckBox5.Checked)
        Assert.False(form.CheckBox3.Checked)
        Assert.True(form.TextBox1.Enabled And form.TextBox2.Enabled And form.TextBox3.Enabled)
        form.Close()
    End Sub

    <Fact>
    Sub SettingsAreSavedOnCloseAndRestoredAtStart()
        Dim form = StartForm()
        form.TextBox1.Text = "/w/a.gpx"
        form.TextBox2.Text = "/w/src"
        form.TextBox3.Text = "/w/dst"
        form.CheckBox2.Checked = True
        form.CheckBox5.Checked = False
        form.Close()

        form = StartForm()
        Assert.Equal({"/w/a.gpx", "/w/src", "/w/dst"}, {form.TextBox1.Text, form.TextBox2.Text, form.TextBox3.Text})
        Assert.True(form.CheckBox2.Checked)
        Assert.False(form.CheckBox5.Checked)
        ' Unchecked before closing so that the next start restores single-folder mode.
        form.CheckBox1.Checked = False
        form.Close()

        ' without separate folders the destination is not saved and follows the source
        form = StartForm()
        Assert.False(form.CheckBox1.Checked)
        Assert.False(form.TextBox3.Enabled Or form.CheckBox2.Enabled)
        Assert.Equal("/w/src", form.TextBox3.Text)
        form.Close()
    End Sub

    <Fact>
    Sub SpoilerSyncPathsReplaceTheOwnOnesWhileChecked()
        ' Both files sit in the program's folder; the spaces around "=" and UseDiffFolders=0 test
        ' that the keys are still read and that TextBox3 follows the source.
        File.WriteAllText(ProgramFile("spoilersync.ini"), "[Settings]" & vbCrLf & "Spoilerfolder=/s/folder" & vbCrLf & "Waypointfile=/s/wp.gpx" & vbCrLf)
        File.WriteAllText(ProgramFile("GPSAdd.ini"), "[settings]" & vbCrLf & "Waypointfile = /own/wp.gpx" & vbCrLf & "SourcePath=/own/src" & vbCrLf & "UseDiffFolders=0" & vbCrLf)
        Dim form = StartForm()
        Assert.Equal({"/own/wp.gpx", "/own/src", "/own/src"}, {form.TextBox1.Text, form.TextBox2.Text, form.TextBox3.Text})

        form.CheckBox3.Checked = True
        form.CheckBox4.Checked = True
        ' With both boxes checked, the paths from spoilersync.ini replace the own ones, and the
        ' destination still follows the new source.
        Assert.Equal({"/s/wp.gpx", "/s/folder", "/s/folder"}, {form.TextBox1.Text, form.TextBox2.Text, form.TextBox3.Text})
        Assert.False(form.TextBox1.Enabled Or form.TextBox2.Enabled)
        form.Close()

        ' The checked state persists across restarts, and the spoiler paths are read again at
        ' start.
        form = StartForm()
        Assert.True(form.CheckBox3.Checked And form.CheckBox4.Checked)
        Assert.Equal({"/s/wp.gpx", "/s/folder"}, {form.TextBox1.Text, form.TextBox2.Text})
        Assert.False(form.TextBox1.Enabled Or form.TextBox2.Enabled)

        form.CheckBox3.Checked = False
        form.CheckBox4.Checked = False
        ' The own paths come back after unchecking, so the spoiler paths shown while checked were
        ' not saved over them on close.
        Assert.Equal({"/own/wp.gpx", "/own/src", "/own/src"}, {form.TextBox1.Text, form.TextBox2.Text, form.TextBox3.Text})
        Assert.True(form.TextBox1.Enabled And form.TextBox2.Enabled)
        form.Close()
    End Sub
End Class
