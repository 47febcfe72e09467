''' <summary>The main window's jobs: start, profile choice, drops and closing.</summary>
Public Class MainWindowTests
    <Fact>
    Public Sub StartPlacesWindowAndListsProfiles()
        Fresh()
        ' Set1PosX and Set1PosY place the main window, Name names slot 0, and Use=3 selects index
        ' 2.
        WriteIni("ResizePic.ini", "[Window]", "Set1PosX=30", "Set1PosY=40", "[Name]", "Name=Web", "[Setting]", "Use=3")
        ' Section and key match regardless of case, and spaces around the equals sign are ignored;
        ' slots without a name show 設定 and their number.
        WriteIni("ResizePc2.ini", "[name]", "NAME = Print")
        Using f As New Form1()
            f.Show()
            Assert.Equal(New Point(30, 40), f.Location)
            Assert.Equal({"Web", "設定2", "Print", "設定4", "設定5"}, Combo(f).Items.Cast(Of String)())
            Assert.Equal(2, Combo(f).SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingProfileWritesUse()
        Fresh()
        Using f As New Form1()
            f.Show()
            ' Choosing a slot writes Use at once, as the index plus one.
            Combo(f).SelectedIndex = 3
            Assert.Equal("4", ReadIni("ResizePic.ini", "Setting", "Use"))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingStoresWindowPositions()
        Fresh()
        Dim f As New Form1()
        f.Show()
        ' With no INI file the window opens at 6,6; closing each form writes its own Set1 or Set2
        ' keys.
        Assert.Equal(New Point(6, 6), f.Location)
        f.Location = New Point(50, 60)
        f.Close()
        Dim d As New Form2()
        d.Show()
        d.Location = New Point(70, 80)
        d.Close()
        Assert.Equal({"50", "60", "70", "80"}, {"Set1PosX", "Set1PosY", "Set2PosX", "Set2PosY"}.Select(Function(k) ReadIni("ResizePic.ini", "Window", k)))
    End Sub

    <Fact>
    Public Sub DropResizesFramesLogosAndSavesJpeg()
        Dim dir = Fresh()
        ' FrameBlack gives a dark frame, UseFolder puts the output in the out subfolder, and
        ' Location=1 places the logo near the top left.
        WriteIni("ResizePic.ini", "[JPG]", "Size=200", "Frame=10", "FrameBlack=1", "AddStr=_web", "UseFolder=1", "FolderName=out",
                 "[Logo]", "Use=1", "Str=LOGO", "FontColor=#0000FF", "FontSize=20", "Transparent=255", "Location=1")
        Dim src = MakeImage(dir, "a.png", 400, 300)
        Dim texts = {"b.txt", "c.txt"}.Select(Function(n) Path.Combine(dir, n)).ToArray()
        For Each t In texts
            File.WriteAllText(t, "not an image")
        Next
        Using f As New DropForm()
            f.Show()
            ' The two text files come first and are skipped without stopping the drop; the label
            ' is back to its idle text afterwards.
            f.Drop(texts(0), texts(1), src)
            Assert.Equal("処理画像をDrag&&Drop", Find(f, "Label1").Text)
        End Using
        Dim result = Path.Combine(dir, "out", "a_web.jpg")
        Assert.Equal({result}, Directory.GetFiles(Path.Combine(dir, "out")))
        Using bm As New Bitmap(result)
            Assert.Equal(New Size(200, 155), bm.Size)
            Assert.True(bm.GetPixel(3, 3).GetBrightness() < 0.15)
            Assert.True(bm.GetPixel(150, 120).R > 200 AndAlso bm.GetPixel(150, 120).B < 60)
            ' Blue logo pixels are sought just inside the 10 pixel frame.
            Dim logo = From x In Enumerable.Range(14, 60) From y In Enumerable.Range(14, 25)
                       Let c = bm.GetPixel(x, y) Where c.B > 150 AndAlso c.R < 100
            Assert.NotEmpty(logo)
        End Using
    End Sub

    <Fact>
    Public Sub ExistingOutputYesOverwritesTheRest()
        Dim dir = Fresh()
        Dim srcs = {MakeImage(dir, "a.png", 40, 30), MakeImage(dir, "b.png", 40, 30)}
        File.WriteAllText(Path.Combine(dir, "a_s.jpg"), "old")
        File.WriteAllText(Path.Combine(dir, "b_s.jpg"), "old")
        ' Yes to the first overwrite question also covers b, since no further box appears.
        Dim stop1 = Answer("Yes")
        Using f As New DropForm()
            f.Show()
            f.Drop(srcs)
        End Using
        Assert.Equal(0, stop1())
        ' The default output has a long side of 640, even for a 40 by 30 source.
        Assert.Equal({New Size(640, 480), New Size(640, 480)}, {"a_s.jpg", "b_s.jpg"}.Select(Function(n) SizeOf(Path.Combine(dir, n))))
    End Sub

    <Fact>
    Public Sub ExistingOutputNoSkipsAndCancelStops()
        Dim dir = Fresh()
        Dim srcs = {"a", "b", "c"}.Select(Function(n) MakeImage(dir, n & ".png", 40, 30)).ToArray()
        For Each n In {"a_s.jpg", "b_s.jpg"}
            File.WriteAllText(Path.Combine(dir, n), "old")
        Next
        ' No keeps a_s.jpg, Cancel at b_s.jpg ends the drop, and one more box is answered with OK;
        ' stop1 returning 0 shows that nothing else was asked.
        Dim stop1 = Answer("No", "Cancel", "OK")
        Using f As New DropForm()
            f.Show()
            f.Drop(srcs)
        End Using
        Assert.Equal(0, stop1())
        Assert.Equal("oldold", File.ReadAllText(Path.Combine(dir, "a_s.jpg")) & File.ReadAllText(Path.Combine(dir, "b_s.jpg")))
        ' Cancel stops before c.png is reached.
        Assert.False(File.Exists(Path.Combine(dir, "c_s.jpg")))
    End Sub
End Class
