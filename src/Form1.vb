' A peer-to-peer text messenger over TCP, where each peer both sends and receives on the same
' port. On load, the listener is started on a background thread. Button1 then turns on Timer1,
' whose ticks accept one waiting connection at a time, read the whole message, and show it unless
' it carries this peer's own name. Button2 sends the typed text, or an offline notice, to the host
' in TextBox1. Every shown event is also appended to MessageLog.txt in the Documents folder, and
' SetMyName (called from Form2) changes the name that is sent and filtered.
Imports System.Net.Sockets
Imports System.IO


Public Class Form1

    Dim port As Integer = 3223
    ''' <summary>
    ''' Listens on any local address, and Button2 connects to the same port on the remote host, so
    ''' both peers must use this value.
    ''' </summary>
    Dim listener As New System.Net.Sockets.TcpListener(port)
    Dim client As System.Net.Sockets.TcpClient
    Dim message As String = ""
    Dim myName As String = "Blah"
    ''' <summary>
    ''' A sender name must not contain this character, because the receiver treats everything after
    ''' the last one as the name.
    ''' </summary>
    Dim separator As String = "~"


    Public Sub SetMyName(ByVal newName As String)
        myName = newName
    End Sub

    ''' <summary>
    ''' For example, Level(2) gives "[WARNING]" and Level(7) gives "UNKNOWN LEVEL MARKER (7)".
    ''' </summary>
    Public Function Level(ByVal lev As Integer) As String
        Select Case lev
            Case 1
                Return "[INFO]"
            Case 2
                Return "[WARNING]"
            Case 3
                Return "[ERROR]"
            Case Else
                Return "UNKNOWN LEVEL MARKER (" & lev & ")"
        End Select

    End Function

    Private Function TimeStamp() As String
        Return "[" & Format(Now, "MM/dd/yyyy HH:mm:ss") & "]"
    End Function

    Private Sub LogToFile(ByVal str As String)
        ' Passing True appends, creating the file on first use; each entry gets its own line.
        My.Computer.FileSystem.WriteAllText(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "/MessageLog.txt", str & vbCrLf, True)
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LogToFile(String.Format("====={0} {1} Started SimpleMessenger=====", TimeStamp(), Level(1)))
        ' Start returns once the socket is listening, so this thread ends at once, and accepting
        ' is left to Timer1.
        Dim t As New System.Threading.Thread(AddressOf listening)
        t.Start()
    End Sub

    Private Sub listening()
        listener.Start()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Receiving begins only here; the "Connected" text is local, because no socket is opened
        ' until a send.
        Timer1.Enabled = True
        If Timer1.Enabled = True Then
            Button1.Enabled = False
            Button2.Enabled = True
            TextBox3.AppendText(String.Format("{0} {1} {2}:{3}{4}", TimeStamp(), "Connected to", TextBox1.Text, port, vbCrLf))
            LogToFile(String.Format("{0} {1} {2} {3}:{4}", TimeStamp(), Level(1), "Connected to", TextBox1.Text, port))
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            ' Each send opens a new connection and closes it after writing, matching the receiver's
            ' one-message-per-accept reading.
            client = New System.Net.Sockets.TcpClient(TextBox1.Text, port)
            Dim writer As StreamWriter
            writer = New StreamWriter(client.GetStream) 'doesn't have to be named writer
            ' "/offline" sends a marker that peers show as a status line; it is not echoed or
            ' logged here.
            If TextBox2.Text = "/offline" Then 'This preps a command
                writer.Write("{OFFLINE}" & separator & myName)
            Else
                writer.Write(TextBox2.Text & separator & myName)
                TextBox3.AppendText(String.Format("{0} Me: {1}{2}", TimeStamp(), TextBox2.Text, vbCrLf))
                LogToFile(String.Format("{0} {1}: {2}", TimeStamp(), myName, TextBox2.Text))
            End If
            writer.Flush()
            ' Closing the stream ends the receiver's ReadToEnd.
            writer.Close()
            client.Close()
            TextBox2.Clear()
        Catch ex As SocketException
            ' Only socket errors, such as a refused connection, are caught.
            MsgBox(ex.Message)
            LogToFile(String.Format("{0} {1} {2}", TimeStamp(), Level(3), ex.Message))
        End Try
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        listener.Stop()
        LogToFile(String.Format("{0} {1} Terminated connection {2}:{3}", TimeStamp(), Level(1), TextBox1.Text, port))
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Checking Pending keeps the tick from blocking when no peer is waiting.
        If listener.Pending Then
            message = "" 'Resets message to nothing
            client = listener.AcceptTcpClient
            client.ReceiveTimeout = 1000
            Dim reader As New StreamReader(client.GetStream)
            ' Reads until the sender closes, so one connection carries one message; a sender that
            ' stays silent for a second is dropped.
            Try
                message = reader.ReadToEnd
            Catch ex As IOException
                ' After a failed read, message stays empty, Split gives one element, and the check
                ' below shows nothing.
                LogToFile(String.Format("{0} {1} {2}", TimeStamp(), Level(3), ex.Message))
            End Try
            reader.Close()
            client.Close()
            ' Wire format is text, separator, name; the name follows the last separator.
            Dim msgArr() As String = message.Split(separator) 'Here we separate @@name@ from @@message@
            ' For example, "a~b~Ann" splits into three parts and is rebuilt as {"a~b", "Ann"}.
            If msgArr.Length > 2 Then msgArr = New String() {message.Substring(0, message.LastIndexOf(separator)), msgArr(msgArr.Length - 1)}
            ' Text with no separator, or signed with this peer's own name, is dropped.
            If msgArr.Length > 1 AndAlso msgArr(1) <> myName Then 'since I am sending to everyone, I want to stop when it comes around to me
                If msgArr(0) = "{OFFLINE}" Then 'prep offline command
                    TextBox3.AppendText(String.Format("{0} {1} IS NOW OFFLINE.{2}", TimeStamp(), msgArr(1), vbCrLf))
                    LogToFile(String.Format("{0} {1} IS NOW OFFLINE.", TimeStamp(), msgArr(1)))
                Else
                    TextBox3.AppendText(String.Format("{0} {1}: {2}{3}", TimeStamp(), msgArr(1), msgArr(0), vbCrLf))
                    LogToFile(String.Format("{0} {1}: {2}", TimeStamp(), msgArr(1), msgArr(0)))
                End If
            End If
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Form2.Show()
    End Sub
End Class
