''' <summary>The rules that a drop rests on.</summary>
Public Class DropRuleTests
    ''' <summary>
    ''' Fresh runs per test, since xUnit builds a new instance for each, so every test starts with
    ''' no INI files and its own empty folder.
    ''' </summary>
    Private ReadOnly dir As String = Fresh()
    Private count As Integer

    ''' <summary>Drops src with ResizePic.ini holding these JPG and Logo lines; gives the output.</summary>
    Private Function Resize(src As String, jpg As String, Optional logo As String = "Use=0") As String
        ' A new AddStr suffix per call keeps the outputs apart, so Same always compares two
        ' distinct files.
        count += 1
        ' Semicolons become line breaks, one INI key per part.
        WriteIni("ResizePic.ini", "[JPG]", "AddStr=_" & count, jpg.Replace(";", vbCrLf), "[Logo]", logo.Replace(";", vbCrLf))
        Using f As New DropForm()
            f.Show()
            f.Drop(src)
        End Using
        ' No UseFolder key is written, so call 3 on p.png gives p_3.jpg next to the source.
        Return Path.Combine(dir, Path.GetFileNameWithoutExtension(src) & "_" & count & ".jpg")
    End Function

    Private Shared Function Same(a As String, b As String) As Boolean
        Return File.ReadAllBytes(a).SequenceEqual(File.ReadAllBytes(b))
    End Function

    <Fact>
    Public Sub PortraitFitsHeightInWhiteFrameWithShadow()
        Using bm As New Bitmap(Resize(MakeImage(dir, "p.png", 300, 400), "Size=200;Frame=10;FrameShadow=1"))
            Assert.Equal(New Size(155, 200), bm.Size)
            ' The white corner is the frame; the darker pixel near the bottom is the shadow, which
            ' does not reach the left edge.
            Assert.True(bm.GetPixel(3, 3).GetBrightness() > 0.95)
            Assert.True(bm.GetPixel(80, 191).GetBrightness() < 0.85)
            Assert.True(bm.GetPixel(3, 191).GetBrightness() > 0.95)
        End Using
    End Sub

    <Fact>
    Public Sub SizeAndFrameFallBack()
        Dim src = MakeImage(dir, "l.png", 400, 300)
        Using bm As New Bitmap(Resize(src, "Size=-1;Frame=400"))
            ' Size=-1 falls back to 640, and the red corner shows that Frame=400 was dropped.
            Assert.Equal(New Size(640, 480), bm.Size)
            Assert.True(bm.GetPixel(1, 1).R > 200 AndAlso bm.GetPixel(1, 1).G < 60)
        End Using
        Using bm As New Bitmap(Resize(src, "Size=100;Frame=-3"))
            Assert.Equal(New Size(100, 75), bm.Size)
            Assert.True(bm.GetPixel(1, 1).R > 200 AndAlso bm.GetPixel(1, 1).G < 60)
        End Using
    End Sub

    <Fact>
    Public Sub QualityAndTransparencyAreClamped()
        Dim src = MakeImage(dir, "q.png", 160, 120)
        Dim logo = "Use=1;Str=WWWW;FontColor=#0000FF;FontSize=30;Location=1;Transparent="
        ' Quality outside 1 to 100 is clamped; the unequal pair proves that quality changes the
        ' bytes.
        Assert.True(Same(Resize(src, "Quality=0"), Resize(src, "Quality=1")))
        Assert.True(Same(Resize(src, "Quality=500"), Resize(src, "Quality=100")))
        Assert.False(Same(Resize(src, "Quality=1"), Resize(src, "Quality=100")))
        ' Transparent above 255 acts as 255; a negative value gives the same bytes as no logo.
        Assert.True(Same(Resize(src, "", logo & "999"), Resize(src, "", logo & "255")))
        Assert.True(Same(Resize(src, "", logo & "-5"), Resize(src, "")))
        Assert.False(Same(Resize(src, "", logo & "255"), Resize(src, "")))
    End Sub

    <Fact>
    Public Sub FolderDropTakesTheFilesDirectlyInIt()
        MakeImage(dir, "a.png", 40, 30)
        Directory.CreateDirectory(Path.Combine(dir, "inner"))
        MakeImage(Path.Combine(dir, "inner"), "c.png", 40, 30)
        Using f As New DropForm()
            f.Show()
            f.Drop(dir)
        End Using
        ' _s is the suffix used when no INI sets AddStr; only files directly in the dropped folder
        ' are processed.
        Assert.True(File.Exists(Path.Combine(dir, "a_s.jpg")))
        Assert.False(File.Exists(Path.Combine(dir, "inner", "c_s.jpg")))
    End Sub

    <Fact>
    Public Sub OutputNameWithAndWithoutFolder()
        Using f As New Form1()
            ' Only the last extension is replaced, a name without one gets no .jpg, and a folder
            ' name makes and uses a subfolder.
            Assert.Equal(Path.Combine(dir, "a.b_s.jpg"), f.GetResizeFileName(Path.Combine(dir, "a.b.png"), "_s", ""))
            Assert.Equal(Path.Combine(dir, "a_s"), f.GetResizeFileName(Path.Combine(dir, "a"), "_s", ""))
            Assert.Equal(Path.Combine(dir, "sub", "a_x.jpg"), f.GetResizeFileName(Path.Combine(dir, "a.png"), "_x", "sub"))
            Assert.True(Directory.Exists(Path.Combine(dir, "sub")))
        End Using
    End Sub

    <Fact>
    Public Sub UsePicksTheProfileFile()
        Dim src = MakeImage(dir, "u.png", 400, 300)
        WriteIni("ResizePc1.ini", "[JPG]", "Size=120")
        WriteIni("ResizePc4.ini", "[JPG]", "Size=100", "AddStr=_4")
        WriteIni("ResizePic.ini", "[Setting]", "Use=9")
        Using f As New DropForm()
            f.Show()
            ' Use is 1-based, yet 9 selects the last slot, index 4; slot 1 then has no AddStr,
            ' hence u_s.
            Assert.Equal(4, Combo(f).SelectedIndex)
            f.Drop(src)
            Combo(f).SelectedIndex = 1
            f.Drop(src)
        End Using
        Assert.Equal({New Size(100, 75), New Size(120, 90)}, {"u_4.jpg", "u_s.jpg"}.Select(Function(n) SizeOf(Path.Combine(dir, n))))
    End Sub
End Class
