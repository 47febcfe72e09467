' Resizes dropped image files into JPEG copies, with every option read from INI files next to the
' application. The drop handler reads Setting/Use from ResizePic.ini to choose one of five profile
' files and reads size, frame, logo, quality, Exif and naming options from it. It expands dropped
' folders into their files, then scales each image and adds the frame and logo. It also copies
' Exif tags, asks before overwriting, and writes through SaveImage. GetINIValue and SetINIValue
' wrap the Win32 profile APIs. OnLoad and Button1_Click fill ComboBox1 with the five profile
' names, and changing its selection writes Setting/Use back. The window position is saved on close
' and restored on load.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Public Class Form1

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' ANSI profile read: copies the value, or lpDefault when the key is absent, into the buffer up
    ''' to nSize characters.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As UInt32, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As UInt32
    ''' <summary>
    ''' SetINIValue treats any nonzero return as success.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Long

    '処理
    Private Sub Form1_DragDrop(ByVal sender As Object, _
         ByVal e As System.Windows.Forms.DragEventArgs) _
         Handles MyBase.DragDrop

        ' Holds the full paths of every dropped item, files and folders alike.
        Dim fn() As String = CType(e.Data.GetData( _
            DataFormats.FileDrop, False), String())

        Dim iniName As String
        ' Maps the profile number to a file: "1" uses ResizePic.ini itself, "2" to "4" use
        ' ResizePc1 to ResizePc3, and anything else, including "5", uses ResizePc4.ini.
        Select Case GetINIValue("Setting", "Use", "1", GetAppPath() & "ResizePic.ini")
            Case "1"
                iniName = "ResizePic.ini"
            Case "2"
                iniName = "ResizePc1.ini"
            Case "3"
                iniName = "ResizePc2.ini"
            Case "4"
                iniName = "ResizePc3.ini"
            Case Else
                iniName = "ResizePc4.ini"
        End Select

        'サイズ
        Dim sBaseLen As String = GetINIValue("JPG", "Size", "640", GetAppPath() & iniName)
        Dim BaseLen As Integer = Integer.Parse(sBaseLen)
        ' Zero or negative sizes fall back to 640.
        If BaseLen < 1 Then BaseLen = 640

        '白枠サイズ
        Dim sFrame As String = GetINIValue("JPG", "Frame", "0", GetAppPath() & iniName)
        Dim Frame As Integer = Integer.Parse(sFrame)
        ' A frame wider than half the target size, or a negative one, is reset to 0. The
        ' comparison uses floating division, so BaseLen 641 still allows Frame 320.
        If Frame > (BaseLen / 2) Then
            Frame = 0
        ElseIf Frame < 0 Then
            Frame = 0
        End If

        'ロゴ
        Dim aFontName As String = GetINIValue("Logo", "FontName", "MS UI Gothic", GetAppPath() & iniName)
        Dim Dfontsize As Single = CType(GetINIValue("Logo", "FontSize", "12", _
                                                  GetAppPath() & iniName), Single)
        Dim fntcolor As System.Drawing.Color

        ' Becomes the alpha of the logo brush through Color.FromArgb, so it is clamped to 0..255:
        ' 0 hides the text and 255 draws it opaque.
        Dim trans As Integer = CType(GetINIValue("Logo", "Transparent", "50", _
                                                 GetAppPath() & iniName), Integer)
        If trans > 255 Then
            trans = 255
        ElseIf trans < 0 Then
            trans = 0
        End If

        '文字列ロゴ位置
        Dim mojiflag As String = GetINIValue("Logo", "Location", "4", GetAppPath() & iniName)

        'JPG品質
        Dim sQuality As String = GetINIValue("JPG", "Quality", "98", GetAppPath() & iniName)
        ' Clamped to the 1..100 range accepted as JPEG encoder quality.
        Dim Quality As Integer = Integer.Parse(sQuality)
        If Quality < 1 Then
            Quality = 1
        ElseIf Quality > 100 Then
            Quality = 100
        End If

        ' The logo text is drawn only when LGuse is anything other than "0".
        Dim LG As String = GetINIValue("Logo", "Str", "", GetAppPath() & iniName)
        Dim LGuse As String = GetINIValue("Logo", "Use", "0", GetAppPath() & iniName)

        ' FromHtml accepts #RRGGBB or a color name; its alpha is replaced by trans when the brush
        ' is built.
        fntcolor = ColorTranslator.FromHtml(GetINIValue("Logo", "FontColor", "#FFFFFF", GetAppPath() & iniName))

        ' For each Exif flag, only the exact text "1" counts as on; any other value is off.
        Dim Copy As String = GetINIValue("Exif", "Copy", "1", GetAppPath() & iniName)
        Dim ExifCopy As Boolean
        If Copy = "1" Then
            ExifCopy = True
        Else
            ExifCopy = False
        End If
        Dim SkipDate As String = GetINIValue("Exif", "SkipDate", "1", GetAppPath() & iniName)
        Dim ExifSkipDate As Boolean
        If SkipDate = "1" Then
            ExifSkipDate = True
        Else
            ExifSkipDate = False
        End If
        Dim SkipSerial As String = GetINIValue("Exif", "SkipSerial", "1", GetAppPath() & iniName)
        Dim ExifSkipSerial As Boolean
        If SkipSerial = "1" Then
            ExifSkipSerial = True
        Else
            ExifSkipSerial = False
        End If

        ' FrameShadow and FrameBlack are consulted only when Frame is above 0.
        Dim FrameShadow As String = GetINIValue("JPG", "FrameShadow", "0", GetAppPath() & iniName)
        Dim UseShadow As Boolean
        If FrameShadow = "1" Then
            UseShadow = True
        Else
            UseShadow = False
        End If
        Dim FrameBlack As String = GetINIValue("JPG", "FrameBlack", "0", GetAppPath() & iniName)
        Dim UseBlack As Boolean
        If FrameBlack = "1" Then
            UseBlack = True
        Else
            UseBlack = False
        End If

        'サイズ変更ファイル名追加文字列_s
        Dim AddStr As String = GetINIValue("JPG", "AddStr", "_s", _
                                           GetAppPath() & iniName)

        ' An empty FolderName tells GetResizeFileName to write the output beside the source file.
        Dim UseFolder As String = GetINIValue("JPG", "UseFolder", "0", _
                                           GetAppPath() & iniName)
        Dim FolderName As String
        If UseFolder = "1" Then
            FolderName = GetINIValue("JPG", "FolderName", "sub", _
                                           GetAppPath() & iniName)
        Else
            FolderName = ""
        End If

        ' Grows one slot per file through ReDim Preserve and stays Nothing when nothing is
        ' collected, for example when only an empty folder is dropped.
        Dim filedata() As String
        Dim cnt As Long = 0
        Dim FileCnt As Long = 0
        For FileCnt = 0 To fn.GetLength(0) - 1
            ' Folders are expanded one level only, and every file is taken whatever its extension;
            ' files that cannot load as images go to errexit2.
            If Directory.Exists(fn(FileCnt)) Then
                Dim fname As String
                For Each fname In Directory.GetFiles(fn(FileCnt), "*.*")
                    If File.Exists(fname) Then
                        ReDim Preserve filedata(cnt)
                        filedata.SetValue(fname, cnt)
                        cnt += 1
                    End If
                Next
            Else
                ReDim Preserve filedata(cnt)
                filedata.SetValue(fn(FileCnt), cnt)
                cnt += 1
            End If
        Next

        ' Nothing was collected, so the method returns and the label is left unchanged.
        If filedata Is Nothing Then Exit Sub

        ' Set after the first Yes to an overwrite prompt, so later existing names are overwritten
        ' without asking.
        Dim yespoint As Boolean = False
        Dim FileCntj As Long = 0
        For FileCntj = 0 To filedata.GetLength(0) - 1
            ' Set again on every pass because errexit2 clears the handler with On Error GoTo -1.
            ' An error in one file moves on to the next file.
            On Error GoTo errexit2
            Label1.Text = "縮小処理中...(" & CType(FileCntj + 1, String) & "/" & _
               CType(filedata.GetLength(0), String) & ")"

            ' Repaints now so the progress label updates while the loop blocks the message pump.
            Me.Refresh()

            ' FromFile keeps the source file open until img1.Dispose.
            Dim img1 As Bitmap = CType(System.Drawing.Image.FromFile(filedata(FileCntj)), Bitmap)
            Dim height1 As Integer
            Dim Width1 As Integer
            ' The longer side becomes BaseLen minus both frames and the other side keeps the
            ' ratio. For 4000x3000 with BaseLen 640 and Frame 20, the picture is 600x450. Square
            ' images take the second branch.
            If img1.Width > img1.Height Then
                Width1 = BaseLen - (Frame * 2)
                height1 = CType(img1.Height * (BaseLen - (Frame * 2)) / img1.Width, Integer)
            Else
                height1 = BaseLen - (Frame * 2)
                Width1 = CType(img1.Width * (BaseLen - (Frame * 2)) / img1.Height, Integer)
            End If
            ' Adding the frame back makes the outer longer side equal BaseLen, giving 640x490 in
            ' that example.
            If Frame > 0 Then
                Width1 = Width1 + (Frame * 2)
                height1 = height1 + (Frame * 2)
            End If

            Dim bm As New Bitmap(Width1, height1, _
            System.Drawing.Imaging.PixelFormat.Format24bppRgb)

            Dim g As Graphics = Graphics.FromImage(bm)

            ' A shadow is drawn only when there is a frame to hold it.
            If Frame > 0 And UseShadow = True Then

                Dim ShWidth As Integer

                ' The shadow is 60% of the frame, rounded, and capped at 6 once the frame exceeds
                ' 10: Frame 5 gives 3, Frame 1 gives 1, and Frame 20 gives 6.
                If Frame > 10 Then
                    ShWidth = 6
                Else
                    ShWidth = CType(Frame * 0.6, Integer)
                End If

                ' Paints the whole canvas in the frame color; the picture is drawn over its center
                ' afterwards.
                If UseBlack = True Then
                    g.FillRectangle(System.Drawing.Brushes.Black, 0, 0, Width1, height1)
                Else
                    g.FillRectangle(System.Drawing.Brushes.White, 0, 0, Width1, height1)
                End If

                Dim rect_r As New RectangleF
                ' A diagonal corner patch 1.5×ShWidth wide, starting half a shadow width inside
                ' the picture's bottom-right corner. With Width1 640, Frame 20 and ShWidth 6 it
                ' spans 617 to 626, and the part left of 620 is covered later by the picture.
                rect_r.X = CType(Width1 - Frame - ShWidth * 0.5, Single)
                rect_r.Y = CType(height1 - Frame - ShWidth * 0.5, Single)
                rect_r.Width = CType(ShWidth * 1.5, Single)
                rect_r.Height = CType(ShWidth * 1.5, Single)
                Dim LBrush1 As New LinearGradientBrush( _
                        rect_r, Color.Gray, Color.White, _
                        LinearGradientMode.ForwardDiagonal)
                g.FillRectangle(LBrush1, rect_r)
                LBrush1.Dispose()

                'グラデーションブラシの作成
                rect_r.X = CType(Frame + ShWidth, Single)
                ' A strip under the picture, ShWidth high, that begins ShWidth in from the
                ' picture's left edge and fades from gray to white downward. In the example it
                ' runs from x 26 for 594 pixels.
                rect_r.Y = CType(height1 - Frame, Single)
                rect_r.Width = CType(Width1 - (Frame * 2) - ShWidth, Single)
                rect_r.Height = CType(ShWidth, Single)
                Dim LBrush2 As New LinearGradientBrush( _
                    rect_r, Color.Gray, Color.White, _
                    LinearGradientMode.Vertical)

                '四角の描画
                g.FillRectangle(LBrush2, rect_r)

                'リソースの解放
                LBrush2.Dispose()

                'グラデーションブラシの作成
                rect_r.X = CType(Width1 - Frame, Single)
                ' The matching strip on the right side, ShWidth wide, starting ShWidth below the
                ' picture's top and fading from gray to white to the right.
                rect_r.Y = CType(Frame + ShWidth, Single)
                rect_r.Width = CType(ShWidth, Single)
                rect_r.Height = CType(height1 - (Frame * 2) - ShWidth, Single)
                Dim LBrush3 As New LinearGradientBrush( _
                    rect_r, Color.Gray, Color.White, _
                    LinearGradientMode.Horizontal)

                '四角の描画
                g.FillRectangle(LBrush3, rect_r)

                'リソースの解放
                LBrush3.Dispose()

            ElseIf Frame > 0 Then
                If UseBlack = True Then
                    g.FillRectangle(System.Drawing.Brushes.Black, 0, 0, Width1, height1)
                Else
                    g.FillRectangle(System.Drawing.Brushes.White, 0, 0, Width1, height1)
                End If
            End If

            'ハイクオリティリサイズ
            g.InterpolationMode = InterpolationMode.HighQualityBicubic
            ' Draws the source into the inner rectangle, leaving Frame pixels on each side. With
            ' Frame 0 it fills the whole bitmap.
            g.DrawImage(img1, _
                        Frame, Frame, _
                        Width1 - (Frame * 2), height1 - (Frame * 2))

            ' Created for every file even when no logo is drawn; it is disposed on the normal, No
            ' and Cancel paths.
            Dim drawFont As New System.Drawing.Font(aFontName, Dfontsize)

            If LGuse <> "0" Then

                '文字列の下地にするのに適した長方形を計算する
                Dim drawBrush As New SolidBrush( _
                        Color.FromArgb(trans, fntcolor))
                Dim drawFormat As New System.Drawing.StringFormat()
                ' Measured with Width1 as the layout width, so long text wraps to the image width;
                ' the size right- and bottom-aligns the text 4 pixels inside the frame.
                Dim strSize As System.Drawing.SizeF = _
                g.MeasureString(LG, drawFont, Width1, drawFormat)
                '文字列を描画する
                Select Case mojiflag
                    ' Location "1" is top-left, "2" top-right and "3" bottom-left; any other
                    ' value, including the default "4", is bottom-right. For example, text 100
                    ' wide on a 640 canvas with Frame 20 starts at x 516.
                    Case "1" '左上
                        g.DrawString(LG, drawFont, _
                            drawBrush, CType(Frame + 4, Single), _
                            CType(Frame + 4, Single))
                    Case "2" '右上
                        g.DrawString(LG, drawFont, drawBrush, _
                            Width1 - strSize.Width - Frame - 4, _
                            CType(Frame + 4, Single))
                    Case "3" '左下
                        g.DrawString(LG, drawFont, drawBrush, _
                            CType(Frame + 4, Single), _
                            height1 - strSize.Height - Frame - 4)
                    Case Else '右下
                        g.DrawString(LG, drawFont, drawBrush, _
                            Width1 - strSize.Width - Frame - 4, _
                            height1 - strSize.Height - Frame - 4)
                End Select
                drawBrush.Dispose()
                drawFormat.Dispose()
            End If

            ' From here a tag that fails to copy is skipped without stopping the save.
            On Error Resume Next

            If ExifCopy Then
                Dim prop As PropertyItem
                Dim propId As Integer
                For Each propId In img1.PropertyIdList
                    prop = img1.GetPropertyItem(propId)
                    ' With neither skip flag set every tag is copied. Otherwise the Exif date tags
                    ' 36867, 36868 and 306 and the MakerNote tag 37500 are left out according to
                    ' the two flags.
                    If ExifSkipDate = False And ExifSkipSerial = False Then
                        '全コピー
                        bm.SetPropertyItem(prop)
                    Else
                        '撮影日、DateTime、DateTimeDigitize
                        If ExifSkipDate And (prop.Id = 36867 Or prop.Id = 36868 Or prop.Id = 306) Then
                            ' Jumps to the end of the loop body, so only this tag is skipped.
                            GoTo SkipWriteMeta
                        End If
                        'シリアル
                        If ExifSkipSerial And prop.Id = 37500 Then
                            GoTo SkipWriteMeta
                        End If
                        bm.SetPropertyItem(prop)
                    End If
SkipWriteMeta:
                Next
            End If

            ' Restores the per-file error jump for the prompt and the save.
            On Error GoTo errexit2
            '上書き確認
            If yespoint = False Then
                ' SaveImage gives the name the .jpg extension, so the check looks for that name.
                If System.IO.File.Exists(System.IO.Path.ChangeExtension(GetResizeFileName(filedata(FileCntj), AddStr, FolderName), ".jpg")) = True Then
                    ' Yes overwrites this file and all later ones. No skips only this file but
                    ' still disposes its objects. Cancel stops the whole batch.
                    Dim res As MsgBoxResult = MsgBox("同名のファイルが既に存在します。上書きしますか？", MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel)
                    If res = MsgBoxResult.Yes Then
                        yespoint = True
                    ElseIf res = MsgBoxResult.Cancel Then
                        ' Disposed here because CallCancel lies outside the loop, past the normal
                        ' dispose steps.
                        drawFont.Dispose()
                        g.Dispose()
                        bm.Dispose()
                        img1.Dispose()
                        GoTo CallCancel
                    ElseIf res = MsgBoxResult.No Then
                        GoTo SkipWrite
                    End If
                End If
            End If

            ' SaveImage adds the .jpg extension to names that come back without one.
            SaveImage(bm, GetResizeFileName(filedata(FileCntj), AddStr, FolderName), Quality)

SkipWrite:

            drawFont.Dispose()

            g.Dispose()
            bm.Dispose()
            img1.Dispose()

errexit2:
            ' Clears the active error so the next pass can set its handler again; successful files
            ' also pass through here.
            On Error GoTo -1

        Next FileCntj
        ' The doubled ampersand shows as a single & in the label.
        Label1.Text = "処理画像をDrag&&Drop"
        Exit Sub
' Reached only when the user answers Cancel to an overwrite prompt.
CallCancel:
        Label1.Text = "処理画像をDrag&&Drop"
        MsgBox("処理を中断しました。", MsgBoxStyle.Information)
    End Sub
    Private Sub Form1_DragEnter(ByVal sender As Object, _
      ByVal e As System.Windows.Forms.DragEventArgs) _
      Handles MyBase.DragEnter

        ' Only file drops show the Copy cursor; for other data the drop is refused and DragDrop is
        ' not raised.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    ''' <summary>
    ''' AddStr goes before the extension and the extension becomes .jpg, so C:\p\a.png with "_s" and
    ''' "sub" gives C:\p\sub\a_s.jpg. With FolderName set the folder is also created, even when the
    ''' call is only for the existence check. A name with no dot after its last separator gets AddStr
    ''' and no extension, which SaveImage then adds. Paths split and join on the platform's
    ''' separator, "/" under Mono.
    ''' </summary>
    Public Function GetResizeFileName(ByVal fname As String, ByVal AddStr As String, ByVal FolderName As String) As String
        ' A bare name with no separator puts FolderName relative to the current directory.
        If FolderName <> "" Then
            Dim slashpos As Integer = fname.LastIndexOf(IO.Path.DirectorySeparatorChar)
            Dim ppos As Integer = fname.LastIndexOf(".")
            If slashpos < 0 Then
                If ppos < 0 Then
                    GetResizeFileName = FolderName & IO.Path.DirectorySeparatorChar & fname & AddStr
                    System.IO.Directory.CreateDirectory(FolderName)
                Else
                    GetResizeFileName = FolderName & IO.Path.DirectorySeparatorChar & fname.Substring(0, ppos) & AddStr & ".jpg"
                    System.IO.Directory.CreateDirectory(FolderName)
                End If
            Else
                ' A dot before the last separator lies in a folder name, so C:\a.b\file becomes
                ' C:\a.b\sub\file_s with no extension.
                If ppos < slashpos Then
                    GetResizeFileName = fname.Substring(0, slashpos) & IO.Path.DirectorySeparatorChar & FolderName & IO.Path.DirectorySeparatorChar & fname.Substring(slashpos + 1) & AddStr
                Else
                    GetResizeFileName = fname.Substring(0, slashpos) & IO.Path.DirectorySeparatorChar & FolderName & IO.Path.DirectorySeparatorChar & fname.Substring(slashpos + 1, ppos - slashpos - 1) & AddStr & ".jpg"
                End If
                System.IO.Directory.CreateDirectory(fname.Substring(0, slashpos) & IO.Path.DirectorySeparatorChar & FolderName)
            End If
        Else
            Dim ppos As Integer = fname.LastIndexOf(".")
            ' Also true when there is neither a dot nor a separator (-1 <= -1), so "file" becomes
            ' "file_s".
            If ppos <= fname.LastIndexOf(IO.Path.DirectorySeparatorChar) Then
                GetResizeFileName = fname & AddStr
            Else
                GetResizeFileName = fname.Substring(0, ppos) & AddStr & ".jpg"
            End If
        End If
    End Function

    ''' <summary>
    ''' Drops are refused while the dialog is open. Afterwards all five profile names are read again
    ''' and the active one is reselected.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim setform2 As New Form2
        Me.AllowDrop = False
        setform2.ShowDialog(Me)
        setform2.Dispose()
        ComboBox1.Items.Clear()
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定1", GetAppPath() & "ResizePic.ini"))
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定2", GetAppPath() & "ResizePc1.ini"))
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定3", GetAppPath() & "ResizePc2.ini"))
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定4", GetAppPath() & "ResizePc3.ini"))
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定5", GetAppPath() & "ResizePc4.ini"))
        Dim UseIni As String = GetINIValue("Setting", "Use", "1", GetAppPath() & "ResizePic.ini")
        Select Case UseIni
            Case "1"
                ComboBox1.SelectedIndex = 0
            Case "2"
                ComboBox1.SelectedIndex = 1
            Case "3"
                ComboBox1.SelectedIndex = 2
            Case "4"
                ComboBox1.SelectedIndex = 3
            Case Else
                ComboBox1.SelectedIndex = 4
        End Select
        Me.AllowDrop = True
    End Sub

    Private Sub SaveImage(ByVal bm As Bitmap, ByVal fileName As String, ByVal quality As Integer)
        ' JPEG圧縮レベルを設定する
        Dim encPs As New EncoderParameters(1)
        ' The quality level goes to the JPEG encoder as its only parameter.
        Dim encP As New EncoderParameter(System.Drawing.Imaging.Encoder.Quality, quality)
        encPs.Param(0) = encP

        ' JPEGのImageCodecInfoオブジェクトを取得
        Dim ici As ImageCodecInfo = GetEncoderInfo("image/jpeg")
        '拡張子を取得する
        Dim ext As String = ici.FilenameExtension.Split(";"c)(0)
        ' The JPEG codec lists patterns such as *.JPG separated by semicolons; the first one gives
        ' ".JPG", lowercased to ".jpg". The overwrite check looks for that same name.
        ext = System.IO.Path.GetExtension(ext).ToLower()
        'ファイル名に拡張子を設定する
        Dim saveFileName As String = System.IO.Path.ChangeExtension(fileName, ext)
        ' 保存
        bm.Save(saveFileName, ici, encPs)
    End Sub
    ''' <summary>
    ''' Searches the installed encoders by exact MIME type and returns Nothing if none matches.
    ''' </summary>
    Private Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next j
        Return Nothing
    End Function
    ''' <summary>
    ''' Uses a 256-character buffer, so longer values come back truncated.
    ''' </summary>
    Public Function GetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Def As String, ByVal ININame As String) As String
        Dim Value As New StringBuilder(256)
        GetPrivateProfileString(Section, KEY, Def, Value, Convert.ToUInt32(Value.Capacity), ININame)
        GetINIValue = Value.ToString
    End Function

    ''' <summary>
    ''' Returns True when the API reports success.
    ''' </summary>
    Public Function SetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Value As String, ByVal ININame As String) As Boolean

        Return WritePrivateProfileString(Section, KEY, Value, ININame) <> 0
    End Function

    ''' <summary>
    ''' Saves the window's top-left corner; the Long values are converted to text implicitly when
    ''' passed.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim poschkX As Long = Me.Left
        Dim poschkY As Long = Me.Top
        SetINIValue("Window", "Set1PosX", poschkX, GetAppPath() & "ResizePic.ini")
        SetINIValue("Window", "Set1PosY", poschkY, GetAppPath() & "ResizePic.ini")
    End Sub

    ''' <summary>
    ''' Uses 6 when a key is missing, and 150 or 200 when the stored text is not numeric.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Dim PropX As String = GetINIValue("Window", "Set1PosX", "6", GetAppPath() & "ResizePic.ini")
        Dim PropY As String = GetINIValue("Window", "Set1PosY", "6", GetAppPath() & "ResizePic.ini")
        If IsNumeric(PropY) Then
            Me.Top = CType(PropY, Long)
        Else
            Me.Top = 200
        End If
        If IsNumeric(PropX) Then
            Me.Left = CType(PropX, Long)
        Else
            Me.Left = 150
        End If
        ' Each profile shows its Name/Name value, or a numbered default name when the key is
        ' missing.
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定1", GetAppPath() & "ResizePic.ini"))
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定2", GetAppPath() & "ResizePc1.ini"))
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定3", GetAppPath() & "ResizePc2.ini"))
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定4", GetAppPath() & "ResizePc3.ini"))
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定5", GetAppPath() & "ResizePc4.ini"))
        ' Setting SelectedIndex raises SelectedIndexChanged, which writes the same Use value back.
        Dim UseIni As String = GetINIValue("Setting", "Use", "1", GetAppPath() & "ResizePic.ini")
        Select Case UseIni
            Case "1"
                ComboBox1.SelectedIndex = 0
            Case "2"
                ComboBox1.SelectedIndex = 1
            Case "3"
                ComboBox1.SelectedIndex = 2
            Case "4"
                ComboBox1.SelectedIndex = 3
            Case Else
                ComboBox1.SelectedIndex = 4
        End Select
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Reverses the mapping used by the drop handler: indexes 0 to 3 store "1" to "4", and any
        ' other index, -1 included, stores "5".
        Select Case ComboBox1.SelectedIndex
            Case 0
                SetINIValue("Setting", "Use", "1", GetAppPath() & "ResizePic.ini")
            Case 1
                SetINIValue("Setting", "Use", "2", GetAppPath() & "ResizePic.ini")
            Case 2
                SetINIValue("Setting", "Use", "3", GetAppPath() & "ResizePic.ini")
            Case 3
                SetINIValue("Setting", "Use", "4", GetAppPath() & "ResizePic.ini")
            Case Else
                SetINIValue("Setting", "Use", "5", GetAppPath() & "ResizePic.ini")
        End Select
    End Sub
End Class
