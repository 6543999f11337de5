' Every test opens port 3223, so all stand in this one class, which xunit runs one test at a time.
Public Class MessengerTests

    ''' <summary>
    ''' The tests assume the form writes its log to this file in the test user's Documents folder;
    ''' StartListensAndLogs points HOME elsewhere so its separate program run writes a fresh log
    ''' instead.
    ''' </summary>
    Private ReadOnly logPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "MessageLog.txt")

    Private Function LogText() As String
        ' A missing log reads as empty, so a starting length of 0 still lets the tests' Substring
        ' calls work.
        Return If(File.Exists(logPath), File.ReadAllText(logPath), "")
    End Function

    ' Pumps the window messages, so Timer1 ticks, until the condition holds or 20 seconds pass.
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Now.AddSeconds(20)
        While Not condition() AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        ' The result is decided by one more check, so a condition that became true during the last
        ' sleep still counts as met.
        Return condition()
    End Function

    Private Shared Function Accepts() As Boolean
        Try
            ' The connection is closed at once; only a refused connection (SocketException) counts
            ' as nothing listening, and any other exception propagates.
            Using peer As New TcpClient("127.0.0.1", 3223)
            End Using
            Return True
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Private Shared Function ListenerOf(ByVal form As Global.MessengerClient.Form1) As TcpListener
        ' The private field listener is read by reflection, and the returned Object is converted
        ' implicitly to TcpListener.
        Return GetType(Global.MessengerClient.Form1).GetField("listener", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form)
    End Function

    ' The default instance, shown as the program shows it, connected to 127.0.0.1.
    Private Shared Function OpenConnected() As Global.MessengerClient.Form1
        ' A VB default instance is recreated once the previous one is closed and disposed, so each
        ' test starts with a new form.
        Dim form As Global.MessengerClient.Form1 = Global.MessengerClient.My.MyProject.Forms.Form1
        form.Show()
        ' Button1 connects to this same listener, so the test waits until it is bound before
        ' clicking.
        Assert.True(WaitFor(Function() ListenerOf(form).Server.IsBound))
        form.TextBox1.Text = "127.0.0.1"
        form.Button1.PerformClick()
        Return form
    End Function

    ' A form sending to 127.0.0.1 reaches its own listener: takes what went out there before Timer1 does.
    Private Shared Function Sent(ByVal form As Global.MessengerClient.Form1) As String
        Dim buffer(255) As Byte
        ' AcceptTcpClient blocks until a connection is pending; callers click Send first, so it
        ' returns at once.
        Dim stream As NetworkStream = ListenerOf(form).AcceptTcpClient.GetStream
        ' A single Read of at most 256 bytes is decoded, and the returned count bounds it:
        ' "hi~PeerA" gives 8 bytes.
        Return Text.Encoding.UTF8.GetString(buffer, 0, stream.Read(buffer, 0, buffer.Length))
    End Function

    <Fact>
    Public Sub StartListensAndLogs()
        ' A random temp folder used as HOME gives the program a log file of its own, separate from
        ' the one the other tests read.
        Dim home As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        Directory.CreateDirectory(home)
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MessengerClient.exe") & """")
        ' EnvironmentVariables only apply when UseShellExecute is False.
        start.UseShellExecute = False
        start.EnvironmentVariables("HOME") = home
        Using program As Process = Process.Start(start)
            Try
                Assert.True(WaitFor(AddressOf Accepts))
                Assert.Contains("[INFO] Started SimpleMessenger", File.ReadAllText(Path.Combine(home, "MessageLog.txt")))
            Finally
                ' Killing the program in Finally frees port 3223 for the next test even if an
                ' assertion fails.
                program.Kill()
                program.WaitForExit()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ConnectShowsAndLogsTheAddress()
        ' Only text appended after this length is checked, so earlier runs' log lines cannot
        ' satisfy the assertions.
        Dim logged As Integer = LogText.Length
        Dim form As Global.MessengerClient.Form1 = OpenConnected()
        Try
            Assert.False(form.Button1.Enabled)
            Assert.True(form.Button2.Enabled)
            ' A 24-hour clock, and a line of its own.
            Assert.Matches("^\[" & Format(Now, "MM/dd/yyyy HH") & ":\d\d:\d\d\] Connected to 127\.0\.0\.1:3223" & vbCrLf & "$", form.TextBox3.Text)
            Assert.Contains("[INFO] Connected to 127.0.0.1:3223", LogText.Substring(logged))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SendWritesTextAndName()
        Dim logged As Integer = LogText.Length
        Dim form As Global.MessengerClient.Form1 = OpenConnected()
        Try
            form.TextBox2.Text = "Hello there"
            form.Button2.PerformClick()
            ' The wire format is text~name, and the name is Blah until the settings form changes
            ' it.
            Assert.Equal("Hello there~Blah", Sent(form))
            Assert.EndsWith("] Me: Hello there" & vbCrLf, form.TextBox3.Text)
            Assert.Contains("] Blah: Hello there", LogText.Substring(logged))
            Assert.Equal("", form.TextBox2.Text)
            Dim shown As String = form.TextBox3.Text
            form.TextBox2.Text = "/offline"
            form.Button2.PerformClick()
            ' The command "/offline" goes out as the marker {OFFLINE} and adds nothing to the
            ' conversation box.
            Assert.Equal("{OFFLINE}~Blah", Sent(form))
            Assert.Equal(shown, form.TextBox3.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ReceiveShowsPeerMessagesOnly()
        Dim logged As Integer = LogText.Length
        Dim form As Global.MessengerClient.Form1 = OpenConnected()
        Try
            ' A message that comes in two pieces is read whole, and a peer that sends nothing does not hold up the window.
            Dim pieces As New TcpClient("127.0.0.1", 3223)
            ' The byte counts match the ASCII strings: "in two " is 7 bytes and "pieces~PeerB" is
            ' 12.
            pieces.GetStream.Write(Text.Encoding.UTF8.GetBytes("in two "), 0, 7)
            Threading.Tasks.Task.Delay(500).ContinueWith(Sub(t)
                                                             pieces.GetStream.Write(Text.Encoding.UTF8.GetBytes("pieces~PeerB"), 0, 12)
                                                             pieces.Close()
                                                         End Sub)
            ' The silent peer stays open for 15 seconds, but the test must finish within 8, so the
            ' form cannot wait on it.
            Dim silent As New TcpClient("127.0.0.1", 3223)
            Threading.Tasks.Task.Delay(15000).ContinueWith(Sub(t) silent.Close())
            Dim started As Date = Now
            ' Expected results: "a~b test~PeerB" splits at the last tilde into "PeerB: a~b test",
            ' while "mine~Blah" carries the form's own name and "no separator" has no tilde, so
            ' neither appears.
            For Each message As String In {"hi~PeerB", "a~b test~PeerB", "mine~Blah", "no separator", "{OFFLINE}~PeerB"}
                Using peer As New TcpClient("127.0.0.1", 3223)
                    peer.GetStream.Write(Text.Encoding.UTF8.GetBytes(message), 0, message.Length)
                End Using
            Next
            Assert.True(WaitFor(Function() form.TextBox3.Text.Contains("OFFLINE")))
            Assert.True(Now < started.AddSeconds(8))
            ' The regex strips each "[time] " prefix. The two-piece message comes first, matching
            ' the order in which connections were opened, and the trailing empty string requires a
            ' final line break.
            Assert.Equal(String.Join(vbCrLf, "Connected to 127.0.0.1:3223", "PeerB: in two pieces", "PeerB: hi", "PeerB: a~b test", "PeerB IS NOW OFFLINE.", ""),
                         Text.RegularExpressions.Regex.Replace(form.TextBox3.Text, "\[[^\]]*\] ", ""))
            Dim log As String = LogText.Substring(logged)
            Assert.Contains("] PeerB: hi" & vbCrLf, log)
            Assert.Contains("] PeerB: a~b test" & vbCrLf, log)
            Assert.Contains("] PeerB IS NOW OFFLINE." & vbCrLf, log)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SettingsNameGoesOutWithTheNextMessage()
        Dim form As Global.MessengerClient.Form1 = OpenConnected()
        Try
            ' Button3 shows the settings form; clicking its Button1 applies the new name, which
            ' the next sent message carries.
            form.Button3.PerformClick()
            Dim settings As Global.MessengerClient.Form2 = Global.MessengerClient.My.MyProject.Forms.Form2
            Assert.True(settings.Visible)
            settings.TextBox1.Text = "PeerA"
            settings.Button1.PerformClick()
            form.TextBox2.Text = "hi"
            form.Button2.PerformClick()
            Assert.Equal("hi~PeerA", Sent(form))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CloseLogsAndFreesThePort()
        Dim logged As Integer = LogText.Length
        OpenConnected().Close()
        Assert.Contains("[INFO] Terminated connection 127.0.0.1:3223", LogText.Substring(logged))
        ' A refused connection after Close shows the listener has stopped and released the port.
        Assert.False(Accepts())
    End Sub
End Class
