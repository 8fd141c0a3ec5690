' The main window of a file archiver. It opens, creates and edits archives in an RZ format through
' RZ_Compression.Archiver, and it lists and extracts zip archives through SharpZipLib; before a
' zip can be changed, the user is asked to convert it to RZ. Slow jobs run on BackgroundWorker
' components, and DoWork sends numeric progress codes that the ProgressChanged handlers turn into
' UI changes: 0 locks the UI, 10 means success, and 98 or 99 mean an error. The shared fields
' threadOk, threadError and threadErrorMsg carry each outcome back to the caller. Callers that
' chain steps start a worker and then loop on IsBusy with Application.DoEvents, so that step one
' has fully completed before step two begins; creating an archive before adding files to it works
' this way. At startup, trial and registration state is read from the Visual Basic settings store,
' and that state decides which limits apply when files are added.
Imports System.ComponentModel
Imports System.IO
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Threading

Public Class MainForm
    ''' <summary>
    ''' The RZ archive on display, or Nothing before one is opened or created. DoOpenArchive
    ''' replaces it, and so does RZNewArchiveBgWorker on its worker thread; opening a zip leaves it
    ''' unchanged.
    ''' </summary>
    Private RZ As RZ_Compression.Archiver
    Private newArchiveSettingForm As NewArchiveForm
    Private errorMsgDisplayForm As ErrorDisplayForm
    Private trialVersionMessageForm As trialVersionMessage
    Private addFileFailDisplayForm As AddFileFailForm
    Private registerDisplayForm As RegisterForm
    Private aboutDisplayForm As AboutForm

    ''' <summary>
    ''' True while the rows in FileList come from an RZ archive, and False after RefreshZipFileList.
    ''' Add, delete, extract and double-click all branch on it, and in zip mode any change is routed
    ''' to the conversion prompt instead.
    ''' </summary>
    Private isRZ As Boolean = True
    ''' <summary>
    ''' Holds the compression method of the last file entry listed by RefreshZipFileList.
    ''' </summary>
    Private archiveType As String = ""

    ''' <summary>
    ''' The zip most recently opened by DoOpenZipArchive; zip extraction, double-click and
    ''' conversion all read their source from here.
    ''' </summary>
    Public archivePath As String = ""
    ''' <summary>
    ''' Temp folder that holds extracted copies. It is set by a double-click on an RZ item or by a
    ''' full zip extraction, and it is deleted when the form closes and after files are added while
    ''' isRZ is still False.
    ''' </summary>
    Private archiveExtractPath As String = ""

    ''' <summary>
    ''' Set to True just before each worker starts and cleared by that worker's error branch.
    ''' Callers that wait on IsBusy read it to decide whether the next step runs.
    ''' </summary>
    Private threadOk As Boolean
    ''' <summary>
    ''' Error message and stack trace handed to ErrorDisplayForm by DoShowErrorMsg. The stack trace
    ''' is left empty for the delete-failure case of new-archive creation.
    ''' </summary>
    Private threadError As String
    Private threadErrorMsg As String

    ''' <summary>
    ''' AddOk is cleared when trial limits excluded a file; allFileValid is cleared when a file
    ''' could not be opened for reading. Both are reset at the start of every add run and read when
    ''' that run completes.
    ''' </summary>
    Private AddOk As Boolean
    Private allFileValid As Boolean

    Private isRegistered As Boolean
    ''' <summary>
    ''' Set only by checkExpiryDate; it chooses the limited add path and the title suffix.
    ''' </summary>
    Private isExpired As Boolean

    ''' <summary>
    ''' Tells RZNewArchiveBgWorker_RunWorkerCompleted not to rebuild the list, because a file add
    ''' follows at once; that handler resets it.
    ''' </summary>
    Private isAddTo As Boolean = False
    ''' <summary>
    ''' Set by DoConvertZipArchive; it makes DoAddToConvertedArchive open the add-file dialog after
    ''' the converted files have been added.
    ''' </summary>
    Private AddAfterConvert As Boolean = False
    ''' <summary>
    ''' Files queued for the add that follows archive creation. They come from the "a" command line
    ''' or from a zip extracted for conversion.
    ''' </summary>
    Private addToFileList() As String

    ''' <summary>
    ''' Both lists are rebuilt at the start of every add run. FilesToExclude collects files refused
    ''' by the size or count limit, and FilesNotAdded collects files that failed the open test;
    ''' DoShowTrialMsg and DoShowAddFileFailMsg display them.
    ''' </summary>
    Private FilesToExclude As ArrayList
    Private FilesNotAdded As ArrayList

    Private isFreshArchive As Boolean

    ''' <summary>
    ''' Default archive path: a "My Archive" folder under the user's Personal folder.
    ''' checkExistenanceMyArchive creates an empty file here when it is absent.
    ''' </summary>
    Private myArchivePath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + Path.DirectorySeparatorChar + "My Archive" + Path.DirectorySeparatorChar + "MyArchive.rz"

    ''' <summary>
    ''' Product name taken from the first AssemblyProductAttribute and read late-bound. The assembly
    ''' must carry that attribute, or indexing (0) fails while the form is being built.
    ''' </summary>
    Private FormTitle As String = System.Reflection.Assembly.GetExecutingAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyProductAttribute), False)(0).product.ToString
    ''' <summary>
    ''' Full four-part assembly version; Load shows it with a "v" prefix.
    ''' </summary>
    Public VersionNumber As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString

    ''' <summary>
    ''' Sub-item indexes for each FileList row. Rows are created with empty text, so index 0 is
    ''' blank; the name and full path are appended first, and size, time and compressed size follow
    ''' at 3 to 5.
    ''' </summary>
    Private Enum ListViewIndex
        FileName = 1
        FullPath = 2
    End Enum

#Region "Const Variables"
    Private Const TagArchiveCreateSuccess As String = "Archive created successfully"
    Private Const TagArchiveOpenSuccess As String = "Archive openned successfully"
    Private Const TagZipOpenSuccess As String = "Zip archive opened successfully"
    Private Const TagError As String = "Error encountered"

    Private Const Text_ZipConversion_AddFile As String = "adding files"
    Private Const Text_ZipConversion_DelFile As String = "deleting files"

    ''' <summary>
    ''' Trial limits on the expired, unregistered add path: 600 × 1024 × 1024 = 629145600 bytes for
    ''' each file, and 3000 files for the whole archive, counting files already in it.
    ''' </summary>
    Private Const FileSizeLimit As Integer = 629145600 '600MBytes
    Private Const FileNumberLimit As Integer = 3000 '3000 files  
#End Region

    ''' <summary>
    ''' Passed to RZ.Add as an Integer; DoAddArchive, DoAddToArchive and DoAddToConvertedArchive
    ''' overwrite it with their mode argument.
    ''' </summary>
    Private compression_mode As Integer = CompressionMode.PartialDuplicate ' default add mode is partial duplicate

    ''' <summary>
    ''' These values reach the archiver's Add unchanged.
    ''' </summary>
    Enum CompressionMode
        PartialDuplicate = 1
        ExactDuplicate = 2
    End Enum

    Dim testform As MainForm

    ''' <summary>
    ''' Removes the temp extraction folder together with everything under it; PurgeFolder ignores
    ''' any failure, so closing never stops on a locked file.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' clear temp. folder if exists
        If Directory.Exists(archiveExtractPath) Then
            PurgeFolder(archiveExtractPath)
        End If
    End Sub


    ''' <summary>
    ''' Keeps whichever overlay label is visible centred on FileList. Example: a list at (10,40)
    ''' sized 400×300 and a label 100×20 give (10+200−50, 40+150−10) = (160,180); the Double results
    ''' are converted to Integer for Point.
    ''' </summary>
    Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.WelcomeLabel.Visible Then

            Me.WelcomeLabel.Location = New Point((Me.FileList.Location.X + (Me.FileList.Width / 2)) - (Me.WelcomeLabel.Width / 2), (Me.FileList.Location.Y + (Me.FileList.Height / 2)) - (Me.WelcomeLabel.Height / 2))
        End If

        If Me.processingLabel.Visible Then

            Me.processingLabel.Location = New Point((Me.FileList.Location.X + (Me.FileList.Width / 2)) - (Me.processingLabel.Width / 2), (Me.FileList.Location.Y + (Me.FileList.Height / 2)) - (Me.processingLabel.Height / 2))
        End If
    End Sub

    ''' <summary>
    ''' Startup runs in this order: expiry check and title, version tag, label placement,
    ''' command-line handling, then the registration prompt. The command line accepts "a" followed
    ''' by paths to add, "o" to open the default archive, or one path to open.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' check register state
        checkExpiryDate()

        ' FormTitle is changed before any archive is opened, so every title set later carries the
        ' suffix.
        If isExpired And (Not checkRegister()) Then
            ' registeration expired / not registered
            FormTitle = FormTitle + " (Expired)"
        End If


        VersionTag.Text = "v" + VersionNumber

        ' relocate processing ProcessingLabel to center to filelist
        Me.processingLabel.Location = New Point((Me.FileList.Location.X + (Me.FileList.Width / 2)) - (Me.processingLabel.Width / 2), (Me.FileList.Location.Y + (Me.FileList.Height / 2)) - (Me.processingLabel.Height / 2))

        ' set default
        Me.processingLabel.Visible = False

        ' set FileView to Details to follow Toolbar settings
        Me.FileList.View = View.Details

        ' check for commandline argument
        If My.Application.CommandLineArgs.Count > 1 Then
            ' The first argument is lower-cased before the compare, so "A" and "a" both select add
            ' mode.
            If My.Application.CommandLineArgs.Item(0).ToLower.CompareTo("a") = 0 Then

                Dim fileArray As New ArrayList
                Dim fileinfo As IO.FileInfo
                Dim fPathList(), path As String


                ' Each argument after the first is handled alone: a file is added by full path, a
                ' directory adds all of its files recursively, and anything else is ignored. The
                ' empty Catch makes sure one bad argument does not drop the others.
                For i = 1 To My.Application.CommandLineArgs.Count - 1
                    Try
                        If File.Exists(My.Application.CommandLineArgs.Item(i)) Then

                            ' file
                            fileinfo = New IO.FileInfo(My.Application.CommandLineArgs.Item(i))
                            fileArray.Add(fileinfo.FullName)


                        ElseIf (IO.Directory.Exists(My.Application.CommandLineArgs.Item(i))) Then
                            ' directory

                            fPathList = processDirectory(My.Application.CommandLineArgs.Item(i))

                            For Each path In fPathList
                                fileArray.Add(path)
                            Next

                        End If

                    Catch ex As Exception

                    End Try
                Next

                ' FormTitle is a String, so this builds a String() for addToFileList.
                Me.addToFileList = fileArray.ToArray(Me.FormTitle.GetType)

                ' Any earlier settings form is disposed before a new one replaces it.
                If Not Me.newArchiveSettingForm Is Nothing Then
                    Me.newArchiveSettingForm.Dispose()
                End If
                ' addToFileList is already filled at this point; DoAddToArchive adds exactly that
                ' list once the new archive exists.
                Me.newArchiveSettingForm = New NewArchiveForm(Me, NewArchiveForm.OpenMode.OpenArchive)
                Me.newArchiveSettingForm.Show()
                ' hide init message
                Me.WelcomeLabel.Visible = False
            End If
        ElseIf My.Application.CommandLineArgs.Count > 0 Then
            ' hide init message
            Me.WelcomeLabel.Visible = False
            ' "o" creates the default archive file when it is missing and then opens it; Delete
            ' starts disabled because nothing is selected yet.
            If My.Application.CommandLineArgs.Item(0).ToLower.CompareTo("o") = 0 Then
                Try
                    checkExistenanceMyArchive()
                    Me.DoOpenArchive(myArchivePath)
                    Me.DeleteFileButton.Enabled = False
                Catch ex As Exception

                    Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
                    Me.errorMsgDisplayForm.Show()
                End Try
            Else
                Try
                    ' Only an existing file with a ".rz" extension, in any case, is opened as RZ.
                    ' Any other path goes to DoOpenZipArchive; a missing file raises an
                    ' IOException there and is shown in a message box.
                    If File.Exists(My.Application.CommandLineArgs.Item(0)) And Path.GetExtension(My.Application.CommandLineArgs.Item(0)).ToLower.CompareTo(".rz") = 0 Then
                        Me.DoOpenArchive(My.Application.CommandLineArgs.Item(0))
                        Me.DeleteFileButton.Enabled = False
                    Else
                        Me.DoOpenZipArchive(My.Application.CommandLineArgs.Item(0))
                        Me.DeleteFileButton.Enabled = False
                    End If
                Catch ex As Exception
                    Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
                    Me.errorMsgDisplayForm.Show()

                End Try

            End If
        Else
            ' reposition the WelcomeLabel
            Me.WelcomeLabel.Location = New Point((Me.FileList.Location.X + (Me.FileList.Width / 2)) - (Me.WelcomeLabel.Width / 2), (Me.FileList.Location.Y + (Me.FileList.Height / 2)) - (Me.WelcomeLabel.Height / 2))
            ' show init message
            Me.WelcomeLabel.Text = "Welcome to Reasonable Archiver" + System.Environment.NewLine + "Please select your desired action in the toolbar above"
            ' With nothing open, dropping files and the add, delete and extract actions are all
            ' turned off until an archive is created or opened.
            Me.FileList.AllowDrop = False
            Me.AddFileButton.Enabled = False
            Me.DeleteFileButton.Enabled = False
            Me.DecompressButton.Enabled = False
        End If

        ' Show register form if not registered
        If Not checkRegister() Then
            ' checkRegister is evaluated again here, so RegisterForm receives the current
            ' registration and expiry state; it opens at the main form's position.
            If Not Me.registerDisplayForm Is Nothing Then
                Me.registerDisplayForm.Dispose()
            End If
            Me.registerDisplayForm = New RegisterForm(checkRegister(), isExpired)
            Me.registerDisplayForm.Location = Me.Location
            Me.registerDisplayForm.Show()
        End If

    End Sub

    ''' <summary>
    ''' Creates a zero-length file at myArchivePath when none exists. Close releases the handle at
    ''' once, so Archiver can open the file next. Failures go through the shared error fields and
    ''' DoShowErrorMsg, which also locks the list and toolbar.
    ''' </summary>
    Public Sub checkExistenanceMyArchive()
        ' if nothing is open, perform checking
        If Not File.Exists(Me.myArchivePath) Then
            ' Archive file not exist, creating it
            Try
                File.Create(Me.myArchivePath).Close()
            Catch ex As Exception
                Me.threadError = ex.Message
                Me.threadErrorMsg = ex.StackTrace
                Me.DoShowErrorMsg()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Recursive and depth-first: the files of each subdirectory come before the directory's own
    ''' files. Example: D holding a.txt and sub\b.txt gives {D\sub\b.txt, D\a.txt}. A path that is
    ''' not a directory yields an empty array.
    ''' </summary>
    Public Function processDirectory(ByVal directoryPath As String) As String()
        Dim pathList As New ArrayList
        Dim path As String

        If Directory.Exists(directoryPath) Then
            For Each p As String In Directory.GetDirectories(directoryPath)
                For Each path In processDirectory(p)
                    pathList.Add(path)
                Next
            Next

            For Each f As String In Directory.GetFiles(directoryPath)

                pathList.Add(f)
            Next

        End If

        ' "".GetType is String, so the result is a typed String().
        Return pathList.ToArray("".GetType)
    End Function

    ''' <summary>
    ''' Trial state is kept in two settings in section "Reg": "Valid", whose presence is the only
    ''' thing checked, and "Execute", the tick count of the first run date. With neither setting,
    ''' this is a first run: both are written and the trial is not expired. "Execute" without
    ''' "Valid", a missing "Execute", or an unparsable "Execute" all mean expired.
    ''' </summary>
    Private Sub checkExpiryDate()
        ' check last execute date
        Dim lastVal As String = GetSetting(My.Application.Info.Title, "Reg", "Valid", "")


        If lastVal Is Nothing OrElse lastVal = "" Then
            ' indicate refresh setting 
            Dim lastExecuteTime As String
            Dim today As Date

            lastExecuteTime = GetSetting(My.Application.Info.Title, "Reg", "Execute", "")

            If lastExecuteTime Is Nothing OrElse lastExecuteTime = "" Then
                today = Date.Today

                ' no record, create a new one to record the trial period

                SaveSetting(My.Application.Info.Title, "Reg", "Valid", Guid.NewGuid.ToString)
                ' Date.Today is midnight, so the stored tick count marks the start of the first
                ' day.
                SaveSetting(My.Application.Info.Title, "Reg", "Execute", CStr(today.Ticks))

                Me.isExpired = False
            Else
                ' execute record without validity record - expired
                Me.isExpired = True
            End If

        Else
            ' record exists -- check validity
            Dim lastExecuteTime As String = GetSetting(My.Application.Info.Title, "Reg", "Execute", "")

            If lastExecuteTime Is Nothing OrElse lastExecuteTime = "" Then
                ' empty record
                Me.isExpired = True

            Else
                ' record exists -- check validity
                Dim execitems As Long

                ' A non-numeric "Execute" value falls to the Else branch and counts as expired.
                If Long.TryParse(lastExecuteTime, execitems) Then
                    Dim execDate As Date = New Date(execitems)
                    Dim now As Date
                    Dim diff As TimeSpan

                    ' ArgumentOutOfRangeException from the date arithmetic is taken as expired,
                    ' and the method returns at once.
                    Try
                        now = Date.Now
                        diff = now.Subtract(execDate)

                    Catch ex As ArgumentOutOfRangeException

                        Me.isExpired = True

                        Exit Sub
                    End Try

                    ' Expired after 31 days, or when the clock reads earlier than the stored date.
                    ' Example: first run stored at day D 00:00; at D+30 23:00 TotalDays is 30.96,
                    ' still valid; at D+31 01:00 it is 31.04, expired.
                    If (diff.TotalDays > 31) Or (Date.Compare(Date.Now, execDate) < 0) Then
                        'lastExec entry invalid - expired
                        Me.isExpired = True


                    Else
                        'lastExec entry valid -- not expired
                        Me.isExpired = False

                    End If

                Else
                    'lastExec entry invalid - expired
                    Me.isExpired = True

                End If


            End If
        End If

    End Sub

    ''' <summary>
    ''' Registered only when CRegCode returns a stored code longer than 8 characters and
    ''' isValRegCode accepts the first 8 characters together with the whole code; shorter strings
    ''' count as no code.
    ''' </summary>
    Private Function checkRegister() As Boolean
        Dim valid As Boolean = True
        Dim regCodeObj As New CRegCode

        Dim regCode As String = regCodeObj.GetRegdRegCode

        ' length > 8 indicates regcode string exists
        If regCode.Length > 8 Then
            If regCodeObj.isValRegCode(regCode.Substring(0, 8), regCode) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' True when a file of that name exists directly in the folder.
    ''' </summary>
    Private Function checkFileExistence(ByVal _folderPath As String, ByVal _fileName As String) As Boolean
        Dim folderpath As String = ""

        folderpath = Path.Combine(_folderPath, _fileName)

        Return File.Exists(folderpath)
    End Function

    ''' <summary>
    ''' Puts the three action buttons back to the disabled state they have when nothing is open.
    ''' </summary>
    Public Sub cancelledOpen()
        Me.AddFileButton.Enabled = False
        Me.DeleteFileButton.Enabled = False
        Me.DecompressButton.Enabled = False
    End Sub

    ''' <summary>
    ''' False locks the list and toolbar and shows the processing label; True reverses both. Refresh
    ''' repaints at once, so the change is visible before the long job begins.
    ''' </summary>
    Public Sub SetUIStatus(ByVal _enable As Boolean)
        Me.FileList.Enabled = _enable
        Me.ToolStrip1.Enabled = _enable
        Me.processingLabel.Visible = Not _enable
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Parses the text to a Double, which stays 0 when the text does not parse. MB is used above
    ''' one MiB and KB above one KiB, with one decimal kept by truncation. Examples: "1572864" →
    ''' "1.5MB"; exactly "1048576" is not above one MiB → "1024KB"; "2427" → 2.37 → "2.3KB"; "1024"
    ''' → "1024Bytes".
    ''' </summary>
    Private Function formatfileSize(ByVal _size As String) As String
        Dim size As Double
        Try
            Double.TryParse(_size, size)
        Catch ex As Exception
            Return "Error reading file size"
        End Try

        Dim temp As Decimal
        Dim result As Decimal
        Dim _result As String

        If (size / 1048576) > 1 Then
            'convert it to mb
            temp = size / 1048576
            result = Fix(temp * 10) / 10
            _result = result.ToString + "MB"
        ElseIf (size / 1024) > 1 Then

            temp = size / 1024
            result = Fix(temp * 10) / 10
            _result = result.ToString + "KB"
        Else
            temp = size
            result = Fix(temp * 10) / 10
            _result = result.ToString + "Bytes"
        End If

        Return _result
    End Function

    ''' <summary>
    ''' Measures the file at RZ.path, the open archive on disk, and formats that size after the
    ''' "Total size: " prefix.
    ''' </summary>
    Private Function getFileSizeDisplayText(ByVal _path As String) As String
        Dim result As String = "Total size: "
        Dim new_path As String
        Dim _size As String
        Dim size As Double

        new_path = RZ.path
        _size = New IO.FileInfo(new_path).Length.ToString

        Double.TryParse(_size, size)

        _size = size

        ' indicate no files extracted / added

        result += formatfileSize(_size)


        Return result
    End Function

    ''' <summary>
    ''' Long overload for zip archives: formats the given byte count.
    ''' </summary>
    Private Function getFileSizeDisplayText(ByVal _size As Long) As String
        Dim result As String = "Total size: "


        result += formatfileSize(_size.ToString)


        Return result
    End Function

    ''' <summary>
    ''' Common folder over every path, cut at the last separator before the first difference; paths
    ''' must hold at least one element. Example: "C:\a\b1\x.txt" and "C:\a\b2\y.txt" first differ at
    ''' the seventh character, giving "C:\a\" and, with the trailing separator dropped, "C:\a".
    ''' Comparison is case-sensitive.
    ''' </summary>
    Private Function getFileStructureRoot(ByVal paths() As String) As String
        ' spath starts as the first path and can only shrink. Each later path is compared against
        ' the current common prefix, one more character per step.
        Dim index As Integer
        Dim spath As String = paths(0)

        For Each path As String In paths

            index = 1

            While index <= spath.Length
                If String.Compare(spath, 0, path, 0, index) <> 0 Then
                    ' LastIndexOf searches backwards from the character just before the first
                    ' mismatch, so the cut always ends on a separator and never inside a folder
                    ' name.
                    spath = path.Substring(0, path.LastIndexOf(System.IO.Path.DirectorySeparatorChar, index - 2) + 1)
                    Exit While
                End If

                index += 1
            End While

        Next

        ' remove trailing directory separator
        If spath.Chars(spath.Length - 1) = System.IO.Path.DirectorySeparatorChar Then
            Return spath.Remove(spath.Length - 1, 1)
        Else
            Return spath
        End If
    End Function

    ''' <summary>
    ''' Each path's folder is made relative by removing every occurrence of root plus a separator.
    ''' There is one entry per path, so "C:\a\b\x" and "C:\a\b\y" with root "C:\a" give {"b","b"}.
    ''' </summary>
    Private Function getFileStructure(ByVal paths() As String, ByVal root As String) As ArrayList
        Dim result As New ArrayList

        For Each fpath As String In paths
            If Path.GetDirectoryName(fpath).Replace(root & System.IO.Path.DirectorySeparatorChar, "").Length > 0 Then
                result.Add(Path.GetDirectoryName(fpath).Replace(root & System.IO.Path.DirectorySeparatorChar, ""))
            End If
        Next

        Return result
    End Function


    ''' <summary>
    ''' Add needs an open RZ archive, and Extract needs at least one row. An empty list triggers
    ''' DoPromptForAdd, so every refresh of an empty archive asks whether to browse for files.
    ''' </summary>
    Private Sub RefreshToolBar()
        Me.AddFileButton.Enabled = (Not Me.RZ Is Nothing)

        If Me.FileList.Items.Count > 0 Then
            Me.DecompressButton.Enabled = True
        Else
            Me.DecompressButton.Enabled = False

            Me.DoPromptForAdd()
        End If


    End Sub

    ''' <summary>
    ''' Rebuilds every row from RZ.list. The compressed size of each file is only an estimate: its
    ''' original size is scaled by the ratio of the archive's file size to the sum of all original
    ''' sizes.
    ''' </summary>
    Private Sub RefreshFileList()
        Me.WelcomeLabel.Hide()

        Me.FileList.Items.Clear()

        Dim fileArray As RZ_Compression.Archiver.RZfileinfo()
        Dim sizeOrig As Long
        Dim sizeTotal As Long

        ' The list was cleared above, so this branch also leaves Extract disabled and can raise
        ' the empty-archive prompt.
        If Me.RZ Is Nothing OrElse Me.RZ.list Is Nothing OrElse Me.RZ.list.Length <= 0 Then
            RefreshToolBar()
            Me.DeleteFileButton.Enabled = Me.FileList.SelectedItems.Count > 0
        Else
            fileArray = Me.RZ.list

            sizeOrig = 0

            ' Sums the original sizes as Long, so large archives do not overflow Integer.
            For i As Long = 0 To fileArray.Length - 1
                sizeOrig += fileArray(i).original_size
            Next

            Me.FileList.GridLines = True
            Me.FileList.View = View.Details

            ' The on-disk size of the whole archive file forms the numerator of the ratio.
            sizeTotal = FileIO.FileSystem.GetFileInfo(Me.RZ.path).Length
            Dim ratio As Double

            ' Guards against dividing by zero when every file has an original size of 0.
            If sizeOrig <= 0 Then
                ratio = 0
            Else
                ' Example: a 300-byte archive over 1000 original bytes gives 0.3, so a 400-byte
                ' file is shown as 120.
                ratio = sizeTotal / sizeOrig
            End If

            For Each file As RZ_Compression.Archiver.RZfileinfo In fileArray


                Dim info As New ListViewItem
                ' The item is added first and its sub-items appended in a fixed order; that order
                ' must match ListViewIndex and the column headers.
                Me.FileList.Items.Add(info)

                info.SubItems.Add(Path.GetFileName(file.fpaths))

                info.SubItems.Add(file.fpaths)

                info.SubItems.Add(file.original_size)

                info.SubItems.Add(file.modified_time)

                ' Conversion to Long rounds.
                Dim estimated_compressed_size As Long = file.original_size * ratio
                info.SubItems.Add(estimated_compressed_size)

            Next

            RefreshToolBar()
            ' The list was just cleared, so no row is selected and Delete ends up disabled.
            Me.DeleteFileButton.Enabled = Me.FileList.SelectedItems.Count > 0

            Me.Refresh()
        End If

    End Sub

#Region "Menu button Clicks"
    ''' <summary>
    ''' An earlier settings form is disposed before a NewArchive-mode form replaces it.
    ''' </summary>
    Private Sub NewArchiveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewArchiveButton.Click
        Me.StatusLabel.Text = ""

        If Not Me.newArchiveSettingForm Is Nothing Then
            Me.newArchiveSettingForm.Dispose()
        End If
        Me.newArchiveSettingForm = New NewArchiveForm(Me, NewArchiveForm.OpenMode.NewArchive)
        Me.newArchiveSettingForm.Show()

    End Sub

    Private Sub OpenArchiveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenArchiveButton.Click
        Me.StatusLabel.Text = ""

        ' DoOpenArchive itself retries as a zip when the chosen file has a lowercase ".zip"
        ' extension.
        If Me.OpenArchiveDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.DoOpenArchive(Me.OpenArchiveDialog.FileName)
        End If


    End Sub
    Private Sub AddFileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddFileButton.Click
        Me.StatusLabel.Text = ""

        Me.DoAddFile()
    End Sub
    Private Sub DeleteFileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteFileButton.Click
        Me.StatusLabel.Text = ""

        DoDelFile()
    End Sub
    ''' <summary>
    ''' In zip mode the selected entry names are extracted synchronously on the UI thread by
    ''' DoExtractZipFile; an empty selection extracts all entries. In RZ mode, copies of the
    ''' selected rows, or of all rows when none is selected, go to RZExtractBgWorker together with
    ''' the target folder.
    ''' </summary>
    Private Sub DecompressButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DecompressButton.Click
        Me.StatusLabel.Text = ""


        If Not Me.isRZ Then

            If Me.FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then


                Dim targetPath As String = Me.FolderBrowserDialog1.SelectedPath
                Dim extractFiles As New ArrayList

                For Each item In Me.FileList.SelectedItems
                    ' The FullPath column holds the zip entry name, which ZipFile.GetEntry looks
                    ' up.
                    extractFiles.Add(CType(item, ListViewItem).SubItems.Item(ListViewIndex.FullPath).Text)
                Next


                Dim extractFileList() As String = extractFiles.ToArray(GetType(String))

                Try
                    DoExtractZipFile(Me.archivePath, targetPath, extractFileList)
                Catch ex As Exception
                    Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
                    Me.errorMsgDisplayForm.Show()
                End Try

            End If

        Else

            If Me.FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim targetPath As String = Me.FolderBrowserDialog1.SelectedPath
                Dim extractFiles As New ArrayList
                Dim fileinfo As New ListViewItem
                Dim count As Integer = 0
                ' extract all file
                If Me.FileList.SelectedItems.Count = 0 Then
                    ' add all file to list
                    For Each item In Me.FileList.Items
                        fileinfo = CType(item, ListViewItem)
                        ' Clones are queued, so the worker thread reads copies rather than items
                        ' owned by FileList, which a refresh may clear.
                        extractFiles.Add(fileinfo.Clone)
                    Next
                Else
                    ' add selected files only
                    For Each item In Me.FileList.SelectedItems
                        fileinfo = CType(item, ListViewItem)
                        extractFiles.Add(fileinfo.Clone)
                    Next
                End If
                ' The array is typed ListViewItem() because RZExtractBgWorker_DoWork casts its
                ' second argument to that type.
                Dim runParams() As Object = New Object() {targetPath, extractFiles.ToArray(fileinfo.GetType)}

                Try
                    ' start Background working thread 
                    Me.threadOk = True

                    ' RunWorkerAsync throws InvalidOperationException while the worker is still
                    ' busy; that exception lands in the Catch below.
                    Me.RZExtractBgWorker.RunWorkerAsync(runParams)
                Catch ex As Exception
                    ' error
                    Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
                    Me.errorMsgDisplayForm.Show()
                End Try
            End If
        End If

    End Sub

    Private Sub MyArchiveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyArchiveButton.Click
        ' Copies the field, so the path cannot change between the existence check and the open.
        Dim myArchivePath As String = Me.myArchivePath
        ' if nothing is open, perform checking
        Me.checkExistenanceMyArchive()

        ' open it
        Me.DoOpenArchive(myArchivePath)

    End Sub
#End Region

#Region "Filelist Click"
    ''' <summary>
    ''' Opens the selected files with their associated programs. RZ items are extracted into one
    ''' temp folder that is reused for the session, and only files not already there are extracted.
    ''' Zip entries go into a new temp folder each time. Both paths wait for their worker and then
    ''' start each file with Process.Start.
    ''' </summary>
    Private Sub FileList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileList.DoubleClick
        If Me.isRZ Then
            Dim tempPath As String
            Dim fileinfo As ListViewItem
            Dim extractFiles As ArrayList
            Dim extractFilesToPass As ArrayList

            If Directory.Exists(Me.archiveExtractPath) Then
                tempPath = Me.archiveExtractPath

            Else
                ' A millisecond timestamp keeps the folder name unique; it is stored so later
                ' double-clicks and FormClosing use the same folder.
                tempPath = System.IO.Path.GetTempPath() + DateTime.Now.ToString("yyyyMMddHHmmssfff") + "-RZTEMP"
                Me.archiveExtractPath = tempPath
            End If

            extractFiles = New ArrayList
            extractFilesToPass = New ArrayList
            fileinfo = New ListViewItem
            Dim count As Integer = 0

            ' extract all file
            If Me.FileList.SelectedItems.Count = 0 Then
                Return
            Else
                ' add selected files only
                For Each item In Me.FileList.SelectedItems
                    fileinfo = CType(item, ListViewItem)
                    extractFiles.Add(fileinfo.Clone)

                    ' Skips items already present in the temp folder. The check uses only the file
                    ' name, so any earlier file with that name is reused.
                    If Not Me.checkFileExistence(tempPath, System.IO.Path.GetFileName(fileinfo.SubItems.Item(ListViewIndex.FullPath).Text)) Then
                        extractFilesToPass.Add(fileinfo.Clone)

                    End If
                Next
            End If


            ' When every file already exists, the array is empty; DoWork then reports 0 files,
            ' threadOk stays True, and the files are opened below.
            Dim runParams() As Object = New Object() {tempPath, extractFilesToPass.ToArray(GetType(ListViewItem))}
            Try
                ' start Background working thread 
                Me.threadOk = True
                Me.RZExtractBgWorker.RunWorkerAsync(runParams)

            Catch ex As Exception
                ' error
                Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
                Me.errorMsgDisplayForm.Show()
            End Try

            ' IsBusy clears only when the completion callback runs on this thread. Pumping
            ' messages lets ProgressChanged and RunWorkerCompleted run, and they set threadOk
            ' before it is read below.
            While Me.RZExtractBgWorker.IsBusy()
                Application.DoEvents()
            End While

            If Me.threadOk Then
                For Each fitem In extractFiles.ToArray(GetType(ListViewItem))
                    fileinfo = CType(fitem, ListViewItem)

                    ' Only files found directly under tempPath are opened. Files that the worker
                    ' placed in subfolders for a multi-folder selection are not started.
                    If IO.File.Exists(System.IO.Path.Combine(tempPath, fileinfo.SubItems.Item(ListViewIndex.FileName).Text)) Then
                        System.Diagnostics.Process.Start(System.IO.Path.Combine(tempPath, fileinfo.SubItems.Item(ListViewIndex.FileName).Text))
                    End If
                Next

            End If

        Else
            ' getTempFolderPath returns the path with a trailing separator; DoExtractZipFile
            ' creates the folder.
            Dim tempPath As String = getTempFolderPath(Me.archivePath)
            Dim extractFiles As New ArrayList

            For Each item In Me.FileList.SelectedItems
                extractFiles.Add(CType(item, ListViewItem).SubItems.Item(ListViewIndex.FullPath).Text)
            Next

            Dim para As New ArrayList
            para.Add(Me.archivePath)
            para.Add(tempPath)
            para.Add(extractFiles.ToArray(GetType(String)))

            Me.threadOk = True
            ' A three-item list selects the extract-selected path in ZipExtractBgWorker_DoWork.
            Me.ZipExtractBgWorker.RunWorkerAsync(para)

            While Me.ZipExtractBgWorker.IsBusy
                Application.DoEvents()
            End While

            If Me.threadOk Then
                For Each file As String In extractFiles
                    System.Diagnostics.Process.Start(System.IO.Path.Combine(tempPath, file))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' In RZ mode, dropped files are queued as they are, and dropped folders are expanded
    ''' recursively; the whole list then goes to RZAddFileBgWorker. In zip mode the drop only raises
    ''' the conversion prompt.
    ''' </summary>
    Private Sub FileList_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileList.DragDrop
        Me.StatusLabel.Text = ""

        If Me.isRZ Then
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim Files() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())

                Dim listTemp As New ArrayList

                Try
                    For Each file As String In Files
                        If IO.File.Exists(file) Then
                            listTemp.Add(file)
                        ElseIf (IO.Directory.Exists(file)) Then

                            Dim paths() As String = Me.processDirectory(file)

                            For Each path As String In paths
                                listTemp.Add(path)
                            Next

                        End If
                    Next

                    ' start Background working thread 
                    Me.threadOk = True
                    Me.RZAddFileBgWorker.RunWorkerAsync(listTemp.ToArray("".GetType))

                Catch ex As Exception
                    ' error
                    Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
                    Me.errorMsgDisplayForm.Show()
                End Try
            End If

        Else
            Me.DoPromptForConvert(Me.Text_ZipConversion_AddFile)

        End If

    End Sub

    ''' <summary>
    ''' Delete does nothing on an empty list; otherwise DoDelFile asks for confirmation before
    ''' anything is removed.
    ''' </summary>
    Private Sub ListView_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FileList.KeyDown

        If Me.FileList.Items.Count <= 0 Then
            ' no items existed, do nothing
        Else

            If e.KeyCode = Keys.Delete Then
                ' Action only if delete is pressed
                Me.DoDelFile()
            End If
        End If
    End Sub

    Private Sub FileList_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles FileList.ItemDrag
        If e.Button = Windows.Forms.MouseButtons.Left Then

            Dim files(0 To Me.FileList.SelectedItems.Count - 1) As String

            For index As Integer = 0 To Me.FileList.SelectedItems.Count - 1
                files(index) = Me.FileList.SelectedItems.Item(index).SubItems(ListViewIndex.FullPath).Text
            Next


        End If
    End Sub

    ''' <summary>
    ''' Only file-drop data shows the copy cursor, so other drags are refused before DragDrop.
    ''' </summary>
    Private Sub FileList_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileList.DragOver
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Keeps Delete and the status text in step with the selection. In zip mode, Delete then leads
    ''' to the conversion prompt.
    ''' </summary>
    Private Sub FileList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileList.SelectedIndexChanged

        If Me.FileList.SelectedItems.Count > 0 Then
            Me.DeleteFileButton.Enabled = True
            Me.StatusLabel.Text = Me.FileList.SelectedItems.Count.ToString + " file(s) selected"
        Else
            Me.DeleteFileButton.Enabled = False
            Me.StatusLabel.Text = ""

        End If

    End Sub


#End Region

#Region "Button Functionality"

    ''' <summary>
    ''' Locks the UI before showing the error. Callers must set threadError and threadErrorMsg
    ''' first.
    ''' </summary>
    Public Sub DoShowErrorMsg()

        Me.SetUIStatus(False)
        Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, Me.threadError, Me.threadErrorMsg)
        Me.errorMsgDisplayForm.Show()

    End Sub

    Public Sub DoShowTrialMsg()
        ' FilesToExclude is created at the start of each add run, so this is only valid after one
        ' has run.
        Me.trialVersionMessageForm = New trialVersionMessage(Me.FilesToExclude.ToArray(GetType(String)))
        Me.trialVersionMessageForm.Show()

    End Sub

    Public Sub DoShowAddFileFailMsg()
        Me.addFileFailDisplayForm = New AddFileFailForm(Me.FilesNotAdded.ToArray(GetType(String)))
        Me.addFileFailDisplayForm.Show()
    End Sub

    ''' <summary>
    ''' In RZ mode, the files picked in the multi-select dialog go to RZAddFileBgWorker. In zip
    ''' mode, the user is asked to convert first.
    ''' </summary>
    Public Sub DoAddFile()

        If Me.isRZ Then

            If Me.AddFileDialog.ShowDialog = DialogResult.OK Then
                Dim Files() As String = Me.AddFileDialog.FileNames

                Try
                    ' start Background working thread 
                    Me.threadOk = True
                    Me.RZAddFileBgWorker.RunWorkerAsync(Files)

                Catch ex As Exception
                    ' error
                    Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
                    Me.errorMsgDisplayForm.Show()
                End Try
            End If

        Else
            Me.DoPromptForConvert(Me.Text_ZipConversion_AddFile)
        End If


    End Sub

    ''' <summary>
    ''' With two or more rows selected, the confirmation names the count; with one, it names the
    ''' file; with none, nothing happens. Clones of the selected rows go to RZDelFileBgWorker, which
    ''' removes them by full path.
    ''' </summary>
    Public Sub DoDelFile()

        If Me.isRZ Then
            If Me.FileList.SelectedItems.Count > 1 Then
                If MsgBox("Are you sure to delete selected " + Me.FileList.SelectedItems.Count.ToString + " file(s)?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Confirm?") = MsgBoxResult.Yes Then
                    Dim dfiles As New ArrayList


                    Dim fileinfo As New ListViewItem
                    Dim count As Integer = 0

                    ' add selected files only
                    For Each item In Me.FileList.SelectedItems
                        fileinfo = CType(item, ListViewItem)
                        dfiles.Add(fileinfo.Clone)
                    Next

                    Try
                        ' start Background working thread 
                        Me.threadOk = True
                        Me.RZDelFileBgWorker.RunWorkerAsync(dfiles.ToArray(fileinfo.GetType))
                    Catch ex As Exception
                        Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
                        Me.errorMsgDisplayForm.Show()

                    End Try

                End If

            ElseIf Me.FileList.SelectedItems.Count > 0 Then

                If MsgBox("Are you sure to delete " + Me.FileList.SelectedItems(0).SubItems(ListViewIndex.FileName).Text + "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Confirm?") = MsgBoxResult.Yes Then

                    Dim dfiles As New ArrayList


                    Dim fileinfo As New ListViewItem
                    Dim count As Integer = 0

                    ' add selected files only
                    For Each item In Me.FileList.SelectedItems
                        fileinfo = CType(item, ListViewItem)
                        dfiles.Add(fileinfo.Clone)
                    Next

                    Try
                        ' start Background working thread 
                        Me.threadOk = True
                        Me.RZDelFileBgWorker.RunWorkerAsync(dfiles.ToArray(fileinfo.GetType))
                    Catch ex As Exception
                        Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
                        Me.errorMsgDisplayForm.Show()

                    End Try

                End If
            End If

        Else
            Me.DoPromptForConvert(Me.Text_ZipConversion_DelFile)

        End If

    End Sub


    ''' <summary>
    ''' Shown whenever RefreshToolBar finds an empty list; Yes goes straight into DoAddFile.
    ''' </summary>
    Public Sub DoPromptForAdd()
        If MsgBox("This is an empty archive. Browse file(s) to archive now?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "New Archive Created") = MsgBoxResult.Yes Then
            Me.DoAddFile()
        End If
    End Sub

    ''' <summary>
    ''' Yes converts the zip at archivePath. No leaves the zip open and unchanged and shows only a
    ''' notice.
    ''' </summary>
    Public Sub DoPromptForConvert(ByVal customMessage As String)
        If MsgBox("Save current archive as RZ format to continue " + customMessage + "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Convert To RZ Archive") = MsgBoxResult.Yes Then
            'convertion 
            Me.DoConvertZipArchive(Me.archivePath)
        Else
            MsgBox("Operation cannot be proceeded without conversion", MsgBoxStyle.Information, "Operation Terminated")
        End If
    End Sub

    ''' <summary>
    ''' Creates a new archive without adding files. The completion handler rebuilds the empty list,
    ''' and that raises the add prompt.
    ''' </summary>
    Public Sub DoAddArchive(ByVal _path As String, ByVal _mode As Integer)
        Me.compression_mode = _mode
        ' start Background working thread to create new archive
        Me.threadOk = True

        Me.RZNewArchiveBgWorker.RunWorkerAsync(_path)
    End Sub

    ''' <summary>
    ''' A two-step chain: create the archive at _path, then, only if creation succeeded, add
    ''' addToFileList. isAddTo keeps the completion handler from refreshing the empty list, so the
    ''' add prompt does not appear between the steps.
    ''' </summary>
    Public Sub DoAddToArchive(ByVal _path As String, ByVal _mode As Integer)
        Me.compression_mode = _mode

        ' start Background working thread to create new archive
        Me.threadOk = True
        Me.isAddTo = True
        Me.RZNewArchiveBgWorker.RunWorkerAsync(_path)
        ' wait for new archive creation
        While Me.RZNewArchiveBgWorker.IsBusy

            ' Waiting here lets RZNewArchiveBgWorker_RunWorkerCompleted run before the add starts.
            ' That handler sets isRZ, and threadOk reflects any creation error.
            Application.DoEvents()
        End While



        ' start adding files after the arc. created
        If Me.threadOk Then
            Try
                ' start Background working thread 
                Me.threadOk = True
                Me.RZAddFileBgWorker.RunWorkerAsync(Me.addToFileList)
            Catch ex As Exception
                ' error
                Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
                Me.errorMsgDisplayForm.Show()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds an Archiver for the file and accepts it only when GetFileType returns True.
    ''' IOException from the constructor is shown in a message box; any other exception reaches the
    ''' caller.
    ''' </summary>
    Public Sub DoOpenArchive(ByVal _path As String)
        Dim opened As RZ_Compression.Archiver
        Try
            opened = New RZ_Compression.Archiver(_path)
        Catch ioex As IO.IOException

            MsgBox(ioex.Message, MsgBoxStyle.OkOnly, "Operation Terminated")
            Exit Sub
        End Try

        ' Me.RZ keeps the archive shown until this file is accepted. Only a lowercase ".zip"
        ' extension is retried as a zip.
        If Not opened.GetFileType() Then
            ' check for zip file
            If Path.GetExtension(_path).CompareTo(".zip") = 0 Then

                ' zip file convert
                Me.DoOpenZipArchive(_path)


                Exit Sub
            Else
                MsgBox("File is corrupted or in unknown format. Operation terminated.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Unknown file format")
                Exit Sub

            End If

        End If
        ' The archive becomes current only after it has passed the format check.
        RZ = opened

        ' if no exception thrown -- file ok to read
        Try

            Me.Text = FormTitle + " - " + Path.GetFileName(_path)

            ' Shows the size of the archive file on disk.
            Me.FileInfoStripItem.Text = getFileSizeDisplayText(RZ.path)
            Me.StatusLabel.Text = Me.TagArchiveOpenSuccess


            Me.FileList.AllowDrop = True

            ' Set before the list is rebuilt, so the prompts from RefreshToolBar take the RZ path.
            Me.isRZ = True

            RefreshFileList()

        Catch ex As Exception
            Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
            Me.errorMsgDisplayForm.Show()

            StatusLabel.Text = "Failure openning archive"

        End Try

    End Sub


#Region "RZNewArchiveBgWorker"

    Private Sub RZNewArchiveBgWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles RZNewArchiveBgWorker.DoWork
        ' Progress values are message codes, not percentages: 0 disables the UI, 10 carries the
        ' new path, 98 means deleting an existing file failed (message only, nothing is made), 99
        ' means creating the archive failed. ReportProgress needs WorkerReportsProgress, which the
        ' designer sets on every worker.
        Me.RZNewArchiveBgWorker.ReportProgress(0)

        ' The target archive path given to RunWorkerAsync.
        Dim targetPath As String = e.Argument

        ' check existence
        If IO.File.Exists(targetPath) Then
            ' delete file 
            Try
                ' An existing file at the target is deleted first so the new archive starts empty;
                ' if that fails, code 98 is reported and no archive is made.
                IO.File.Delete(targetPath)
            Catch ex As Exception
                Me.RZNewArchiveBgWorker.ReportProgress(98, ex)
                Exit Sub
            End Try
        End If


        ' perform Add operation
        Try
            ' Assigned on the worker thread. If the constructor throws, RZ keeps its earlier
            ' archive, and code 99 reports the error.
            Me.RZ = New RZ_Compression.Archiver(targetPath)
            ' Code 10 is reported only after the archive object exists; it carries the path used
            ' for the window title.
            Me.RZNewArchiveBgWorker.ReportProgress(10, targetPath)

        Catch ex As Exception
            Me.RZNewArchiveBgWorker.ReportProgress(99, ex)
        End Try
    End Sub

    ''' <summary>
    ''' 0 locks the UI, and 10 puts the new file name in the title. Codes 98 and 99 both clear
    ''' threadOk and show the error; 98 omits the stack trace. Clearing threadOk stops
    ''' DoAddToArchive from starting its add.
    ''' </summary>
    Private Sub RZNewArchiveBgWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles RZNewArchiveBgWorker.ProgressChanged
        If e.ProgressPercentage = 0 Then
            Me.SetUIStatus(False)
        ElseIf e.ProgressPercentage = 10 Then

            Dim newPath As String = CType(e.UserState, String)

            Me.Text = FormTitle + " - " + Path.GetFileName(newPath)

        ElseIf e.ProgressPercentage = 98 Then

            Dim ex As Exception = CType(e.UserState, Exception)

            Me.threadError = ex.Message
            Me.threadErrorMsg = ""
            Me.threadOk = False
            Me.DoShowErrorMsg()

        ElseIf (e.ProgressPercentage = 99) Then
            Dim ex As Exception = CType(e.UserState, Exception)

            Me.threadError = ex.Message
            Me.threadErrorMsg = ex.StackTrace
            Me.threadOk = False
            Me.DoShowErrorMsg()
        End If
    End Sub

    ''' <summary>
    ''' A plain create rebuilds the list, which for a new, empty archive raises the add prompt; a
    ''' chained create only resets isAddTo. On success the archive is marked RZ, drops are allowed
    ''' and the size reads "0Bytes".
    ''' </summary>
    Private Sub RZNewArchiveBgWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RZNewArchiveBgWorker.RunWorkerCompleted
        ' first time init -- then disable

        If Not Me.isAddTo Then
            Me.RefreshFileList()


        Else
            Me.isAddTo = False

        End If

        If Me.threadOk Then
            Me.isRZ = True
            Me.FileList.AllowDrop = True
            Me.FileInfoStripItem.Text = formatfileSize("0")
            Me.StatusLabel.Text = Me.TagArchiveCreateSuccess

            Me.SetUIStatus(True)
        End If

    End Sub
#End Region

#Region "RZAddFileBgWorker"

    ''' <summary>
    ''' Filters the incoming paths and then adds the survivors in one RZ.Add call. An unregistered,
    ''' expired copy applies the size and count limits without the open test; any other copy applies
    ''' the open test without limits.
    ''' </summary>
    Private Sub RZAddFileBgWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles RZAddFileBgWorker.DoWork
        Me.RZAddFileBgWorker.ReportProgress(0)

        Dim fileArray() As String = e.Argument
        Dim filepaths As New ArrayList
        Me.FilesToExclude = New ArrayList
        Me.FilesNotAdded = New ArrayList
        ' The count already in the archive is read once; files accepted in this run are added to
        ' it while checking the count limit.
        Dim currentCount As Integer = Me.RZ.getfilenum
        ' Registration is re-checked on every run, so registering during a session removes the
        ' limits for the next add.
        Dim isTrial As Boolean = Not Me.checkRegister()

        Me.allFileValid = True
        Me.AddOk = True

        Dim streamTest As IO.FileStream

        ' pre-verify if any incomplete file downloads selected (i.e. bittorrent downloading, ...etc.)
        If isTrial And Me.isExpired Then

            For Each filename As String In fileArray

                Dim fileinfo As New System.IO.FileInfo(filename)


                ' Example: with 2998 files in the archive and five small files dropped, the first
                ' passes (2998+0<3000), the second passes (2998+1<3000), and the other three are
                ' excluded.
                If (fileinfo.Length <= Me.FileSizeLimit) And (currentCount + filepaths.Count < Me.FileNumberLimit) Then
                    filepaths.Add(filename)

                Else
                    Me.AddOk = False
                    Me.FilesToExclude.Add(filename)
                End If

            Next

        Else

            For Each filename As String In fileArray
                Try
                    ' Opening each file for reading weeds out files another process holds or the
                    ' user may not read; such files go to FilesNotAdded instead of stopping the run.
                    streamTest = New IO.FileStream(filename, FileMode.Open, FileAccess.Read)
                    streamTest.Close()

                    filepaths.Add(filename)
                Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    ' file cannot be open
                    Me.allFileValid = False
                    Me.FilesNotAdded.Add(filename)
                End Try

            Next
        End If

        If (Not Me.FilesToExclude Is Nothing) And (Me.FilesToExclude.Count > 0) Then
            Me.AddOk = False
        End If

        ' When nothing was accepted, RZ.Add is not called and no refresh is reported.
        If filepaths.Count > 0 Then
            ' add archive with all valid files
            Try
                Me.RZ.Add(filepaths.ToArray(GetType(String)), Me.compression_mode)

                ' Code 10 makes the UI thread rebuild the list. e.Result carries the added count
                ' as text for the status line.
                Me.RZAddFileBgWorker.ReportProgress(10)
                e.Result = filepaths.Count.ToString
            Catch ex As Exception
                ' Code 99 carries the exception; the result becomes "0".
                Me.RZAddFileBgWorker.ReportProgress(99, ex)
                e.Result = "0"
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Code 0 locks the UI, 10 rebuilds the list from RZ, and 99 clears threadOk and shows the
    ''' error.
    ''' </summary>
    Private Sub RZAddFileBgWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles RZAddFileBgWorker.ProgressChanged

        If e.ProgressPercentage = 0 Then
            Me.SetUIStatus(False)
        ElseIf e.ProgressPercentage = 10 Then
            Me.RefreshFileList()

        ElseIf e.ProgressPercentage = 99 Then
            Dim ex As Exception = CType(e.UserState, Exception)

            Me.threadOk = False
            Me.threadError = ex.Message
            Me.threadErrorMsg = ex.StackTrace
            Me.DoShowErrorMsg()
        End If

    End Sub

    ''' <summary>
    ''' Unlocks the UI first. If isRZ is still False, it is set and the temp extraction folder is
    ''' purged. The limit message and the failed-file message are then shown if needed. Status and
    ''' size are updated only when no error was reported.
    ''' </summary>
    Private Sub RZAddFileBgWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RZAddFileBgWorker.RunWorkerCompleted
        Me.SetUIStatus(True)

        ' create archive if not already exists
        If Not Me.isRZ Then
            Me.isRZ = True
            ' purge temp folder
            PurgeFolder(Me.archiveExtractPath)

        End If

        If Not Me.AddOk Then
            ' file exceeded limit
            Me.DoShowTrialMsg()
        End If

        If Not Me.allFileValid Then
            Me.DoShowAddFileFailMsg()
        End If

        If Me.threadOk Then
            StatusLabel.Text = "Added " & e.Result & " file(s)."
            Me.FileInfoStripItem.Text = getFileSizeDisplayText(RZ.path)

        End If

    End Sub
#End Region

#Region "RZDelFileBgWorker"
    ''' <summary>
    ''' Each row's FullPath text identifies a file for RZ.Remove. The reported count is the number
    ''' of rows passed in.
    ''' </summary>
    Private Sub RZDelFileBgWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles RZDelFileBgWorker.DoWork
        Me.RZDelFileBgWorker.ReportProgress(0)
        Dim fileArray() As ListViewItem = e.Argument
        Dim filepaths As New ArrayList

        Try
            For Each file As ListViewItem In fileArray
                filepaths.Add(file.SubItems(ListViewIndex.FullPath).Text)
            Next

            RZ.Remove(filepaths.ToArray("".GetType))
            ' Code 10 rebuilds the list on the UI thread before the completion handler writes the
            ' status.
            Me.RZDelFileBgWorker.ReportProgress(10)
            e.Result = fileArray.Length.ToString
        Catch ex As Exception
            Me.RZDelFileBgWorker.ReportProgress(99, ex)
            e.Result = "0"
        End Try
    End Sub

    ''' <summary>
    ''' Code 0 locks the UI, 10 rebuilds the list, and 99 clears threadOk and shows the error.
    ''' </summary>
    Private Sub RZDelFileBgWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles RZDelFileBgWorker.ProgressChanged
        If e.ProgressPercentage = 0 Then
            Me.SetUIStatus(False)
        ElseIf e.ProgressPercentage = 10 Then
            Me.RefreshFileList()
        ElseIf e.ProgressPercentage = 99 Then
            Dim ex As Exception = CType(e.UserState, Exception)

            Me.threadOk = False
            Me.threadError = ex.Message
            Me.threadErrorMsg = ex.StackTrace
            Me.DoShowErrorMsg()
        End If
    End Sub

    ''' <summary>
    ''' Status and size are shown only when no error was reported.
    ''' </summary>
    Private Sub RZDelFileBgWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RZDelFileBgWorker.RunWorkerCompleted
        Me.SetUIStatus(True)

        If Me.threadOk Then
            StatusLabel.Text = "Deleted " & e.Result & " file(s)."
            Me.FileInfoStripItem.Text = getFileSizeDisplayText(RZ.path)
        End If
    End Sub
#End Region

#Region "RZExtractBgWorker"
    ''' <summary>
    ''' Extracts the given rows into the target folder. When every path shares one folder, all files
    ''' go straight into the target. Otherwise the common root and relative folders are worked out,
    ''' root files go into the target and each relative folder is recreated beneath it. Example:
    ''' "C:\d\x\a.txt" and "C:\d\y\b.txt" give root "C:\d" and folders {x,y}, so a.txt lands in
    ''' target\x.
    ''' </summary>
    Private Sub RZExtractBgWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles RZExtractBgWorker.DoWork
        Me.RZExtractBgWorker.ReportProgress(0)

        ' e.Argument is the Object() {targetPath, ListViewItem()} built by the caller.
        Dim targetPath As String = e.Argument(0) ' target folder path
        Dim extractItems As ListViewItem() = e.Argument(1) ' array of files to extract

        ' file structure? if got object in arraylist below, yes
        Dim filestructure As New ArrayList

        Dim fileInArc() As RZ_Compression.Archiver.RZfileinfo = Me.RZ.list
        Dim extractfiles(extractItems.Length - 1) As String

        ' transfer selected file paths to String()
        For i As Integer = 0 To extractItems.Length - 1
            extractfiles(i) = extractItems(i).SubItems(ListViewIndex.FullPath).Text
        Next

        ' An empty request reports 0 files and ends without touching the archive.
        If extractfiles.Length <= 0 Then
            Me.RZExtractBgWorker.ReportProgress(10, extractfiles.Length)
            Exit Sub
        End If

        ' determine root folder
        Dim testpath As String = Path.GetDirectoryName(extractfiles(0))
        Dim tempstruct As String = ""

        For Each spath As String In extractfiles
            Dim _sTemp As String = Path.GetDirectoryName(spath)

            ' The first path in a different folder switches to structured extraction; the root and
            ' folder list are computed only once.
            If _sTemp.CompareTo(testpath) <> 0 Then
                ' signal that file does have a structure other it's root
                tempstruct = Me.getFileStructureRoot(extractfiles)

                filestructure = getFileStructure(extractfiles, tempstruct)
                Exit For
            End If
        Next

        Dim temppaths As New ArrayList

        If filestructure.Count > 0 Then
            Try
                For Each spath As String In extractfiles
                    ' Files whose folder equals the common root are extracted straight into
                    ' targetPath.
                    If Path.GetDirectoryName(spath).CompareTo(tempstruct) = 0 Then
                        temppaths.Add(spath)
                    End If

                Next

                Me.RZ.decompress(temppaths.ToArray(GetType(String)), targetPath)


                temppaths.Clear()

                ' decompress the file structure
                For Each par As String In filestructure

                    For Each fs As String In extractfiles

                        ' Removing the root leaves a leading separator, e.g. "C:\d\x" → "\x", so
                        ' it is compared with the separator plus the relative folder.
                        If Path.GetDirectoryName(fs).Replace(tempstruct, "").CompareTo(System.IO.Path.DirectorySeparatorChar + par) = 0 Then

                            temppaths.Add(fs)

                        End If
                    Next

                    ' Each relative folder is created under the target before its files are
                    ' decompressed into it.
                    If Not Directory.Exists(System.IO.Path.Combine(targetPath, par)) Then
                        Directory.CreateDirectory(Path.Combine(targetPath, par))
                    End If

                    Me.RZ.decompress(temppaths.ToArray(GetType(String)), Path.Combine(targetPath, par))

                    temppaths.Clear()
                Next

                Me.RZExtractBgWorker.ReportProgress(10, extractfiles.Length)
            Catch ex As Exception
                ' 10 with "0" is sent before 99, so after the error the status reads "Error
                ' encountered - 0 file(s) extracted."
                Me.RZExtractBgWorker.ReportProgress(10, "0")
                Me.RZExtractBgWorker.ReportProgress(99, ex)
            End Try
        Else

            Try
                For Each spath As String In extractfiles
                    temppaths.Add(spath)
                Next

                Me.RZ.decompress(temppaths.ToArray(GetType(String)), targetPath)
                Me.RZExtractBgWorker.ReportProgress(10, extractfiles.Length)
            Catch ex As Exception
                Me.RZExtractBgWorker.ReportProgress(10, "0")
                Me.RZExtractBgWorker.ReportProgress(99, ex)
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Code 0 locks the UI, and 10 writes the extracted count. Code 99 clears threadOk, shows the
    ''' error and prefixes the status that code 10 had set.
    ''' </summary>
    Private Sub RZExtractBgWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles RZExtractBgWorker.ProgressChanged
        If e.ProgressPercentage = 0 Then
            Me.SetUIStatus(False)
        ElseIf e.ProgressPercentage = 10 Then
            StatusLabel.Text = e.UserState.ToString + " file(s) extracted."
        ElseIf e.ProgressPercentage = 99 Then
            Dim ex As Exception = CType(e.UserState, Exception)

            Me.threadOk = False
            Me.threadError = ex.Message
            Me.threadErrorMsg = ex.StackTrace
            Me.DoShowErrorMsg()

            StatusLabel.Text = TagError + " - " + StatusLabel.Text
        End If
    End Sub

    ''' <summary>
    ''' Always unlocks the UI, whatever the outcome.
    ''' </summary>
    Private Sub RZExtractBgWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RZExtractBgWorker.RunWorkerCompleted
        Me.SetUIStatus(True)
    End Sub
#End Region

    ' click to remove
    Private Sub WelcomeLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WelcomeLabel.Click
        Me.WelcomeLabel.Hide()
    End Sub

    ''' <summary>
    ''' Any earlier About form is disposed, and the new one opens at the main form's position.
    ''' </summary>
    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        If Not Me.aboutDisplayForm Is Nothing Then
            Me.aboutDisplayForm.Dispose()
        End If

        Me.aboutDisplayForm = New AboutForm

        Me.aboutDisplayForm.Location = Me.Location
        Me.aboutDisplayForm.Show()
    End Sub

    ''' <summary>
    ''' The form is rebuilt each time, so it shows the current registration and expiry state.
    ''' </summary>
    Private Sub RegisterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegisterToolStripMenuItem.Click
        If Not Me.registerDisplayForm Is Nothing Then
            Me.registerDisplayForm.Dispose()
        End If
        Me.registerDisplayForm = New RegisterForm(checkRegister(), isExpired)
        Me.registerDisplayForm.Location = Me.Location
        Me.registerDisplayForm.Show()
    End Sub


    Private Sub HelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem.Click
        ' The help file is looked up next to the running assembly.
        Help.ShowHelp(Me, System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + System.IO.Path.DirectorySeparatorChar + "Archiver.chm")
    End Sub

    ''' <summary>
    ''' Recursive delete; any failure, such as a missing folder or a file in use, is ignored.
    ''' </summary>
    Private Sub PurgeFolder(ByVal _path As String)
        Try
            Directory.Delete(_path, True)

        Catch ex As Exception
            ' do nothing
        End Try

    End Sub

    Private Function getTempFolderPath(ByVal _keyword As String) As String
        ' Builds temp path + millisecond timestamp + "-" + name without extension + separator;
        ' e.g. "pack.zip" gives a folder ending in "-pack\". GetTempPath already ends with a
        ' separator.
        Return IO.Path.GetTempPath + DateTime.Now.ToString("yyyyMMddHHmmssfff") + "-" + IO.Path.GetFileNameWithoutExtension(_keyword) + System.IO.Path.DirectorySeparatorChar
    End Function

    ''' <summary>
    ''' Like DoAddToArchive, but with AddAfterConvert set it also waits for the add and then opens
    ''' the add-file dialog. By then isRZ is True, so DoAddFile goes to the RZ branch and does not
    ''' prompt for conversion again.
    ''' </summary>
    Public Sub DoAddToConvertedArchive(ByVal _path As String, ByVal _mode As Integer)
        Me.compression_mode = _mode
        ' start Background working thread to create new archive
        Me.threadOk = True
        Me.isAddTo = True
        Me.RZNewArchiveBgWorker.RunWorkerAsync(_path)
        ' wait for new archive creation
        While Me.RZNewArchiveBgWorker.IsBusy
            Application.DoEvents()
        End While

        ' start adding files after the arc. created
        If Me.threadOk Then
            Try
                ' start Background working thread 
                Me.threadOk = True
                Me.RZAddFileBgWorker.RunWorkerAsync(Me.addToFileList)
            Catch ex As Exception
                ' error
                Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
                Me.errorMsgDisplayForm.Show()
            End Try
        End If

        If Me.AddAfterConvert Then
            ' perform add function
            While Me.RZAddFileBgWorker.IsBusy
                Application.DoEvents()
            End While

            ' Cleared before DoAddFile so the follow-on dialog is shown only once.
            Me.AddAfterConvert = False
            Me.DoAddFile()

        End If

    End Sub


#Region "Non RZ Archive Handling"

    ''' <summary>
    ''' Opens the zip with ZipFile. An empty list extracts every file entry; otherwise each listed
    ''' name is looked up with GetEntry. Entries whose resolved output path falls outside the target
    ''' folder are skipped, e.g. a name starting with "..\".
    ''' </summary>
    Private Sub DoExtractZipFile(ByVal _sourceZipPath As String, ByVal _targetPath As String, ByVal extractFileList() As String)
        ' check target path
        Dim extractPath As Object = _targetPath + Path.DirectorySeparatorChar

        If Not Directory.Exists(_targetPath) Then
            Directory.CreateDirectory(_targetPath)
        End If

        ' ZipFile reads from this FileStream; z.Close in Finally runs whether extraction ends
        ' normally or by an exception.
        Dim z As New ZipFile(New System.IO.FileStream(_sourceZipPath, IO.FileMode.Open))


        Dim target As ZipEntry

        Try
            ' if selected file no is 0 -- same as extract all
            If extractFileList.Length = 0 Then
                ' extract all file

                For Each target In z
                    Dim outName As String = extractPath & target.Name
                    If target.IsFile AndAlso isInsideFolder(_targetPath, outName) Then
                        ' False means SaveFile does not consult the stream's Length.
                        SaveFile(z.GetInputStream(target), outName, target.Size, False)
                    End If
                Next
            Else
                ' extract selected files only
                For Each entry As String In extractFileList
                    target = z.GetEntry(entry)
                    Dim outName As String = extractPath & target.Name
                    If isInsideFolder(_targetPath, outName) Then
                        SaveFile(z.GetInputStream(target), outName, target.Size, False)
                    End If
                Next
            End If
        Finally
            z.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Extracts the whole zip into a new temp folder, records that folder in archiveExtractPath and
    ''' returns it. Entries are read in order from one ZipInputStream; while an entry is current,
    ''' the stream yields that entry's data.
    ''' </summary>
    Private Function DoExtractZipArchive(ByVal _sourceZipPath As String) As String

        Dim tempFolderName As String = getTempFolderPath(_sourceZipPath)
        Me.archiveExtractPath = tempFolderName
        ' create temp folder for extraction
        Directory.CreateDirectory(tempFolderName)

        ' extract all
        Dim s As New ZipInputStream(New FileStream(_sourceZipPath, FileMode.Open))

        Try

            Dim theEntry As ZipEntry = s.GetNextEntry

            While Not theEntry Is Nothing

                ' Directory entries are skipped, and so are names that resolve outside the temp
                ' folder; SaveFile creates the folders that files need.
                If theEntry.IsFile AndAlso isInsideFolder(tempFolderName, tempFolderName & theEntry.Name) Then

                    ' True asks SaveFile to skip entries whose stream reports no length.
                    SaveFile(s, tempFolderName & theEntry.Name, theEntry.Size, True)


                End If

                theEntry = s.GetNextEntry
            End While

            s.Close()
        Finally
            s.Close()
        End Try
        Return tempFolderName
    End Function

    ''' <summary>
    ''' Both paths are made absolute, and the base gets a trailing separator, so "C:\out" does not
    ''' match "C:\outer\x". The comparison ignores case.
    ''' </summary>
    Private Function isInsideFolder(ByVal baseFolder As String, ByVal fullName As String) As Boolean
        Dim basePath As String = Path.GetFullPath(baseFolder)
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString) Then
            basePath += Path.DirectorySeparatorChar
        End If
        Return Path.GetFullPath(fullName).StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Writes a stream to a file without closing the source stream. An unreadable source, or an
    ''' empty one when checkStreamLength is True, writes nothing. FileMode.Create replaces an
    ''' existing file.
    ''' </summary>
    Private Sub SaveFile(ByVal stream As IO.Stream, ByVal fullName As String, ByVal uncompressedSize As Long, ByVal checkStreamLength As Boolean)
        ' perform empty enrty checking
        If Not stream.CanRead Then
            Exit Sub
        End If

        If checkStreamLength AndAlso stream.Length <= 0 Then
            Exit Sub
        End If

        ' start saving
        Dim target As FileStream = Nothing

        Try
            ' create folders if not exists
            If Not Directory.Exists(System.IO.Path.GetDirectoryName(fullName)) Then
                Directory.CreateDirectory(System.IO.Path.GetDirectoryName(fullName))
            End If

            ' extract file
            Dim data(65535) As Byte
            target = New FileStream(fullName, FileMode.Create)

            ' size: 
            If uncompressedSize > 0 Then
                'copy content
                Dim size As Integer = stream.Read(data, 0, data.Length)
                While size > 0
                    target.Write(data, 0, size)

                    size = stream.Read(data, 0, data.Length)
                End While

            End If
        Finally
            If Not target Is Nothing Then
                target.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Conversion is done in three steps. First the whole zip is extracted by the worker, given a
    ''' one-item list, and this method waits for it. Then every file in the temp folder is
    ''' collected: top-level files first, then each subfolder recursively. Finally the list is
    ''' queued in addToFileList, AddAfterConvert is set, and a ConvertArchive-mode settings form is
    ''' shown.
    ''' </summary>
    Private Sub DoConvertZipArchive(ByVal _zipFilePath As String)
        Dim para As New ArrayList
        para.Add(_zipFilePath)

        ' start Zip extraction
        Me.threadOk = True
        Me.ZipExtractBgWorker.RunWorkerAsync(para)
        While Me.ZipExtractBgWorker.IsBusy
            ' wait until extraction complete
            Application.DoEvents()
        End While
        ' A failed extraction has already been shown by the completion handler, so the conversion
        ' stops here.
        If Not Me.threadOk Then Exit Sub
        ' temp folder path recorded

        ' add all files

        ' getting current file list
        Dim targetPath As String = Me.archiveExtractPath

        Dim extractFiles As New ArrayList

        ' get all files
        Try
            For Each path As String In IO.Directory.GetFiles(targetPath)
                extractFiles.Add(path)
            Next

            For Each path As String In IO.Directory.GetDirectories(targetPath)
                extractFiles.AddRange(Me.processDirectory(path))
            Next

        Catch ex As Exception
            ' A listing error is shown, but the settings form still opens with whatever files were
            ' collected.
            Me.errorMsgDisplayForm = New ErrorDisplayForm(Me, ex.Message, ex.StackTrace)
            Me.errorMsgDisplayForm.Show()
        End Try

        ' pass filelist to DoAddFile()
        Me.addToFileList = extractFiles.ToArray(GetType(String))

        If Not Me.newArchiveSettingForm Is Nothing Then
            Me.newArchiveSettingForm.Dispose()
        End If
        Me.newArchiveSettingForm = New NewArchiveForm(Me, NewArchiveForm.OpenMode.ConvertArchive)
        Me.AddAfterConvert = True

        Me.newArchiveSettingForm.Show()
        ' hide init message
        Me.WelcomeLabel.Visible = False

    End Sub


    ''' <summary>
    ''' First opens and closes a ZipInputStream, so that a missing or locked file turns into a plain
    ''' message box. It then reads every entry in order, fills the list, and records the path, size,
    ''' status and title. Any other error goes to DoShowErrorMsg, which locks the UI.
    ''' </summary>
    Private Sub DoOpenZipArchive(ByVal _zipFilePath As String)


        Try
            ' File hold, handling zip archive

            Dim zipInputStream0 As New ZipInputStream(File.OpenRead(_zipFilePath))
            ' testing if following file readable

            zipInputStream0.Close()

        Catch ioex As IO.IOException

            MsgBox(ioex.Message, MsgBoxStyle.OkOnly, "Operation Terminated")

            Exit Sub
        End Try

        ' if no exception thrown -- file ok to read
        Dim zipInputStream As ZipInputStream = Nothing
        Try
            ' no exception thrown - handle zip file
            zipInputStream = New ZipInputStream(File.OpenRead(_zipFilePath))

            ' Entries are collected in stream order; GetNextEntry returns Nothing after the last
            ' one.
            Dim ze As ZipEntry = zipInputStream.GetNextEntry
            Dim zipfilelist As New ArrayList

            While Not ze Is Nothing

                zipfilelist.Add(ze)

                ze = zipInputStream.GetNextEntry
            End While

            Me.RefreshZipFileList(zipfilelist)

            Me.archivePath = _zipFilePath

            Me.FileInfoStripItem.Text = getFileSizeDisplayText(New IO.FileInfo(_zipFilePath).Length)
            Me.StatusLabel.Text = Me.TagZipOpenSuccess

            Me.Text = FormTitle + " - " + Path.GetFileName(_zipFilePath)

        Catch ex As Exception
            Me.threadError = ex.Message
            Me.threadErrorMsg = ex.StackTrace
            Me.DoShowErrorMsg()
            Me.StatusLabel.Text = Me.TagError
        Finally
            ' The stream is closed whether listing succeeded or failed.
            If Not zipInputStream Is Nothing Then zipInputStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Lists only file entries, with name, full entry name, size, time and compressed size,
    ''' matching the RZ column order. isRZ is set False before RefreshToolBar, so any prompt from
    ''' there leads to the conversion path.
    ''' </summary>
    Private Sub RefreshZipFileList(ByVal _zipEntryArray As ArrayList)
        Dim targetArchive() As ZipEntry = _zipEntryArray.ToArray(GetType(ZipEntry))

        Me.WelcomeLabel.Hide()
        Me.FileList.Items.Clear()

        Me.FileList.GridLines = True
        Me.FileList.View = View.Details

        Me.FileList.AllowDrop = True


        For Each file As ZipEntry In targetArchive
            If file.IsFile Then
                Dim info As New ListViewItem
                Me.FileList.Items.Add(info)

                info.SubItems.Add(Path.GetFileName(file.Name))
                info.SubItems.Add(file.Name)
                info.SubItems.Add(file.Size.ToString)
                info.SubItems.Add(file.DateTime)
                info.SubItems.Add(file.CompressedSize)

                Me.archiveType = file.CompressionMethod

            End If
        Next

        Me.isRZ = False

        RefreshToolBar()

        Me.DeleteFileButton.Enabled = Me.FileList.SelectedItems.Count > 0


        ' Enabled even without an RZ archive, so Add in zip mode leads to the conversion prompt.
        Me.AddFileButton.Enabled = True
        Me.Refresh()
    End Sub
#End Region

    ''' <summary>
    ''' One item extracts the whole zip into a new temp folder and leaves its path in
    ''' archiveExtractPath; three items extract the listed entries into item 1, or everything when
    ''' item 1 is "". Callers wait on IsBusy; an error is shown on completion and clears threadOk.
    ''' </summary>
    Private Sub ZipExtractBgWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles ZipExtractBgWorker.DoWork
        Dim para As ArrayList = CType(e.Argument, ArrayList)
        If para.Count > 1 Then
            ' extract selected items only
            If CType(para.Item(1), String).CompareTo("") = 0 Then
                ' if no destination path entered
                Me.DoExtractZipArchive(para.Item(0))
            Else
                ' Runs on the worker thread. An exception from either extract method ends DoWork
                ' and reaches RunWorkerCompleted as e.Error.
                Me.DoExtractZipFile(para.Item(0), para.Item(1), para.Item(2))
            End If

        Else
            ' Extract All
            Me.DoExtractZipArchive(para.Item(0))
        End If

    End Sub

    ''' <summary>
    ''' An error clears threadOk, which callers waiting on IsBusy check; the error form is then
    ''' shown.
    ''' </summary>
    Private Sub ZipExtractBgWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles ZipExtractBgWorker.RunWorkerCompleted
        If Not e.Error Is Nothing Then
            Me.threadOk = False
            Me.threadError = e.Error.Message
            Me.threadErrorMsg = e.Error.StackTrace
            Me.DoShowErrorMsg()
        End If
    End Sub


#End Region
End Class
