' What the tests share: Form1 opened as Main opens it, a client that speaks SMTP to it, and the
' upstream SMTP stand-in of stubs/UpstreamSmtp run as a process.
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

' ClassServer keeps its state in Shared fields: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestSupport

    ''' <summary>
    ''' Runs this thread's message loop until cond holds: ClassServer's log lines reach the form
    ''' through Invoke, so the thread that made the form has to pump while a session runs.
    ''' </summary>
    Sub pump_until(ByVal cond As Func(Of Boolean), Optional ByVal seconds As Integer = 30)
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not cond() AndAlso DateTime.Now < limit
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    Function free_port() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    Function ini(ByVal ParamArray lines() As String) As String
        Return String.Join(vbLf, lines) & vbLf
    End Function

    ''' <summary>
    ''' Writes pf4ts.ini into a new working folder and opens Form1 there, as Main does.
    ''' </summary>
    Function open_form(ByVal ini_text As String) As Form1
        ApplicationPath = Path.Combine(Path.GetTempPath(), "pf4ts-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(ApplicationPath)
        File.WriteAllText(Path.Combine(ApplicationPath, "pf4ts.ini"), ini_text)
        Dim f As New Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Sub close_form(ByVal f As Form1)
        If f.IsDisposed Then Return
        If f.clsServer.isRunning Then f.clsServer.isRunning = False
        f.force_exit = True
        f.Close()
    End Sub

    Function log_text(ByVal f As Form1) As String
        Return f.frm_log.TextBox1.Text
    End Function

    Sub wait_log(ByVal f As Form1, ByVal text As String)
        pump_until(Function() log_text(f).Contains(text))
        Assert.Contains(text, log_text(f))
    End Sub

    ''' <summary>
    ''' Waits for the sending that ends a session; True when the log says it completed.
    ''' </summary>
    Function sent(ByVal f As Form1) As Boolean
        wait_log(f, "メール送信")
        Return log_text(f).Contains("(o)メール送信を完了しました")
    End Function

    ''' <summary>
    ''' Closes pf4ts's message boxes, on whichever thread shows them; True when one was open.
    ''' </summary>
    Function close_message_box() As Boolean
        Dim found As Boolean = False
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.Text = ApplicationName Then
                found = True
                box.Invoke(New MethodInvoker(AddressOf box.Close))
            End If
        Next
        Return found
    End Function

    ''' <summary>
    ''' Speaks SMTP to the listening port from another thread while this one pumps. Gives the
    ''' replies, the greeting first; the lines after a 354 up to "." get none.
    ''' </summary>
    Function talk(ByVal port As Integer, ByVal ParamArray lines() As String) As List(Of String)
        Return talk_to("127.0.0.1", port, lines)
    End Function

    Function talk_to(ByVal host As String, ByVal port As Integer, ByVal ParamArray lines() As String) As List(Of String)
        Dim t As Task(Of List(Of String)) = Task.Run(
            Function()
                Dim replies As New List(Of String)
                Using client As New TcpClient(host, port)
                    client.ReceiveTimeout = 30000
                    Dim reader As New StreamReader(client.GetStream(), Encoding.ASCII)
                    Dim writer As New StreamWriter(client.GetStream(), Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
                    replies.Add(reader.ReadLine())
                    Dim data As Boolean = False
                    For Each line As String In lines
                        writer.WriteLine(line)
                        If data AndAlso line <> "." Then Continue For
                        Dim reply As String = reader.ReadLine()
                        replies.Add(reply)
                        data = reply IsNot Nothing AndAlso reply.StartsWith("354")
                    Next
                End Using
                Return replies
            End Function)
        pump_until(Function() t.IsCompleted)
        Return t.Result
    End Function

    ''' <summary>
    ''' The upstream SMTP stand-in on a free port, with AUTH when given a user and a password;
    ''' text is what it printed of the mails it took.
    ''' </summary>
    Class Upstream
        Implements IDisposable

        Public ReadOnly port As Integer = free_port()
        Private ReadOnly proc As Process
        Private ReadOnly output As New StringBuilder

        Sub New(ByVal ParamArray credentials() As String)
            Dim dll As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
                "..", "..", "..", "..", "stubs", "UpstreamSmtp", "bin", "Debug", "net10.0", "UpstreamSmtp.dll"))
            Dim info As New ProcessStartInfo("dotnet", """" & dll & """ " & port & " " & String.Join(" ", credentials))
            info.UseShellExecute = False
            info.RedirectStandardOutput = True
            proc = New Process With {.StartInfo = info}
            AddHandler proc.OutputDataReceived, Sub(s, e)
                                                    SyncLock output
                                                        output.Append(e.Data).Append(vbLf)
                                                    End SyncLock
                                                End Sub
            proc.Start()
            proc.BeginOutputReadLine()
            pump_until(Function() text.Contains("listening"))
        End Sub

        ''' <summary>
        ''' What it printed, once mark is among it.
        ''' </summary>
        Function received(ByVal mark As String) As String
            pump_until(Function() text.Contains(mark))
            Return text
        End Function

        ReadOnly Property text As String
            Get
                SyncLock output
                    Return output.ToString()
                End SyncLock
            End Get
        End Property

        Sub Dispose() Implements IDisposable.Dispose
            If Not proc.HasExited Then proc.Kill()
            proc.WaitForExit()
        End Sub
    End Class

End Module
