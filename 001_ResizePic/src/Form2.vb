' Edits five saved settings slots for image resizing, each an INI file beside the program, and
' records which slot is active. ResizePic.ini doubles as slot 0 and as the store for the window
' position and the active slot number. ResizePc1.ini through ResizePc4.ini hold slots 1 to 4.
' OnLoad fills the combo with slot names and loads the active slot through LoadIni, and Button1
' writes it back through SaveIni. Two shared flags coordinate the handlers: g_changeFlg marks
' unsaved edits, and g_reentFlg makes ComboBox1_SelectedIndexChanged ignore selection changes the
' code makes itself.
Imports System.Runtime.InteropServices

Public Class Form2

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化処理を追加します。

    End Sub

    ''' <summary>
    ''' Dirty flag. Every edit handler below sets it, LoadIni clears it after filling the controls,
    ''' and ComboBox1_SelectedIndexChanged reads it to decide whether to ask about saving before
    ''' switching slots.
    ''' </summary>
    Public g_changeFlg As Boolean = False
    ''' <summary>
    ''' Index of the slot whose values the controls currently show, so it is the slot SaveIni writes
    ''' when the user saves during a switch. It stays -1 until OnLoad sets it.
    ''' </summary>
    Public g_comboIndex As Integer = -1
    ''' <summary>
    ''' Set just before code changes the combo selection or items; the next
    ''' ComboBox1_SelectedIndexChanged clears it and returns without prompting or reloading.
    ''' </summary>
    Public g_reentFlg As Boolean = False

    ''' <summary>
    ''' Marks the form dirty and enables the logo text box only while logo drawing is on. LoadIni
    ''' repeats the same enable rule because the check may not change when a slot loads.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
        If CheckBox1.Checked = True Then
            TextBox1.Enabled = True
        Else
            TextBox1.Enabled = False
        End If
    End Sub

    'API宣言(Shift-JISのファイルを読み込み
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
    (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As UInteger, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As UInteger
    ''' <summary>
    ''' ANSI write counterpart of the read declaration above. A zero return means failure, which
    ''' SetINIValue turns into False.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
    (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Long

    ''' <summary>
    ''' Wires Enter and Esc to Button1 and Button2, restores the window position, fills the slot
    ''' names and loads the active slot.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2

        '座標設定
        Dim iniPosX, iniPosY As String
        ' The INI defaults 6 and 80 apply only when the key is missing. The 200/150 fallbacks
        ' below apply only when a key exists but is not numeric.
        iniPosX = GetINIValue("Window", "Set2PosX", "6", GetAppPath() & "ResizePic.ini")
        iniPosY = GetINIValue("Window", "Set2PosY", "80", GetAppPath() & "ResizePic.ini")
        If IsNumeric(iniPosY) Then
            Me.Top = CLng(iniPosY)
        Else
            'デフォルト座標
            Me.Top = 200
        End If
        If IsNumeric(iniPosX) Then
            Me.Left = CLng(iniPosX)
        Else
            'デフォルト座標
            Me.Left = 150
        End If

        '設定名称を読み込む
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定1", GetAppPath() & "ResizePic.ini"))
        ' Each combo item comes from the Name key of its own file, in index order 0 to 4, so the
        ' item index doubles as the slot index used by LoadIni and SaveIni.
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定2", GetAppPath() & "ResizePc1.ini"))
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定3", GetAppPath() & "ResizePc2.ini"))
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定4", GetAppPath() & "ResizePc3.ini"))
        ComboBox1.Items.Add(GetINIValue("Name", "Name", "設定5", GetAppPath() & "ResizePc4.ini"))

        'アクティブな設定を記憶
        Dim setNo As String
        ' Button1_Click stores the active slot as combo index plus one, so "1" to "4" here map to
        ' indexes 0 to 3.
        setNo = GetINIValue("Setting", "Use", "1", GetAppPath() & "ResizePic.ini")

        ' Any other text, including "5", a missing key read as "1" aside, or an unparsable value,
        ' selects index 4.
        Select Case setNo
            Case "1"
                ' Raising g_reentFlg makes the SelectedIndexChanged fired by this assignment
                ' return early instead of prompting or loading. The flag is lowered again
                ' afterward in case no event fired.
                g_reentFlg = True
                ComboBox1.SelectedIndex = 0
                g_reentFlg = False
            Case "2"
                g_reentFlg = True
                ComboBox1.SelectedIndex = 1
                g_reentFlg = False
            Case "3"
                g_reentFlg = True
                ComboBox1.SelectedIndex = 2
                g_reentFlg = False
            Case "4"
                g_reentFlg = True
                ComboBox1.SelectedIndex = 3
                g_reentFlg = False
            Case Else
                g_reentFlg = True
                ComboBox1.SelectedIndex = 4
                g_reentFlg = False
        End Select

        ' The slot is loaded here explicitly because the event handler skipped it.
        g_comboIndex = ComboBox1.SelectedIndex
        LoadIni(g_comboIndex)
    End Sub

    ''' <summary>
    ''' Maps the slot index to its file and copies every key into the controls, using built-in
    ''' defaults for missing keys. It ends by clearing the dirty flag, since setting the controls
    ''' fires their change handlers.
    ''' </summary>
    Private Sub LoadIni(ByVal IniIndex As Integer)
        Dim fontName As String
        Dim fontSize As Single
        Dim setNo As String
        Dim iniName As String

        ' Indexes outside 0 to 3, including -1, fall to ResizePc4.ini, matching the mapping in
        ' SaveIni.
        Select Case IniIndex
            Case 0
                iniName = "ResizePic.ini"
            Case 1
                iniName = "ResizePc1.ini"
            Case 2
                iniName = "ResizePc2.ini"
            Case 3
                iniName = "ResizePc3.ini"
            Case Else
                iniName = "ResizePc4.ini"
        End Select

        ' Addition binds tighter than concatenation, so index 2 yields the default name "設定3", the
        ' same default OnLoad gives that slot.
        TextBox8.Text = GetINIValue("Name", "Name", "設定" & IniIndex + 1, GetAppPath() & iniName)

        TextBox1.Text = GetINIValue("Logo", "Str", "", GetAppPath() & iniName)

        setNo = GetINIValue("Logo", "Use", "0", GetAppPath() & iniName)
        ' Only the exact text "1" turns a flag on. "0", "true" or any other value reads as off,
        ' and the same rule holds for every on/off key below.
        If setNo <> "1" Then
            CheckBox1.Checked = False
        Else
            CheckBox1.Checked = True
        End If
        If CheckBox1.Checked = True Then
            TextBox1.Enabled = True
        Else
            TextBox1.Enabled = False
        End If

        fontName = GetINIValue("Logo", "FontName", "MS UI Gothic", GetAppPath() & iniName)
        ' The text is converted to Single implicitly, so the stored value must parse as a number.
        ' The label then shows the face name in that font.
        fontSize = GetINIValue("Logo", "FontSize", "12", GetAppPath() & iniName)
        Label4.Text = fontName
        Label4.Font = New System.Drawing.Font(fontName, fontSize, System.Drawing.FontStyle.Regular)

        ' FromHtml accepts hex forms such as "#FFFFFF" as well as named colors. SaveIni writes the
        ' color back with ToHtml.
        Label4.ForeColor = System.Drawing.ColorTranslator.FromHtml( _
                      GetINIValue("Logo", "FontColor", "#FFFFFF", GetAppPath() & iniName))

        TextBox4.Text = GetINIValue("Logo", "Transparent", "50", GetAppPath() & iniName)

        '指定なしの場合はデフォルトを右下へ
        setNo = GetINIValue("Logo", "Location", "4", GetAppPath() & iniName)
        ' Location "1" to "3" select the matching radio button; anything else, including the
        ' default "4", selects RadioButton4.
        Select Case setNo
            Case "1"
                RadioButton1.Checked = True
            Case "2"
                RadioButton2.Checked = True
            Case "3"
                RadioButton3.Checked = True
            Case Else
                RadioButton4.Checked = True
        End Select

        TextBox3.Text = GetINIValue("JPG", "Size", "640", GetAppPath() & iniName)
        TextBox2.Text = GetINIValue("JPG", "Quality", "98", GetAppPath() & iniName)

        'デフォルトはEXIFコピーモード
        setNo = GetINIValue("Exif", "Copy", "1", GetAppPath() & iniName)
        If setNo <> "1" Then
            CheckBox2.Checked = False
        Else
            CheckBox2.Checked = True
        End If
        ' The date-skip option can only be changed while EXIF copying is on, the same rule
        ' CheckBox2_CheckedChanged applies during editing.
        If CheckBox2.Checked = True Then
            CheckBox3.Enabled = True
        Else
            CheckBox3.Enabled = False
        End If

        ' The skip options are still loaded when copying is off, so their saved state survives a
        ' disabled checkbox.
        setNo = GetINIValue("Exif", "SkipDate", "1", GetAppPath() & iniName)
        If setNo <> "1" Then
            CheckBox3.Checked = False
        Else
            CheckBox3.Checked = True
        End If
        setNo = GetINIValue("Exif", "SkipSerial", "1", GetAppPath() & iniName)
        If setNo <> "1" Then
            CheckBox7.Checked = False
        Else
            CheckBox7.Checked = True
        End If

        TextBox5.Text = GetINIValue("JPG", "AddStr", "_s", GetAppPath() & iniName)

        setNo = GetINIValue("JPG", "UseFolder", "0", GetAppPath() & iniName)
        If setNo <> "1" Then
            CheckBox4.Checked = False
        Else
            CheckBox4.Checked = True
        End If
        If CheckBox4.Checked = True Then
            TextBox6.Enabled = True
        Else
            TextBox6.Enabled = False
        End If

        ' The shadow and black-frame flags load independently; nothing here stops both from being
        ' on.
        setNo = GetINIValue("JPG", "FrameShadow", "0", GetAppPath() & iniName)
        If setNo <> "1" Then
            CheckBox5.Checked = False
        Else
            CheckBox5.Checked = True
        End If
        setNo = GetINIValue("JPG", "FrameBlack", "0", GetAppPath() & iniName)
        If setNo <> "1" Then
            CheckBox6.Checked = False
        Else
            CheckBox6.Checked = True
        End If

        TextBox6.Text = GetINIValue("JPG", "FolderName", "sub", GetAppPath() & iniName)
        TextBox7.Text = GetINIValue("JPG", "Frame", "0", GetAppPath() & iniName)

        ' Must come last. Every assignment above may have raised a change handler that set the
        ' flag, which would otherwise cause a false save prompt.
        g_changeFlg = False
    End Sub

    ''' <summary>
    ''' Saves the selected slot and records it in ResizePic.ini as the active slot, written as index
    ''' plus one (index 3 writes "4").
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' SaveIni rewrites the selected combo item, so the flag shields that change from the
        ' SelectedIndexChanged handler. It is lowered again at the end in case no event consumed
        ' it.
        g_reentFlg = True

        Select Case ComboBox1.SelectedIndex
            Case 0
                SetINIValue("Setting", "Use", "1", GetAppPath() & "ResizePic.ini")
                SaveIni(0)
            Case 1
                SetINIValue("Setting", "Use", "2", GetAppPath() & "ResizePic.ini")
                SaveIni(1)
            Case 2
                SetINIValue("Setting", "Use", "3", GetAppPath() & "ResizePic.ini")
                SaveIni(2)
            Case 3
                SetINIValue("Setting", "Use", "4", GetAppPath() & "ResizePic.ini")
                SaveIni(3)
            Case Else
                SetINIValue("Setting", "Use", "5", GetAppPath() & "ResizePic.ini")
                SaveIni(4)
        End Select
        g_reentFlg = False
    End Sub

    ''' <summary>
    ''' Writes every control back to the slot's file, using the same index-to-file mapping as
    ''' LoadIni. Each on/off flag is written as "1" or "0" so LoadIni reads it back unchanged.
    ''' </summary>
    Private Sub SaveIni(ByVal IniIndex As Integer)
        Dim setNo As String
        Dim iniName As String

        Select Case IniIndex
            Case 0
                iniName = "ResizePic.ini"
            Case 1
                iniName = "ResizePc1.ini"
            Case 2
                iniName = "ResizePc2.ini"
            Case 3
                iniName = "ResizePc3.ini"
            Case Else
                iniName = "ResizePc4.ini"
        End Select
        ' Name, FontName and FontColor are written whatever their state, so an empty text box
        ' stores an empty value, and LoadIni then shows that empty string rather than the default.
        Call SetINIValue("Name", "Name", TextBox8.Text, GetAppPath() & iniName)

        If CheckBox1.Checked = True Then
            Call SetINIValue("Logo", "Use", "1", GetAppPath() & iniName)
        Else
            Call SetINIValue("Logo", "Use", "0", GetAppPath() & iniName)
        End If

        Call SetINIValue("Logo", "Str", TextBox1.Text, GetAppPath() & iniName)
        Call SetINIValue("Logo", "FontName", Label4.Font.Name, GetAppPath() & iniName)
        ' Font size is a Single turned into text implicitly, so LoadIni's implicit parse reads it
        ' back.
        Call SetINIValue("Logo", "FontSize", Label4.Font.Size, GetAppPath() & iniName)

        Call SetINIValue("Logo", "FontColor", System.Drawing.ColorTranslator.ToHtml( _
                      Label4.ForeColor), GetAppPath() & iniName)

        Call SetINIValue("Logo", "Transparent", TextBox4.Text, GetAppPath() & iniName)
        ' Exactly one radio button is expected to be checked. If none is, "4" is still written.
        If RadioButton1.Checked = True Then
            setNo = "1"
        ElseIf RadioButton2.Checked = True Then
            setNo = "2"
        ElseIf RadioButton3.Checked = True Then
            setNo = "3"
        Else
            setNo = "4"
        End If
        Call SetINIValue("Logo", "Location", setNo, GetAppPath() & iniName)

        Call SetINIValue("JPG", "Size", TextBox3.Text, GetAppPath() & iniName)
        Call SetINIValue("JPG", "Quality", TextBox2.Text, GetAppPath() & iniName)
        Call SetINIValue("JPG", "AddStr", TextBox5.Text, GetAppPath() & iniName)
        Call SetINIValue("JPG", "FolderName", TextBox6.Text, GetAppPath() & iniName)

        Call SetINIValue("JPG", "Frame", TextBox7.Text, GetAppPath() & iniName)

        If CheckBox2.Checked = True Then
            Call SetINIValue("Exif", "Copy", "1", GetAppPath() & iniName)
        Else
            Call SetINIValue("Exif", "Copy", "0", GetAppPath() & iniName)
        End If
        If CheckBox3.Checked = True Then
            Call SetINIValue("Exif", "SkipDate", "1", GetAppPath() & iniName)
        Else
            Call SetINIValue("Exif", "SkipDate", "0", GetAppPath() & iniName)
        End If
        If CheckBox7.Checked = True Then
            Call SetINIValue("Exif", "SkipSerial", "1", GetAppPath() & iniName)
        Else
            Call SetINIValue("Exif", "SkipSerial", "0", GetAppPath() & iniName)
        End If
        If CheckBox4.Checked = True Then
            Call SetINIValue("JPG", "UseFolder", "1", GetAppPath() & iniName)
        Else
            Call SetINIValue("JPG", "UseFolder", "0", GetAppPath() & iniName)
        End If
        If CheckBox5.Checked = True Then
            Call SetINIValue("JPG", "FrameShadow", "1", GetAppPath() & iniName)
        Else
            Call SetINIValue("JPG", "FrameShadow", "0", GetAppPath() & iniName)
        End If
        If CheckBox6.Checked = True Then
            Call SetINIValue("JPG", "FrameBlack", "1", GetAppPath() & iniName)
        Else
            Call SetINIValue("JPG", "FrameBlack", "0", GetAppPath() & iniName)
        End If

        ' Renames the combo entry to the saved name. Callers raise g_reentFlg around this in case
        ' replacing the selected item raises SelectedIndexChanged.
        ComboBox1.Items(IniIndex) = TextBox8.Text
    End Sub

    ''' <summary>
    ''' Turning EXIF copying off disables the date-skip option without changing its checked state,
    ''' so that state is still saved.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
        If CheckBox2.Checked = True Then
            CheckBox3.Enabled = True
        Else
            CheckBox3.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick the logo font and color, seeded from Label4, which serves as the only
    ''' store of those values between LoadIni and SaveIni.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        Dim fd As System.Windows.Forms.FontDialog = Me.FontDialog1
        Dim fontName As String
        Dim fontSize As Single

        ' Shows the color picker and limits sizes to 4 to 72 points.
        fd.ShowColor = True
        fd.MinSize = 4
        fd.MaxSize = 72

        fontName = Label4.Font.Name
        fontSize = Label4.Font.Size
        fd.Font = New System.Drawing.Font(fontName, fontSize, System.Drawing.FontStyle.Regular)
        fd.Color = Label4.ForeColor
        If fd.ShowDialog() = DialogResult.OK Then
            Label4.Text = fd.Font.Name
            ' Only the name and size are kept and the style is forced to Regular, since only those
            ' two are saved. Changing the label fires Label4_FontChanged, which marks the form
            ' dirty.
            Label4.Font = New System.Drawing.Font(fd.Font.Name, fd.Font.Size, System.Drawing.FontStyle.Regular)
            Label4.ForeColor = fd.Color
        End If
        fd = Nothing
    End Sub

    ''' <summary>
    ''' Reads one value through the ANSI API with a 256-character buffer. The API cuts longer values
    ''' to fit the buffer and returns Def when the key or file is missing.
    ''' </summary>
    Function GetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Def As String, ByVal ININame As String) As String
        '--------
        'iniファイル読み込み処理
        'Section:セクション名String
        'KEY:KEY名String
        'Def:KEYが読み込めなかった時のデフォルト値String
        'ININAME:INIファイルフルパス名String
        '--------
        Dim sb As New System.Text.StringBuilder(256)

        ' The buffer's capacity is passed as the size so the API never writes past it. The
        ' returned length is ignored because ToString reads up to the terminating null.
        GetPrivateProfileString(Section, KEY, Def, sb, Convert.ToUInt32(sb.Capacity), ININame)
        GetINIValue = sb.ToString
    End Function

    Function SetINIValue(ByVal Section As String, ByVal KEY As String, ByVal Value As String, ByVal ININame As String) As Boolean

        '・・メモ
        '(1)セクション内にキーが存在しない場合:セクションの直下に追加する
        '(2)セクション内にキーが存在する場合:キーのバリューを書き変える
        '(3)セクションが存在しない場合:セクションとキーを追加する
        '外部告Fファイルにセクションやキーが存在しない場合でも、アプリケーション側から書き込み処理を行うことができる。
        '書き込む毎にファイルが開かれ、i びになるため、小さなファイルでも書き込み周期を1秒毎などに抑えないとファ

        '書き込み処理
        'Section:セクション名String
        'KEY:キー名String
        'Value:キーのバリューString
        'ININAME:外部告Fファイルのフルパス名String
        '呼び出し例:SetINIValue("DataDirectory", "User", "User1", "c:\VisualBasic\Practice\W98.ini")

        Dim rtn As Long
        ' The Long result is compared only with zero. Every caller in this form ignores the
        ' Boolean this function returns.
        rtn = WritePrivateProfileString(Section, KEY, Value, ININame)
        If rtn = 0 Then
            '書き込み失敗時の処理
            SetINIValue = False
        Else
            SetINIValue = True
        End If

    End Function

    ''' <summary>
    ''' Saves the window position to ResizePic.ini on every close, whether or not the settings were
    ''' saved.
    ''' </summary>
    Private Sub Form2_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        '座標を記憶
        Dim setPosX, setPosY As Long
        setPosX = Me.Left
        setPosY = Me.Top
        ' The Long values become text implicitly, in the form OnLoad's IsNumeric check accepts.
        Call SetINIValue("Window", "Set2PosX", setPosX, GetAppPath() & "ResizePic.ini")
        Call SetINIValue("Window", "Set2PosY", setPosY, GetAppPath() & "ResizePic.ini")
    End Sub

    ''' <summary>
    ''' Output folder name is editable only while the subfolder option is on, matching the rule in
    ''' LoadIni.
    ''' </summary>
    Private Sub CheckBox4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox4.CheckedChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
        If CheckBox4.Checked = True Then
            TextBox6.Enabled = True
        Else
            TextBox6.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' This handler and the similar ones below only mark the form dirty, so a later slot switch
    ''' asks whether to save.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    ''' <summary>
    ''' One handler covers both font and color changes, since Button3 and LoadIni can change either.
    ''' </summary>
    Private Sub Label4_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label4.FontChanged, Label4.ForeColorChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    Private Sub RadioButton3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    Private Sub RadioButton4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton4.CheckedChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox4.TextChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    Private Sub TextBox5_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox5.TextChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    Private Sub TextBox7_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox7.TextChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    Private Sub CheckBox5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox5.CheckedChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    Private Sub TextBox6_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox6.TextChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    ''' <summary>
    ''' Handles both EXIF skip options.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged, CheckBox7.CheckedChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    ''' <summary>
    ''' Switches the shown slot, first offering to save pending edits to the slot being left.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' A change made by the code itself; the flag is consumed here so only one event is
        ' skipped.
        If g_reentFlg = True Then
            g_reentFlg = False
            Exit Sub
        End If
        ' Yes saves to g_comboIndex, the slot being left, before loading the new one. Cancel keeps
        ' the current values and selection.
        If g_changeFlg = True Then
            Dim msgResult As MsgBoxResult
            ' On No the edits are dropped when LoadIni reloads below.
            msgResult = MsgBox("変更された設定を保存しますか？", MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question)
            If msgResult = MsgBoxResult.Yes Then
                g_reentFlg = True
                SaveIni(g_comboIndex)
                g_reentFlg = False
                g_changeFlg = False
            ElseIf msgResult = MsgBoxResult.Cancel Then
                ' Restoring the old index raises this event again, and the raised flag makes that
                ' call return at once. g_changeFlg stays set, so the edits remain pending.
                g_reentFlg = True
                ComboBox1.SelectedIndex = g_comboIndex
                Exit Sub
            End If
        End If
        ' Reached on Yes, No, or when nothing was edited. LoadIni replaces all control values and
        ' clears the dirty flag.
        g_comboIndex = ComboBox1.SelectedIndex
        LoadIni(g_comboIndex)
    End Sub

    ''' <summary>
    ''' Editing the slot name marks the form dirty; SaveIni later copies it into the combo entry.
    ''' </summary>
    Private Sub TextBox8_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox8.TextChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub

    ''' <summary>
    ''' The black-frame option only marks the form dirty and enables no other control.
    ''' </summary>
    Private Sub CheckBox6_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox6.CheckedChanged
        If g_changeFlg = False Then
            g_changeFlg = True
        End If
    End Sub
End Class
