Imports System.IO

Public Class Form1
    ''' <summary>
    ''' The upper bound of GPSData, whose indices 1..5000 hold the waypoints.
    ''' </summary>
    Private Const MaxWaypoint As Integer = 5000

    Public Structure GPXInfo    'structure of data to be read from the GPX file
        Dim Name As String
        Dim Lat As Double
        Dim Lon As Double
    End Structure

    Private SpoilerWaypoint As String
    Private SpoilerFolder As String
    Private GPSAddWaypoint As String
    Private GPSAddSourceFolder As String
    Private GPSAddDestFolder As String

    Private SourcePath As String        'Folder where source images are located
    Private DestPath As String          'Folder where the resulting images will be saved
    Private GPXPath As String           'GPX file containing the waypoints

    ''' <summary>
    ''' The bounds are 0 To MaxWaypoint. Slot 0 is never filled, and readers use 1..GPSDataCnt.
    ''' </summary>
    Dim GPSData(MaxWaypoint) As GPXInfo 'data read from GPX file
    Public GPSDataCnt As Integer        'qty of items in GPS data (starts at 1)

    Private LocFile As Boolean          '*.loc file being used

    ''' <summary>
    ''' Declare Unicode binds the W entry points. nSize is in characters, including the terminating
    ''' null.
    ''' </summary>
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Returns the key's value or DefaultValue from a 1024-character buffer, so longer values come
    ''' back cut short. It returns "" when nothing is copied.
    ''' </summary>
    Function INIRead(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String, _
    ByVal DefaultValue As String) As String
        Dim sSP As String, iLength As Integer
        Dim ReturnValue As String

        sSP = Space(1024)
        iLength = GetPrivateProfileString(SectionName, KeyName, DefaultValue, sSP, sSP.Length, INIPath)
        ' iLength counts the characters copied without the null, so Substring drops the padding
        ' spaces.
        If iLength > 0 Then ReturnValue = sSP.Substring(0, iLength) Else ReturnValue = ""
        Return (ReturnValue)
    End Function


    ''' <summary>
    ''' Windows creates the INI file and section when they do not exist. The return value is not
    ''' checked.
    ''' </summary>
    Sub INIWrite(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String,
    ByVal TheValue As String)
        WritePrivateProfileString(SectionName, KeyName, TheValue, INIPath)
    End Sub


    Private Sub Form1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        SaveSettings()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim inifp As String
        Dim s As String


        Text = "GPS Add - " & Application.ProductVersion

        'setup "Spoiler Sync" defaults
        SpoilerFolder = ""
        SpoilerWaypoint = ""
        GPSAddSourceFolder = ""
        GPSAddDestFolder = ""
        GPSAddWaypoint = ""

        ' Only the other tool's folder and waypoint file are read from this file. It is never
        ' written.
        inifp = Application.StartupPath & "\spoilersync.ini"
        If My.Computer.FileSystem.FileExists(inifp) = True Then
            SpoilerFolder = INIRead(inifp, "Settings", "Spoilerfolder", "")
            SpoilerWaypoint = INIRead(inifp, "Settings", "Waypointfile", "")
        End If

        'read ini to recover settings, if it exists
        inifp = Application.StartupPath & "\GPSAdd.ini"
        If My.Computer.FileSystem.FileExists(inifp) = True Then
            GPSAddSourceFolder = INIRead(inifp, "Settings", "SourcePath", "")
            GPSAddDestFolder = INIRead(inifp, "Settings", "DestPath", "")
            GPSAddWaypoint = INIRead(inifp, "Settings", "Waypointfile", "")

            'checkboxes
            s = INIRead(inifp, "Settings", "UseWaypointfile", "0")
            If s = "1" Then
                CheckBox3.Checked = True
            Else
                CheckBox3.Checked = False
            End If

            s = INIRead(inifp, "Settings", "UseSpoilerFolder", "0")
            If s = "1" Then
                CheckBox4.Checked = True
            Else
                CheckBox4.Checked = False
            End If


            ' A missing key gives "1", matching the checkbox's designer default.
            s = INIRead(inifp, "Settings", "UseDiffFolders", "1")   'default on for differnt folders option
            If s = "1" Then
                CheckBox1.Checked = True
            Else
                CheckBox1.Checked = False
            End If


            s = INIRead(inifp, "Settings", "DeleteSourcefile", "0")
            If s = "1" Then
                CheckBox2.Checked = True
            Else
                CheckBox2.Checked = False
            End If


            s = INIRead(inifp, "Settings", "AddGarminTags", "1")    'default on for new option
            If s = "1" Then
                CheckBox5.Checked = True
            Else
                CheckBox5.Checked = False
            End If

        End If

        ' SourcePath must be chosen before DestPath, because without separate folders DestPath
        ' copies SourcePath.
        If CheckBox3.Checked = True Then
            GPXPath = SpoilerWaypoint
            TextBox1.Enabled = False
            Label1.Enabled = False
            Button2.Enabled = False
        Else
            GPXPath = GPSAddWaypoint
            TextBox1.Enabled = True
            Label1.Enabled = True
            Button2.Enabled = True
        End If

        If CheckBox4.Checked = True Then
            SourcePath = SpoilerFolder
            TextBox2.Enabled = False
            Label2.Enabled = False
            Button3.Enabled = False
        Else
            SourcePath = GPSAddSourceFolder
            TextBox2.Enabled = True
            Label2.Enabled = True
            Button3.Enabled = True
        End If

        If CheckBox1.Checked = True Then
            DestPath = GPSAddDestFolder
            TextBox3.Enabled = True
            Label3.Enabled = True
            CheckBox2.Enabled = True
            Button5.Enabled = True
        Else
            DestPath = SourcePath
            TextBox3.Enabled = False
            Label3.Enabled = False
            CheckBox2.Enabled = False
            Button5.Enabled = False
        End If

        'set the textboxes
        TextBox2.Text = SourcePath
        TextBox3.Text = DestPath
        TextBox1.Text = GPXPath

        LocFile = False     'assume not using a *.loc file

        ' Only a path ending in lowercase ".loc", with at least one character before it, selects
        ' the LOC parser. TextBox1_TextChanged applies the same rule to a path chosen later.
        If Len(GPXPath) > 4 Then
            If Microsoft.VisualBasic.Right(GPXPath, 4) = ".loc" Then
                LocFile = True
            Else
                LocFile = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes the GPS version, latitude and longitude with their N/S and E/W refs, altitude 0 and
    ''' the datum into a copy of sname saved as dname. latdata and londata are signed decimal
    ''' degrees. Returns True once dname is saved. An empty sname or dname returns False without
    ''' doing anything, and an error shows a message and returns False.
    ''' </summary>
    Function AddMetaData(ByVal sname As String, ByVal dname As String, ByVal latdata As Double, ByVal londata As Double) As Boolean

        Dim propItem As System.Drawing.Imaging.PropertyItem
        Dim propItems() As System.Drawing.Imaging.PropertyItem
        Dim byteGPSVersion As Byte()
        Dim byteLatitudeRef As Byte()
        Dim byteTemp4 As Byte()
        Dim byteTemp2 As Byte()
        Dim byteTemp8 As Byte()
        Dim newImage As Image = Nothing
        Dim byteFlashpixVersion As Byte()
        Dim byteExifVersion As Byte()
        Dim ExifVersionFound As Boolean
        Dim FlashpixVersionFound As Boolean

        If sname = "" Then Return False
        If dname = "" Then Return False

        Try
            ' The Bitmap keeps sname open until Dispose. For that reason dname must differ from
            ' sname, and the caller can delete or replace sname only after this method returns.
            newImage = New Bitmap(sname)    'the original file opened into an Image class object
            'read all of the existing property items so we can add to them
            propItems = newImage.PropertyItems
            ExifVersionFound = False
            FlashpixVersionFound = False

            ' Only tags that are missing from the file are added, so values already present are
            ' kept.
            If CheckBox5.Checked = True Then
                'check if these Garmin specific data items are already loaded
                For Each propItem In propItems
                    ' 36864 is 0x9000 and 40960 is 0xA000, the ids written below.
                    If propItem.Id = 36864 Then ExifVersionFound = True
                    If propItem.Id = 40960 Then FlashpixVersionFound = True
                Next

                propItem = propItems(0) 'use the first one to build the changes to the image

                If ExifVersionFound = False Then

                    'add the Exif version
                    ReDim byteExifVersion(0 To 3)
                    byteExifVersion(0) = &H30 '0
                    byteExifVersion(1) = &H32 '2
                    byteExifVersion(2) = &H32 '2
                    byteExifVersion(3) = &H30 '0

                    propItem.Id = 36864
                    'Id = 36864 (0x9000) = ExifVersion "0220"
                    propItem.Type = 7       'undefined
                    propItem.Len = 4        '4 bytes long
                    propItem.Value = byteExifVersion

                    newImage.SetPropertyItem(propItem)
                End If

                If FlashpixVersionFound = False Then
                    'add the FlashPix version
                    ReDim byteFlashpixVersion(0 To 3)

                    byteFlashpixVersion(0) = &H30 '0
                    byteFlashpixVersion(1) = &H31 '1
                    byteFlashpixVersion(2) = &H30 '0
                    byteFlashpixVersion(3) = &H30 '0

                    propItem.Id = 40960
                    'Id = 40960 (0xA000) = FlashpixVersion "0100"
                    propItem.Type = 7       'undefined
                    propItem.Len = 4        '4 bytes long
                    propItem.Value = byteFlashpixVersion

                    newImage.SetPropertyItem(propItem)
                End If

            End If

            ' PropertyItem has no public constructor, so an existing item is reused as a template
            ' and its Id, Type, Len and Value are overwritten. The image must already carry at
            ' least one property item. With none, propItems(0) throws IndexOutOfRangeException,
            ' which the handler below reports like any other error.
            propItem = propItems(0) 'use the first one to build the changes to the image

            ' The four bytes 2,2,0,0 read as GPS version 2.2.0.0.
            ReDim byteGPSVersion(0 To 3)
            byteGPSVersion(0) = &H2 '2
            byteGPSVersion(1) = &H2 '2
            byteGPSVersion(2) = &H0 '0
            byteGPSVersion(3) = &H0 '0

            propItem.Id = 0
            'Id = 0x0000  GPS tag version
            'check exif standard for this value and the fields details
            propItem.Type = 1       '1 byte unsigned integer
            propItem.Len = 4        '4 characters long
            propItem.Value = byteGPSVersion
            newImage.SetPropertyItem(propItem)

            ReDim byteLatitudeRef(0 To 1)
            ' The second byte stays 0 as the ASCII terminator, and Len 2 counts it.
            byteLatitudeRef(0) = &H0 '0
            byteLatitudeRef(1) = &H0 '0
            propItem.Id = 1
            '0x0001  GPSLatitudeRef
            propItem.Type = 2       '2 character string
            propItem.Len = 2        '2 characters long
            ' A latitude of exactly zero is written as north.
            If latdata < 0 Then
                byteLatitudeRef(0) = &H53 '"S"
            Else
                byteLatitudeRef(0) = &H4E '"N"
            End If
            propItem.Value = byteLatitudeRef
            newImage.SetPropertyItem(propItem)

            ReDim byteTemp4(0 To 23)
            byteTemp4(0) = &H0 '0
            byteTemp4(1) = &H0 '0
            byteTemp4(2) = &H0 '0
            byteTemp4(3) = &H0 '0
            byteTemp4(4) = &H0 '0
            byteTemp4(5) = &H0 '0
            byteTemp4(6) = &H0 '0
            byteTemp4(7) = &H0 '0
            byteTemp4(8) = &H0 '0
            byteTemp4(9) = &H0 '0
            byteTemp4(10) = &H0 '0
            byteTemp4(11) = &H0 '0
            byteTemp4(12) = &H0 '0
            byteTemp4(13) = &H0 '0
            byteTemp4(14) = &H0 '0
            byteTemp4(15) = &H0 '0
            byteTemp4(16) = &H0 '0
            byteTemp4(17) = &H0 '0
            byteTemp4(18) = &H0 '0
            byteTemp4(19) = &H0 '0
            byteTemp4(20) = &H0 '0
            byteTemp4(21) = &H0 '0
            byteTemp4(22) = &H0 '0
            byteTemp4(23) = &H0 '0

            propItem.Id = 2
            'Id = 0x0002  GPSLatitude
            propItem.Type = 5       '8 Byte unsigned fractional "Rational", 3 values....#1=degrees, #2=mins, #3=seconds
            propItem.Len = 24       '24 characters long (3 X 8 units)
            ' Rationals are unsigned, so the sign is carried only by the Ref tag and only the
            ' magnitude goes here. RATPut cannot encode negative numbers.
            byteTemp4 = TRATPut(Math.Abs(latdata))
            propItem.Value = byteTemp4
            newImage.SetPropertyItem(propItem)

            ReDim byteTemp2(0 To 1)
            byteTemp2(0) = &H0 '0
            byteTemp2(1) = &H0 '0
            propItem.Id = 3
            'Id = 0x0003  GPSLongitudeRef
            propItem.Type = 2       '2 character string
            propItem.Len = 2        '2 characters long
            If (londata) < 0 Then
                byteTemp2(0) = &H57 '"W"
            Else
                byteTemp2(0) = &H45 '"E"
            End If
            propItem.Value = byteTemp2
            newImage.SetPropertyItem(propItem)

            ReDim byteTemp4(0 To 23)
            byteTemp4(0) = &H0 '0
            byteTemp4(1) = &H0 '0
            byteTemp4(2) = &H0 '0
            byteTemp4(3) = &H0 '0
            byteTemp4(4) = &H0 '0
            byteTemp4(5) = &H0 '0
            byteTemp4(6) = &H0 '0
            byteTemp4(7) = &H0 '0
            byteTemp4(8) = &H0 '0
            byteTemp4(9) = &H0 '0
            byteTemp4(10) = &H0 '0
            byteTemp4(11) = &H0 '0
            byteTemp4(12) = &H0 '0
            byteTemp4(13) = &H0 '0
            byteTemp4(14) = &H0 '0
            byteTemp4(15) = &H0 '0
            byteTemp4(16) = &H0 '0
            byteTemp4(17) = &H0 '0
            byteTemp4(18) = &H0 '0
            byteTemp4(19) = &H0 '0
            byteTemp4(20) = &H0 '0
            byteTemp4(21) = &H0 '0
            byteTemp4(22) = &H0 '0
            byteTemp4(23) = &H0 '0

            propItem.Id = 4
            'Id = 0x0004  GPSLongitude
            propItem.Type = 5       '8 Byte unsigned fractional "Rational", 3 values....#1=degrees, #2=mins, #3=seconds
            propItem.Len = 24       '24 characters long (3 X 8 units)
            byteTemp4 = TRATPut(Math.Abs(londata))
            propItem.Value = byteTemp4
            newImage.SetPropertyItem(propItem)

            ' A single 0 byte means the altitude is above sea level.
            ReDim byteTemp2(0 To 0)
            byteTemp2(0) = &H0 '0

            propItem.Id = 5
            'Id = 0x0005  GPSAltitudeRef
            propItem.Type = 1       '1 byte unsigned integer
            propItem.Len = 1        '1 character long
            propItem.Value = byteTemp2
            newImage.SetPropertyItem(propItem)

            ReDim byteTemp8(0 To 7)
            byteTemp8(0) = &H0 '0
            byteTemp8(1) = &H0 '0
            byteTemp8(2) = &H0 '0
            byteTemp8(3) = &H0 '0
            byteTemp8(4) = &H0 '0
            byteTemp8(5) = &H0 '0
            byteTemp8(6) = &H0 '0
            byteTemp8(7) = &H0 '0

            propItem.Id = 6
            'Id = 0x0006  GPSAltitude
            propItem.Type = 5       '8 Byte unsigned fractional "Rational"
            propItem.Len = 8        '8 characters long
            ' Setting the low byte of the denominator to 1 makes the altitude 0/1, a valid zero
            ' rather than 0/0.
            byteTemp8(4) = 1
            propItem.Value = byteTemp8

            newImage.SetPropertyItem(propItem)

            Dim byteMapDatum As Byte()              '7 bytes for 6 characters

            ReDim byteMapDatum(0 To 6)              '...7 bytes needed for 6 chars. pad the 7th byte with a 0 at the end.
            byteMapDatum(0) = &H57                  '"W"
            byteMapDatum(1) = &H47                  '"G"
            byteMapDatum(2) = &H53                  '"S"
            byteMapDatum(3) = &H2D                  '"-"
            byteMapDatum(4) = &H38                  '"8"
            byteMapDatum(5) = &H34                  '"4"
            byteMapDatum(6) = &H0                   ' null terminator

            propItem.Id = &H12                      '18
            'Id = 0x0012  GPSMapDatum    "WGS-84"
            propItem.Type = 2                       '2 character string
            propItem.Len = 7                        '7 charaters (6 + null terminator)
            propItem.Value = byteMapDatum
            newImage.SetPropertyItem(propItem)

            ' Save with no format argument uses the image's raw format, so the ".tmp" name from
            ' the caller does not change the encoding.
            newImage.Save(dname)                    '2nd name given - save it as a new file.  Must be a different name than the first file.
            ' Releases the hold on sname. Button4 deletes or replaces the source file right after
            ' this call and depends on that.
            newImage.Dispose()                      ' frees the memory
            Return True

        Catch ex As Exception
            If newImage IsNot Nothing Then newImage.Dispose()
            MessageBox.Show("There was an error. Make sure the path to the image file is valid.")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' This is a plain text scan, not an XML parser. Within each &lt;wpt it looks for lat, then
    ''' lon, then &lt;name&gt;, and each search starts after the previous match, so a field that
    ''' appears out of that order is missed or taken from further on. A waypoint is kept only when
    ''' all three are found with non-empty values. Names are taken verbatim, so XML entities stay
    ''' encoded. Entries are stored from index 1 onward.
    ''' </summary>
    Private Sub ReadGPX(ByVal fname As String)
        Dim filetext As String          'string from reading GPX file
        Dim latfnd As Boolean           'flag to indicate lat data is found
        Dim lonfnd As Boolean           'flag to indicate lon data is found
        Dim namefnd As Boolean          'flag to indicate name data is found
        Dim latdata As Double           'lat data
        Dim londata As Double           'lon data
        Dim namedata As String          'name data
        Dim cp1 As Integer

        If fname = "" Then Exit Sub

        Try

            GPSDataCnt = 0
            ' Mid$ is 1-based, so cp1 plus the token's length starts just after the token. For
            ' "<wpt" found at 1, Mid$(filetext, 5) begins right after it.
            filetext = My.Computer.FileSystem.ReadAllText(fname)
            Do


                'loop until all waypoints in file are read
                'read in a single entry
                latfnd = False
                lonfnd = False
                namefnd = False
                latdata = 0.0
                londata = 0.0
                namedata = ""

                'find start of waypoint data
                cp1 = InStr(filetext, "<wpt", CompareMethod.Binary)
                If cp1 > 0 Then


                    'more data to read 
                    'strip off up to end of '<wpt' statement
                    filetext = Mid$(filetext, cp1 + 4)

                    'look for singlewaypoint data
                    'find latitude
                    If filetext > "" Then
                        cp1 = InStr(filetext, "lat=""", CompareMethod.Binary)
                        If cp1 > 0 Then

                            filetext = Mid$(filetext, cp1 + 5)
                            If Len(filetext) > 2 Then

                                'find latdata
                                cp1 = InStr(filetext, """", CompareMethod.Binary)
                                ' cp1 > 1 rejects an empty value, whose closing quote sits at
                                ' position 1.
                                If cp1 > 1 Then

                                    ' Val always reads "." as the decimal point regardless of
                                    ' culture, stops at the first character that is not part of a
                                    ' number, and gives 0 when none is found.
                                    latdata = Val(Microsoft.VisualBasic.Left(filetext, cp1 - 1))
                                    latfnd = True
                                    filetext = Mid$(filetext, cp1 + 1) 'remove
                                End If
                            End If

                        End If
                    End If

                    'find longitude
                    If filetext > "" Then
                        cp1 = InStr(filetext, "lon=""", CompareMethod.Binary)
                        If cp1 > 0 Then
                            filetext = Mid$(filetext, cp1 + 5)
                            If Len(filetext) > 2 Then

                                'find londata
                                cp1 = InStr(filetext, """", CompareMethod.Binary)
                                If cp1 > 1 Then

                                    londata = Val(Microsoft.VisualBasic.Left(filetext, cp1 - 1))

                                    lonfnd = True
                                    filetext = Mid$(filetext, cp1 + 1) 'remove

                                End If
                            End If
                        End If

                    End If

                    'find name
                    If filetext > "" Then
                        cp1 = InStr(filetext, "<name>", CompareMethod.Binary)
                        If cp1 > 0 Then
                            filetext = Mid$(filetext, cp1 + 6)
                            If Len(filetext) > 2 Then

                                'find namedata
                                cp1 = InStr(filetext, "</name>", CompareMethod.Binary)
                                If cp1 > 1 Then

                                    namedata = Microsoft.VisualBasic.Left(filetext, cp1 - 1)
                                    namefnd = True
                                    filetext = Mid$(filetext, cp1 + 7) 'remove 

                                End If
                            End If
                        End If
                    End If

                    If latfnd And lonfnd And namefnd Then
                        'found a waypoint
                        GPSDataCnt = GPSDataCnt + 1             'add to index count

                        ListBox1.Items.Add(namedata & "  " & Str(latdata) & "  " & Str(londata))
                        ' Lets the list box repaint while a long file is parsed.
                        My.Application.DoEvents()

                        'add to array

                        GPSData(GPSDataCnt).Name = namedata
                        GPSData(GPSDataCnt).Lat = latdata
                        GPSData(GPSDataCnt).Lon = londata

                    End If
                    'remove trailing </wpt>
                    If filetext > "" Then
                        ' Cutting past the closing tag keeps the next search from matching inside
                        ' this waypoint. Without a closing tag, parsing stops.
                        cp1 = InStr(filetext, "</wpt>", CompareMethod.Binary)
                        If cp1 > 0 Then
                            filetext = Mid$(filetext, cp1 + 6)
                        Else
                            filetext = ""
                        End If
                    End If

                Else
                    filetext = ""
                End If

            Loop Until filetext = ""

        Catch ex As Exception

            ' Both branches do nothing, so every exception ends the read silently and the
            ' waypoints stored before the error stay counted.
            Select Case Err.Number
                Case 53                 ' file not found error - ignore. Does not matter as it can be undefined
                Case Else
            End Select
        End Try

    End Sub

    ''' <summary>
    ''' Same scan for the LOC layout, in the order &lt;name id="..."&gt;, then &lt;coord lat=, then
    ''' lon=. The name is taken from the id attribute value.
    ''' </summary>
    Private Sub ReadLOC(ByVal fname As String)
        Dim filetext As String          'string from reading GPX file
        Dim latfnd As Boolean           'flag to indicate lat data is found
        Dim lonfnd As Boolean           'flag to indicate lon data is found
        Dim namefnd As Boolean          'flag to indicate name data is found
        Dim latdata As Double           'lat data
        Dim londata As Double           'lon data
        Dim namedata As String          'name data
        Dim cp1 As Integer

        If fname = "" Then Exit Sub

        Try

            GPSDataCnt = 0
            filetext = My.Computer.FileSystem.ReadAllText(fname)
            Do


                'loop until all waypoints in file are read
                'read in a single entry
                latfnd = False
                lonfnd = False
                namefnd = False
                latdata = 0.0
                londata = 0.0
                namedata = ""

                'find start of waypoint data
                cp1 = InStr(filetext, "<waypoint>", CompareMethod.Binary)
                If cp1 > 0 Then


                    'more data to read 
                    'strip off up to end of '<waypoint> statement
                    filetext = Mid$(filetext, cp1 + 10)

                    'look for singlewaypoint data
                    'find name
                    If filetext > "" Then
                        cp1 = InStr(filetext, "<name id=""", CompareMethod.Binary)
                        If cp1 > 0 Then
                            ' 10 is the length of <name id=" including its quote.
                            filetext = Mid$(filetext, cp1 + 10)
                            If Len(filetext) > 3 Then

                                'find namedata
                                cp1 = InStr(filetext, """>", CompareMethod.Binary)
                                If cp1 > 1 Then

                                    namedata = Microsoft.VisualBasic.Left(filetext, cp1 - 1)
                                    namefnd = True
                                    filetext = Mid$(filetext, cp1 + 7) 'remove 
                                End If
                            End If
                        End If
                    End If

                    'find latitude
                    cp1 = InStr(filetext, "<coord lat=""", CompareMethod.Binary)

                    If cp1 > 0 Then

                        ' 12 is the length of <coord lat=" including its quote.
                        filetext = Mid$(filetext, cp1 + 12)
                        If Len(filetext) > 2 Then

                            'find latdata
                            cp1 = InStr(filetext, """", CompareMethod.Binary)
                            If cp1 > 1 Then

                                latdata = Val(Microsoft.VisualBasic.Left(filetext, cp1 - 1))
                                latfnd = True
                                filetext = Mid$(filetext, cp1 + 1) 'remove
                            End If
                        End If

                    End If


                    'find longitude
                    If filetext > "" Then
                        cp1 = InStr(filetext, "lon=""", CompareMethod.Binary)
                        If cp1 > 0 Then
                            filetext = Mid$(filetext, cp1 + 5)
                            If Len(filetext) > 2 Then

                                'find londata
                                cp1 = InStr(filetext, """", CompareMethod.Binary)
                                If cp1 > 1 Then

                                    londata = Val(Microsoft.VisualBasic.Left(filetext, cp1 - 1))

                                    lonfnd = True
                                    filetext = Mid$(filetext, cp1 + 1) 'remove
                                End If
                            End If
                        End If
                    End If


                    If latfnd And lonfnd And namefnd Then
                        'found a waypoint
                        GPSDataCnt = GPSDataCnt + 1             'add to index count
                        ListBox1.Items.Add(namedata & "  " & Str(latdata) & "  " & Str(londata))
                        My.Application.DoEvents()

                        'add to array

                        GPSData(GPSDataCnt).Name = namedata
                        GPSData(GPSDataCnt).Lat = latdata
                        GPSData(GPSDataCnt).Lon = londata
                    End If




                    'remove trailing </waypoint>
                    If filetext > "" Then
                        cp1 = InStr(filetext, "</waypoint>", CompareMethod.Binary)
                        If cp1 > 0 Then
                            ' 11 is the length of "</waypoint>".
                            filetext = Mid$(filetext, cp1 + 11)
                        Else
                            filetext = ""
                        End If
                    End If

                Else
                    filetext = ""
                End If

            Loop Until filetext = ""

        Catch ex As Exception

            Select Case Err.Number
                Case 53                 ' file not found error - ignore. Does not matter as it can be undefined
                Case Else
            End Select
        End Try

    End Sub

    ''' <summary>
    ''' Packs one EXIF RATIONAL: the numerator goes in bytes 0-3 and the denominator in bytes 4-7,
    ''' each little-endian. Both values must lie in 0..4294967295, or the assignment of the
    ''' remaining high part to byte4 overflows. Example: RATPut(4416, 100) gives 40 11 00 00 64 00
    ''' 00 00.
    ''' </summary>
    Private Function RATPut(ByVal num As Int64, ByVal den As Int64) As Byte()
        Dim temp As Int64, byte1, byte2, byte3, byte4 As Byte
        Dim retstr(0 To 7) As Byte
        Dim temp1 As Byte() 'return 8 byte string

        retstr(0) = &H0 : retstr(1) = &H0
        retstr(2) = &H0 : retstr(3) = &H0
        retstr(4) = &H0 : retstr(5) = &H0
        retstr(6) = &H0 : retstr(7) = &H0

        temp1 = retstr

        'numerator to byte array
        temp = num
        ' Int of the Double quotient floors it, so each step peels off the lowest byte as the
        ' remainder. For 4416, 4416/256 = 17.25, so byte1 is 4416 - 17*256 = 64.
        temp = Int(temp / 256)
        byte1 = num - (temp * 256)

        num = temp
        temp = Int(temp / 256)
        byte2 = num - (temp * 256)

        num = temp
        temp = Int(temp / 256)
        byte3 = num - (temp * 256)

        byte4 = temp
        temp1(0) = byte1
        temp1(1) = byte2
        temp1(2) = byte3
        temp1(3) = byte4

        'denominator to byte array
        num = den
        temp = Int(num / 256)
        byte1 = num - (temp * 256)

        num = temp
        temp = Int(temp / 256)
        byte2 = num - (temp * 256)

        num = temp
        temp = Int(temp / 256)
        byte3 = num - (temp * 256)
        byte4 = temp
        temp1(4) = byte1
        temp1(5) = byte2
        temp1(6) = byte3
        temp1(7) = byte4

        RATPut = temp1

    End Function
    ''' <summary>
    ''' Picks the first of 1, 10, 100, 1000 and 2500 that makes ords times the denominator whole,
    ''' and otherwise truncates to tenths of thousandths. For example, 12.5 becomes 125/10. Testing
    ''' in Single precision lets a product that is off only by Double rounding error count as whole,
    ''' and CLng then rounds the Double product to the nearest integer.
    ''' </summary>
    Private Function SRATPut(ByVal ords As Double) As Byte()
        Dim num, Den As Int64
        Dim scaled As Single
        If ords = Int(ords) Then
            num = CLng(ords)
            Den = 1
        Else
            scaled = CSng(ords * 10)
            If scaled = Int(scaled) Then
                num = CLng(ords * 10)
                Den = 10
            Else
                scaled = CSng(ords * 100)
                If scaled = Int(scaled) Then
                    num = CLng(ords * 100)
                    Den = 100
                Else
                    scaled = CSng(ords * 1000)
                    If scaled = Int(scaled) Then
                        num = CLng(ords * 1000)
                        Den = 1000
                    Else
                        scaled = CSng(ords * 2500)
                        If scaled = Int(scaled) Then            'special case for 0.25
                            num = CLng(ords * 2500)
                            Den = 2500
                        Else
                            num = CLng(Int(ords * 10000))
                            Den = 10000
                        End If
                    End If
                End If
            End If
        End If
        SRATPut = RATPut(num, Den)

    End Function
    ''' <summary>
    ''' Converts non-negative decimal degrees into 24 bytes holding three RATIONALs: whole degrees
    ''' over 1, whole minutes over 1, and seconds over the smallest denominator that fits. For
    ''' example, 12.3456 gives 12, then 20.736 minutes kept as 20, then 44.16 seconds written as
    ''' 4416/100. Callers pass Math.Abs, so the sign never reaches here.
    ''' </summary>
    Private Function TRATPut(ByVal ord As Double) As Byte()
        'always returns 3 rational values--for degrees, minutes, seconds
        Dim retstr(0 To 7) As Byte
        Dim temp1 As Byte()
        Dim temp2 As Byte()
        Dim temp3 As Byte()
        Dim result(0 To 23) As Byte
        Dim deg As Int64
        Dim minu As Int64
        Dim hsec As Int64
        Dim min As Double
        Dim sec As Double
        Dim scaled As Single
        Dim Den As Int64
        Dim n32 As Int32

        retstr(0) = &H0 : retstr(1) = &H0
        retstr(2) = &H0 : retstr(3) = &H0
        retstr(4) = &H0 : retstr(5) = &H0
        retstr(6) = &H0 : retstr(7) = &H0
        temp1 = retstr

        retstr(0) = &H0 : retstr(1) = &H0
        retstr(2) = &H0 : retstr(3) = &H0
        retstr(4) = &H0 : retstr(5) = &H0
        retstr(6) = &H0 : retstr(7) = &H0
        temp2 = retstr

        retstr(0) = &H0 : retstr(1) = &H0
        retstr(2) = &H0 : retstr(3) = &H0
        retstr(4) = &H0 : retstr(5) = &H0
        retstr(6) = &H0 : retstr(7) = &H0
        temp3 = retstr

        result(0) = &H0 : result(1) = &H0 : result(2) = &H0 : result(3) = &H0
        result(4) = &H0 : result(5) = &H0 : result(6) = &H0 : result(7) = &H0
        result(8) = &H0 : result(9) = &H0 : result(10) = &H0 : result(11) = &H0
        result(12) = &H0 : result(13) = &H0 : result(14) = &H0 : result(15) = &H0
        result(16) = &H0 : result(17) = &H0 : result(18) = &H0 : result(19) = &H0
        result(20) = &H0 : result(21) = &H0 : result(22) = &H0 : result(23) = &H0

        'attempt to use whole degrees, integer minutes, fractional seconds)
        deg = Int(ord)
        min = (ord - deg) * 60
        minu = Int(min)
        sec = (min - minu) * 60
        hsec = 0
        Den = 0
        ' Rounding to 6 places removes Double error left by the two multiplications by 60. Without
        ' it, a value like 44.15999999 would miss every exact case and be truncated to
        ' 441599/10000.
        sec = Math.Round(sec, 6)

        If sec = Int(sec) Then
            hsec = CLng(sec)
            Den = 1
        Else
            scaled = CSng(sec * 10)
            If scaled = Int(scaled) Then
                hsec = CLng(sec * 10)
                Den = 10
            Else
                scaled = CSng(sec * 100)
                If scaled = Int(scaled) Then
                    hsec = CLng(sec * 100)
                    Den = 100
                Else
                    scaled = CSng(sec * 1000)
                    If scaled = Int(scaled) Then
                        hsec = CLng(sec * 1000)
                        Den = 1000
                    Else
                        scaled = CSng(sec * 2500)
                        If scaled = Int(scaled) Then            'special case for 0.25
                            hsec = CLng(sec * 2500)
                            Den = 2500
                        Else
                            ' Int truncates, so this last case can be up to 1/10000 of a second
                            ' low.
                            hsec = CLng(Int(sec * 10000))
                            Den = 10000
                        End If
                    End If
                End If
            End If
        End If
        temp1 = RATPut(deg, 1)
        temp2 = RATPut(minu, 1)
        temp3 = RATPut(hsec, Den)

        ' Copies each 8-byte rational in turn: bytes 0-7 are degrees, 8-15 minutes and 16-23
        ' seconds, with the numerator half before the denominator half in each.
        For n32 = 0 To 3
            result(n32) = temp1(n32) : result(n32 + 4) = temp1(n32 + 4)
            result(n32 + 8) = temp2(n32) : result(n32 + 12) = temp2(n32 + 4)
            result(n32 + 16) = temp3(n32) : result(n32 + 20) = temp3(n32 + 4)
        Next

        TRATPut = result

    End Function

    ''' <summary>
    ''' Needs all three paths. For every waypoint, each file in SourcePath matching Name*.jpg is
    ''' tagged into DestPath as name.jpg.tmp. The source is then deleted if asked, any older
    ''' DestPath copy is removed, and the .tmp file takes the original name. Without separate
    ''' folders, DestPath equals SourcePath and the source is always deleted, so the tagged copy
    ''' replaces the original. A file that AddMetaData cannot tag is left as it is.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        'start GPS Process
        Dim GPXFolderPath As String                     'search pattern for source files
        Dim GPXFileName As String                       'name of source file to be processed
        Dim SourceFilePath As String                    'full path of source file (folder & file name)
        Dim NewPath As String                           'full path of new file (folder & name

        If SourcePath = "" Or DestPath = "" Or GPXPath = "" Then
            MsgBox("GPXPath File, Source Path & Destination Path are ALL required", MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' The appended separator lets SourcePath & name form a path. The text box is not updated.
        If Microsoft.VisualBasic.Right(SourcePath, 1) <> Path.DirectorySeparatorChar Then SourcePath = SourcePath & Path.DirectorySeparatorChar
        If Microsoft.VisualBasic.Right(DestPath, 1) <> Path.DirectorySeparatorChar Then DestPath = DestPath & Path.DirectorySeparatorChar
        If My.Computer.FileSystem.FileExists(GPXPath) = False Then
            MsgBox("GPX file - '" & GPXPath & "' not found.")
            Exit Sub
        End If
        If My.Computer.FileSystem.DirectoryExists(SourcePath) = False Then
            MsgBox("Source directory - '" & SourcePath & "' not found.")
            Exit Sub
        End If
        If My.Computer.FileSystem.DirectoryExists(DestPath) = False Then
            MsgBox("Destination directory - '" & DestPath & "' not found.")
            Exit Sub
        End If
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ListBox1.Items.Clear()

        If LocFile = True Then
            ReadLOC(GPXPath)
        Else
            ReadGPX(GPXPath)
        End If

        If GPSDataCnt > MaxWaypoint Then
            MsgBox("The number of waypoints exceeds the maximum of '" & MaxWaypoint & "' allowed in GPS Add.", MsgBoxStyle.Critical, Text)
            Windows.Forms.Cursor.Current = Cursors.Default
            Exit Sub
        End If

        For t As Integer = 1 To GPSDataCnt 'loop through each stop name
            'create file name path
            GPXFolderPath = SourcePath & GPSData(t).Name & "*.jpg"

            'find first file
            GPXFileName = Dir(GPXFolderPath, vbNormal)

            Do Until GPXFileName = ""

                SourceFilePath = SourcePath & GPXFileName
                ' The .tmp suffix keeps the new file apart from the source, which is still open
                ' while tagging and has the same path in single-folder mode.
                NewPath = DestPath & GPXFileName & ".tmp"

                'add metadata to file
                If AddMetaData(SourceFilePath, NewPath, GPSData(t).Lat, GPSData(t).Lon) Then
                    'post processing tasks
                    If CheckBox2.Checked Or CheckBox1.Checked = False Then 'delete the source files

                        My.Computer.FileSystem.DeleteFile(SourceFilePath)
                    End If

                    ' RenameFile fails when the target exists, so an earlier copy in DestPath is
                    ' removed first.
                    If My.Computer.FileSystem.FileExists(DestPath & GPXFileName) Then
                        My.Computer.FileSystem.DeleteFile(DestPath & GPXFileName)
                    End If

                    ' RenameFile takes only the new name, so the file stays in DestPath.
                    My.Computer.FileSystem.RenameFile(NewPath, GPXFileName) 'rename and file ext.
                End If

                GPXFileName = Dir() 'look for next file
            Loop
        Next
        Windows.Forms.Cursor.Current = Cursors.Default
        MsgBox("Processing Complete.", MsgBoxStyle.Information, Text)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        'Exit
        SaveSettings()
        End

    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        SourcePath = TextBox2.Text
        ' Without separate folders, DestPath follows the source folder.
        If CheckBox1.Checked = False Then TextBox3.Text = SourcePath
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
        DestPath = TextBox3.Text
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        GPXPath = TextBox1.Text
        LocFile = Len(GPXPath) > 4 AndAlso Microsoft.VisualBasic.Right(GPXPath, 4) = ".loc"
    End Sub

    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked = True Then
            GPXPath = SpoilerWaypoint
            TextBox1.Enabled = False
            Label1.Enabled = False
            Button2.Enabled = False
        Else
            GPXPath = GPSAddWaypoint
            TextBox1.Enabled = True
            Label1.Enabled = True
            Button2.Enabled = True
        End If

        TextBox1.Text = GPXPath
    End Sub

    Private Sub CheckBox4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox4.CheckedChanged
        If CheckBox4.Checked = True Then
            SourcePath = SpoilerFolder
            TextBox2.Enabled = False
            Label2.Enabled = False
            Button3.Enabled = False
        Else
            SourcePath = GPSAddSourceFolder
            TextBox2.Enabled = True
            Label2.Enabled = True
            Button3.Enabled = True
        End If
        TextBox2.Text = SourcePath
        ' Without separate folders, DestPath follows the source folder.
        If CheckBox1.Checked = False Then
            DestPath = SourcePath
            TextBox3.Text = DestPath
        End If

    End Sub

    ''' <summary>
    ''' CheckBox2 is disabled in single-folder mode because Button4 deletes the source there
    ''' regardless of it.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

        If CheckBox1.Checked = True Then
            DestPath = GPSAddDestFolder
            TextBox3.Enabled = True
            Label3.Enabled = True
            CheckBox2.Enabled = True
            Button5.Enabled = True
        Else
            DestPath = SourcePath
            TextBox3.Enabled = False
            Label3.Enabled = False
            CheckBox2.Enabled = False
            Button5.Enabled = False
        End If
        TextBox3.Text = DestPath
    End Sub

    ''' <summary>
    ''' When a Spoiler Sync value is in use, this tool's own key for it is left untouched, so the
    ''' user's path comes back when the box is unchecked. DestPath is written only with separate
    ''' folders, since otherwise it just mirrors SourcePath.
    ''' </summary>
    Private Sub SaveSettings()
        Dim inifp As String
        inifp = Application.StartupPath & "\GPSAdd.ini"


        If CheckBox3.Checked = True Then
            INIWrite(inifp, "Settings", "UseWaypointfile", "1")
        Else
            INIWrite(inifp, "Settings", "Waypointfile", GPXPath)
            INIWrite(inifp, "Settings", "UseWaypointfile", "0")
        End If

        If CheckBox4.Checked = True Then
            INIWrite(inifp, "Settings", "UseSpoilerFolder", "1")
        Else
            INIWrite(inifp, "Settings", "SourcePath", SourcePath)
            INIWrite(inifp, "Settings", "UseSpoilerFolder", "0")
        End If

        If CheckBox1.Checked = True Then
            INIWrite(inifp, "Settings", "UseDiffFolders", "1")
            INIWrite(inifp, "Settings", "DestPath", DestPath)
        Else
            INIWrite(inifp, "Settings", "UseDiffFolders", "0")
        End If

        If CheckBox2.Checked = True Then
            INIWrite(inifp, "Settings", "DeleteSourcefile", "1")
        Else
            INIWrite(inifp, "Settings", "DeleteSourcefile", "0")
        End If

        If CheckBox5.Checked = True Then
            INIWrite(inifp, "Settings", "AddGarminTags", "1")
        Else
            INIWrite(inifp, "Settings", "AddGarminTags", "0")
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        'set GPX path
        Dim openFileDialog1 As New OpenFileDialog()

        openFileDialog1.InitialDirectory = "c:\"
        openFileDialog1.Filter = "gpx files (*.gpx)|*.gpx|loc files (*.loc)|*.loc"
        openFileDialog1.FilterIndex = 1
        openFileDialog1.RestoreDirectory = True

        If openFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Try
                TextBox1.Text = openFileDialog1.FileName
            Catch Ex As Exception
                MessageBox.Show("Cannot read file from disk. Original error: " & Ex.Message)
            End Try
        End If
    End Sub


    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'set source path
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox2.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        'set destination path
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox3.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub Label5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label5.Click
        'open website
        Process.Start("http://www.waypointtools.example/spoilersync")
    End Sub
End Class
