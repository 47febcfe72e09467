''' <summary>The settings dialog, opened by the main window's 設定 button.</summary>
Public Class SettingsDialogTests
    ''' <summary>Shows Form1, presses its 設定 button and runs dialog on another thread meanwhile.</summary>
    Private Shared Function WithDialog(dialog As Action(Of Form2)) As Form1
        ' The task starts before the click so that it is already waiting for Form2; t.Wait then
        ' raises any failure from it.
        Dim f As New Form1()
        f.Show()
        Dim t = Task.Run(Sub()
                             Try
                                 dialog(WaitForm(Of Form2)())
                             Catch
                                 ' Closes what is left open, so that the failure is reported.
                                 For Each o In Forms().Where(Function(x) x IsNot f).Reverse().ToList()
                                     ' Forms are closed newest first, so a message box goes before
                                     ' the dialog that opened it.
                                     o.Invoke(New Action(AddressOf o.Close))
                                 Next
                                 ' Rethrowing makes t.Wait fail with the dialog's error once the
                                 ' forms are closed.
                                 Throw
                             End Try
                         End Sub)
        CType(Find(f, "Button1"), Button).PerformClick()
        t.Wait()
        Return f
    End Function

    ''' <summary>Starts act on the form's thread, answers what it opens, and waits for act to end.</summary>
    Private Shared Sub Modal(d As Form, act As Action, answer As Action)
        ' BeginInvoke leaves this thread free to answer the box that act opens on the form's
        ' thread; EndInvoke waits for act and rethrows its error.
        Dim r = d.BeginInvoke(act)
        answer()
        d.EndInvoke(r)
    End Sub

    Private Shared Sub Switch(d As Form2, index As Integer, button As String)
        ' Changing slot with unsaved edits opens a question, which is answered here with the given
        ' button.
        Modal(d, Sub() Combo(d).SelectedIndex = index, Sub() Press(button))
    End Sub

    Private Shared Function Text(d As Form2, name As String) As String
        Dim s As String = Nothing
        ' Controls are read on the form's thread through Invoke.
        Run(d, Sub() s = Find(d, name).Text)
        Return s
    End Function

    <Fact>
    Public Sub OkSavesShownProfileAndMakesItActive()
        Fresh()
        ' Use=2 makes the dialog open on slot index 1, which shows the name and size from
        ' ResizePc1.ini.
        WriteIni("ResizePic.ini", "[Setting]", "Use=2")
        WriteIni("ResizePc1.ini", "[Name]", "Name=Web", "[JPG]", "Size=800")
        Dim shown As String = Nothing
        Using f = WithDialog(Sub(d)
                                 shown = Text(d, "TextBox8") & Text(d, "TextBox3")
                                 Run(d, Sub()
                                            Combo(d).SelectedIndex = 3
                                            Find(d, "TextBox8").Text = "Mail"
                                            Find(d, "TextBox3").Text = "1024"
                                            ' Button1 saves slot 3 to ResizePc3.ini, sets Use=4
                                            ' and renames the main window's entry.
                                            CType(Find(d, "Button1"), Button).PerformClick()
                                        End Sub)
                             End Sub)
            Assert.Equal("Web800", shown)
            Assert.Equal({"4", "Mail", "1024"}, {ReadIni("ResizePic.ini", "Setting", "Use"), ReadIni("ResizePc3.ini", "Name", "Name"), ReadIni("ResizePc3.ini", "JPG", "Size")})
            Assert.Equal("Mail", Combo(f).Items(3))
        End Using
    End Sub

    <Fact>
    Public Sub SwitchingWithEditsAsksAndCancelSavesNothing()
        Fresh()
        Dim seen As New List(Of String)
        Using f = WithDialog(Sub(d)
                                 ' Slot 0 starts active because no Use key exists; Yes saves 111
                                 ' into ResizePic.ini before switching.
                                 Run(d, Sub() Find(d, "TextBox3").Text = "111")
                                 Switch(d, 1, "Yes")
                                 Run(d, Sub() Find(d, "TextBox3").Text = "222")
                                 ' No discards 222, so ResizePc1.ini gets no Size, and slot 2
                                 ' shows the default 640.
                                 Switch(d, 2, "No")
                                 seen.Add(Text(d, "TextBox3"))
                                 Run(d, Sub() Find(d, "TextBox3").Text = "333")
                                 ' Cancel keeps slot 2 selected with 333 still in the box.
                                 Switch(d, 0, "Cancel")
                                 seen.Add(Text(d, "TextBox3") & Combo(d).SelectedIndex)
                                 ' Button2 closes without saving, so ResizePc2.ini stays without
                                 ' Size and Use still reads 1.
                                 Run(d, Sub() CType(Find(d, "Button2"), Button).PerformClick())
                             End Sub)
        End Using
        Assert.Equal({"640", "3332"}, seen)
        Assert.Equal({"111", "", "", "1"}, {ReadIni("ResizePic.ini", "JPG", "Size"), ReadIni("ResizePc1.ini", "JPG", "Size"),
                                          ReadIni("ResizePc2.ini", "JPG", "Size"), ReadIni("ResizePic.ini", "Setting", "Use")})
    End Sub

    <Fact>
    Public Sub FontButtonSetsLogoFontAndColourAsAnEdit()
        Fresh()
        Dim picked As Color
        Using f = WithDialog(Sub(d)
                                 ' Button3 opens a font dialog; the answer part polls, with no
                                 ' time limit, for a visible form titled Font.
                                 Modal(d, Sub() CType(Find(d, "Button3"), Button).PerformClick(),
                                       Sub()
                                           Dim fd As Form = Nothing
                                           While fd Is Nothing
                                               Thread.Sleep(50)
                                               fd = Forms().FirstOrDefault(Function(x) x.Text = "Font" AndAlso x.Visible)
                                           End While
                                           Run(fd, Sub()
                                                       Dim sizes = fd.Controls.OfType(Of ListBox)().First()
                                                       ' Picks size 20 and the second colour entry, then
                                                       ' OK.
                                                       sizes.SelectedIndex = sizes.FindStringExact("20")
                                                       Dim colours = fd.Controls.OfType(Of GroupBox)().SelectMany(Function(g) g.Controls.OfType(Of ComboBox)()).First()
                                                       colours.SelectedIndex = 1
                                                       fd.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                                                   End Sub)
                                       End Sub)
                                 ' Label4 carries the picked colour for the check after the dialog
                                 ' closes.
                                 Run(d, Sub() picked = Find(d, "Label4").ForeColor)
                                 ' switching slots asks to save the new font and colour
                                 Switch(d, 1, "Yes")
                                 ' Yes saved the font into ResizePic.ini, the file of slot 0;
                                 ' Button2 then closes the dialog.
                                 Run(d, Sub() CType(Find(d, "Button2"), Button).PerformClick())
                             End Sub)
        End Using
        Assert.Equal({"20", ColorTranslator.ToHtml(picked)}, {ReadIni("ResizePic.ini", "Logo", "FontSize"), ReadIni("ResizePic.ini", "Logo", "FontColor")})
        ' Checks that a colour other than white was picked.
        Assert.NotEqual("#FFFFFF", ColorTranslator.ToHtml(picked))
    End Sub
End Class
