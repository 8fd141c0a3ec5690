''' <summary>
''' A MainForm for a test, reached as the program reaches it, its private members through
''' reflection, with a scratch folder. Worker events run on this thread while Pump runs.
''' </summary>
Public Class Window
    Implements IDisposable

    Private Const Members As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
    Public ReadOnly Form As MainForm
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "rz-window-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Directory.CreateDirectory(Folder)
        Form = New MainForm
    End Sub

    Public Function Field(ByVal name As String) As Object
        Return GetType(MainForm).GetField(name, Members).GetValue(Form)
    End Function

    Public Sub SetField(ByVal name As String, ByVal value As Object)
        GetType(MainForm).GetField(name, Members).SetValue(Form, value)
    End Sub

    Public Function Invoke(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(MainForm).GetMethod(name, Members).Invoke(Form, args)
    End Function

    ''' <summary>
    ''' OK in the new-archive dialog, as a click runs it.
    ''' </summary>
    Public Shared Sub PressOk(ByVal dialog As NewArchiveForm)
        GetType(NewArchiveForm).GetMethod("OkButton_Click", Members).Invoke(dialog, {Nothing, EventArgs.Empty})
    End Sub

    Public Shared Sub Pump(ByVal worker As ComponentModel.BackgroundWorker)
        While worker.IsBusy
            Application.DoEvents()
        End While
        Application.DoEvents()
    End Sub

    Public Function Write(ByVal name As String, ByVal text As String) As String
        Dim file As String = Path.Combine(Folder, name)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    ''' <summary>
    ''' An archive holding these files, opened in the window.
    ''' </summary>
    Public Function Open(ByVal ParamArray files() As String) As String
        Dim archive As String = Path.Combine(Folder, "x.rz")
        Call New RZ_Compression.Archiver(archive).Add(files, 1)
        Form.DoOpenArchive(archive)
        Return archive
    End Function

    Public Function Listed() As String()
        Return Form.FileList.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text).ToArray
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        Directory.Delete(Folder, True)
    End Sub
End Class
