'Drives the Data Scrambler window through its own buttons, in an X display (Xvfb), with Debian's xdotool for the file dialogs.
Public Class DataEncrypter_FormTests
    Implements IDisposable

    ReadOnly Window As New DataEncrypter_Form
    ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ReadOnly Messages As New List(Of String)
    ReadOnly Typed As New Queue(Of String) 'the path to type into each file dialog; "" keeps its proposed name
    WithEvents Answerer As New Timer With {.Interval = 700}
    Dim Seen, Handled As Form

    Public Sub New()
        Directory.CreateDirectory(Folder)
        'Mono's Open dialog starts in the Desktop folder, and once a Save dialog has been used it refuses a typed path while that folder is missing
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        Window.Show()
        Answerer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Answerer.Dispose()
        Window.Dispose()
        Directory.Delete(Folder, True)
    End Sub

    'Clicks OK on each message box, keeping its text; a file dialog gets a tick to show, then its queued path, then Return until it closes.
    Private Sub Answerer_Tick(sender As Object, e As EventArgs) Handles Answerer.Tick
        For Each open As Form In Application.OpenForms
            If Not open.Visible Then Continue For
            If open.GetType().Name = "MessageBoxForm" AndAlso open IsNot Handled Then
                Handled = open
                Messages.Add(CStr(open.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(open)))
                open.Controls.OfType(Of Button)().First().PerformClick()
                Return
            ElseIf open.GetType().Name = "DialogForm" Then
                If open IsNot Seen Then
                    Seen = open
                ElseIf Typed.Count > 0 AndAlso Typed.Peek() <> "" Then
                    Xdotool("type " & Typed.Dequeue())
                Else
                    If Typed.Count > 0 Then Typed.Dequeue()
                    Xdotool("key Return")
                End If
                Return
            End If
        Next
    End Sub

    Private Shared Sub Xdotool(arguments As String)
        Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    Private Function Find(name As String) As Control
        Return Window.Controls.Find(name, True).Single()
    End Function

    Private Sub Click(buttonName As String)
        CType(Find(buttonName), Button).PerformClick()
    End Sub

    'Clicks into the box, as a user does, types the text and presses Enter.
    Private Sub TypeWithEnter(boxName As String, text As String)
        Dim box = Find(boxName)
        Dim middle = box.PointToScreen(New Drawing.Point(box.Width \ 2, box.Height \ 2))
        Xdotool("mousemove " & middle.X & " " & middle.Y & " click 1 type " & text)
        Xdotool("key Return")
    End Sub

    'Runs the message loop, as the program does (so Enter reaches the AcceptButton), until the condition holds.
    Private Sub WaitFor(condition As Func(Of Boolean))
        Dim untilDone As New ApplicationContext
        Dim timeout = Stopwatch.StartNew()
        Using check As New Timer With {.Interval = 200}
            AddHandler check.Tick, Sub() If condition() OrElse timeout.Elapsed.TotalSeconds > 60 Then untilDone.ExitThread()
            check.Start()
            Application.Run(untilDone)
        End Using
    End Sub

    Private Function MakeFile(size As Integer) As String
        Dim data(size - 1) As Byte
        Call New Random(size).NextBytes(data)
        Dim file = Path.Combine(Folder, "data" & size & ".bin")
        IO.File.WriteAllBytes(file, data)
        Return file
    End Function

    Private Sub Encrypt(file As String, password As String)
        Find("TextBox1").Text = file
        Find("TextBox2").Text = password
        Click("Button2")
    End Sub

    'Decrypts the file's bmp into the Save dialog's proposed name, after the original is deleted.
    Private Sub Decrypt(file As String, password As String)
        IO.File.Delete(file)
        Find("TextBox3").Text = file & ".bmp"
        Find("TextBox4").Text = password
        Typed.Enqueue("")
        Click("Button4")
    End Sub

    Private Sub AssertRoundTrips(size As Integer, password As String)
        Dim file = MakeFile(size)
        Dim original = IO.File.ReadAllBytes(file)
        Encrypt(file, password)
        Decrypt(file, password)
        Assert.True(IO.File.Exists(file) AndAlso original.SequenceEqual(IO.File.ReadAllBytes(file)), size & " bytes under '" & password & "' did not come back whole")
    End Sub

    <Fact>
    Public Sub Start_RunsTheWindowUntilItIsClosed()
        Dim started As Form = Nothing
        Using closer As New Timer With {.Interval = 2000}
            AddHandler closer.Tick, Sub()
                                        started = Application.OpenForms.OfType(Of DataEncrypter_Form)().Single(Function(open) open IsNot Window AndAlso open.Visible)
                                        started.Close()
                                    End Sub
            closer.Start()
            GetType(DataEncrypter_Form).GetMethod("Main", Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic).Invoke(Nothing, Nothing)
        End Using
        Assert.Equal("Data Scrambler", started.Text)
        Assert.NotNull(started.Icon)
    End Sub

    <Fact>
    Public Sub BrowseToEncrypt_PutsTheChosenPathInFileName()
        Dim file = MakeFile(10)
        Typed.Enqueue(file)
        Click("Button1")
        Assert.Equal(file, Find("TextBox1").Text)
    End Sub

    <Fact>
    Public Sub BrowseToDecrypt_PutsTheChosenPathInEncryptedBmpFileAndShowsTheImage()
        Dim file = Path.Combine(Folder, "square.bmp")
        Using image As New Drawing.Bitmap(300, 300)
            image.Save(file, Drawing.Imaging.ImageFormat.Bmp)
        End Using
        Typed.Enqueue(file)
        Click("Button3")
        Assert.Equal(file, Find("TextBox3").Text)
        Assert.Equal(300, CType(Find("PictureBox1"), PictureBox).Image.Width)
    End Sub

    <Fact>
    Public Sub Encrypt_WritesTheBmpLogsAndClearsTheBoxes()
        Dim file = MakeFile(4000)
        Encrypt(file, "plain")
        Assert.True(IO.File.Exists(file & ".bmp"))
        Assert.Contains("Image saved successfully as: " & file & ".bmp", Messages.Single())
        Assert.NotNull(CType(Find("PictureBox1"), PictureBox).Image)
        Assert.Contains("100% Complete...", Find("TextBox5").Text)
        Assert.Equal("", Find("TextBox1").Text & Find("TextBox2").Text)
    End Sub

    <Fact>
    Public Sub Encrypt_WithoutPasswordOrFile_WritesNothing()
        Dim file = MakeFile(100)
        Encrypt(file, "")
        Encrypt("", "plain")
        Assert.Contains("Please enter a password", Messages(0))
        Assert.Contains("Please select a file to encrypt", Messages(1))
        Assert.False(IO.File.Exists(file & ".bmp"))
    End Sub

    <Fact>
    Public Sub Decrypt_SavesTheOriginalUnderTheProposedName()
        AssertRoundTrips(4000, "plain")
    End Sub

    <Fact>
    Public Sub Decrypt_RefusesAWrongPasswordAndANonSquareImage()
        Dim file = MakeFile(100)
        Encrypt(file, "plain")
        Decrypt(file, "wrong")
        Assert.Equal("Invalid Decrypt Password. Please try again.", Messages.Last().Trim())
        Using wide As New Drawing.Bitmap(300, 256)
            wide.Save(file & ".bmp", Drawing.Imaging.ImageFormat.Bmp)
        End Using
        Decrypt(file, "plain")
        Assert.Contains("not a valid encrypted bitmap", Messages.Last())
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub About_NamesTheProgramAndItsVersion()
        Click("Button5")
        Assert.Contains("Data Scrambler is FREEWARE", Messages.Single())
        Assert.Contains("Version: 1.0.2", Messages.Single())
    End Sub

    <Fact>
    Public Sub Enter_InAPasswordBox_RunsItsButton()
        Dim file = MakeFile(100)
        Find("TextBox1").Text = file
        TypeWithEnter("TextBox2", "plain")
        WaitFor(Function() Messages.Count = 1)
        Assert.True(IO.File.Exists(file & ".bmp"))
        IO.File.Delete(file)
        Find("TextBox3").Text = file & ".bmp"
        Typed.Enqueue("")
        TypeWithEnter("TextBox4", "plain")
        WaitFor(Function() IO.File.Exists(file))
        Assert.True(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub RoundTrip_CasesThatCrashedEncrypt()
        AssertRoundTrips(2000, "pw27") 'a key point at 255 on a 255 wide image
        AssertRoundTrips(2191, "p91003") 'a key point distance over 255
        AssertRoundTrips(97, "key1") 'a start position equal to the file size
        AssertRoundTrips(300000, "plain")
        AssertRoundTrips(196599, "plain") 'no pixel left in the 256 x 256 image for the point that ends the data
    End Sub

    <Fact>
    Public Sub RoundTrip_CasesWhoseDataEndWasMissed()
        AssertRoundTrips(1000, "secret") 'data ends in row 1
        AssertRoundTrips(5000, "key124") 'a key point in the last column below the data
        AssertRoundTrips(2362, "key11") 'a key point in the data's last row after its end
        AssertRoundTrips(16895, "key1") 'data ends at the end of a row
    End Sub

End Class
