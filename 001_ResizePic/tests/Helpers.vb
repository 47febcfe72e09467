Imports System.Drawing.Imaging

''' <summary>
''' Form1 as the program shows it, with a way to drop files on it.
''' </summary>
Public Class DropForm
    Inherits Form1

    Public Sub Drop(ParamArray paths() As String)
        OnDragDrop(New DragEventArgs(New DataObject(DataFormats.FileDrop, paths), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub
End Class

Public Module Helpers
    Public ReadOnly Profiles() As String = {"ResizePic.ini", "ResizePc1.ini", "ResizePc2.ini", "ResizePc3.ini", "ResizePc4.ini"}

    ''' <summary>Removes the five INI files and gives an empty folder for images.</summary>
    Public Function Fresh() As String
        For Each p In Profiles
            File.Delete(GetAppPath() & p)
        Next
        Dim dir = Path.Combine(Path.GetTempPath(), "resizepic-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Public Sub WriteIni(name As String, ParamArray lines() As String)
        File.WriteAllLines(GetAppPath() & name, lines)
    End Sub

    Public Function ReadIni(name As String, section As String, key As String) As String
        Using f As New Form1()
            Return f.GetINIValue(section, key, "", GetAppPath() & name)
        End Using
    End Function

    Public Function MakeImage(dir As String, name As String, w As Integer, h As Integer) As String
        Dim p = Path.Combine(dir, name)
        Using bm As New Bitmap(w, h)
            Using g = Graphics.FromImage(bm)
                g.Clear(Color.Red)
            End Using
            bm.Save(p, ImageFormat.Png)
        End Using
        Return p
    End Function

    Public Function SizeOf(p As String) As Size
        Using img = Image.FromFile(p)
            Return img.Size
        End Using
    End Function

    ''' <summary>The open forms, read safely from any thread.</summary>
    Public Function Forms() As List(Of Form)
        Do
            Try
                Return Application.OpenForms.Cast(Of Form)().ToList()
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Function

    Public Function Find(form As Control, name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    ''' <summary>The profile combo box of Form1 or Form2.</summary>
    Public Function Combo(form As Form) As ComboBox
        Return CType(Find(form, "ComboBox1"), ComboBox)
    End Function

    ''' <summary>Waits until a form of this type is open.</summary>
    Public Function WaitForm(Of T As Form)() As T
        For i = 1 To 200
            Dim f = Forms().OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
            If f IsNot Nothing Then Return f
            Thread.Sleep(50)
        Next
        Throw New TimeoutException(GetType(T).Name)
    End Function

    ''' <summary>The message box on screen, if any.</summary>
    Private Function OpenBox() As Form
        Return Forms().FirstOrDefault(Function(x) x.GetType().Name = "MessageBoxForm" AndAlso x.Visible)
    End Function

    ''' <summary>Waits for the next message box and presses the button with this text.</summary>
    Public Sub Press(button As String)
        Dim box As Form = Nothing
        For i = 1 To 200
            box = OpenBox()
            If box IsNot Nothing Then Exit For
            Thread.Sleep(50)
        Next
        If box Is Nothing Then Throw New TimeoutException("no message box")
        box.Invoke(Sub() box.Controls.OfType(Of Button)().First(Function(b) b.Text = button).PerformClick())
        For i = 1 To 200
            If Not Forms().Contains(box) Then Exit For
            Thread.Sleep(20)
        Next
    End Sub

    ''' <summary>
    ''' Answers the next message boxes with these buttons, then any further one with Cancel or OK;
    ''' the function returned stops that and counts the further ones.
    ''' </summary>
    Public Function Answer(ParamArray buttons() As String) As Func(Of Integer)
        Dim done = False
        Dim extra = 0
        Dim t = Task.Run(Sub()
                             For Each b In buttons
                                 Press(b)
                             Next
                             While Not done
                                 Dim box = OpenBox()
                                 If box IsNot Nothing Then
                                     extra += 1
                                     Press(box.Controls.OfType(Of Button)().Last().Text)
                                 End If
                                 Thread.Sleep(50)
                             End While
                         End Sub)
        Return Function()
                   done = True
                   t.Wait()
                   Return extra
               End Function
    End Function

    ''' <summary>Runs this on the form's thread.</summary>
    Public Sub Run(form As Form, act As Action)
        form.Invoke(act)
    End Sub
End Module
