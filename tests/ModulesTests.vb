Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports GUI_RADIX

' The analyzer and the meter are devices: each test listens in their place on 127.0.0.1.
Public Class ModulesTests

    ''' <summary>
    ''' Commands the analyzer must receive, in this order, right after a successful connect; the
    ''' other analyzer tests expect their own lines after these.
    ''' </summary>
    Private Shared ReadOnly WideBand As String() = {"INST SAN", "CALC1:MARK:AOFF", "SENS:FREQ:STAR 40E6",
        "SENS:FREQ:STOP 900E6", "CALC1:MARK1:X 170E6", "CALC1:MARK2:X 240E6", "CALC1:MARK3:X 465E6",
        "CALC1:MARK4:X 865E6", "INP:ATT 10", "DISP:WIND:TRAC:Y:RLEV 80", "DET RMS", "SYST:DISP:UPD ON"}

    Private Shared Function FreePort() As Integer
        ' Binding port 0 lets the system pick a port that is free at that moment; stopping the
        ' probe releases it, so nothing listens there afterwards.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    ' Runs body while a timer closes every message box it opens; returns the boxes' texts.
    Private Shared Function Boxes(ByVal body As Action) As List(Of String)
        Dim seen As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread only while messages are pumped, which a
        ' modal message box does with its own loop, so every 100 ms the open boxes are seen.
        Dim closer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler closer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    ' Reads the non-public msgbox_text field when the form type has one, otherwise
                    ' the form's caption.
                    Dim text = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                    seen.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                    ' Closing the box unblocks the call inside body so it can return.
                    f.Close()
                Next
            End Sub
        closer.Start()
        Try
            body()
        Finally
            ' Disposing in Finally stops the ticks even when body throws.
            closer.Dispose()
        End Try
        Return seen
    End Function

    ' Connects to a listener, runs calls, disconnects, runs calls again, and returns the lines the
    ' listener read up to the end of the stream. No box may appear.
    Private Shared Function Analyzer(ByVal calls As Action) As String()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Try
            Dim lines As String() = Nothing
            Assert.Empty(Boxes(
                Sub()
                    ' Connect can complete against the listen backlog before AcceptTcpClient runs,
                    ' so accepting afterwards is enough.
                    ModuleCollaudo.ConnettiETL("TCPIP0::127.0.0.1::" & CType(listener.LocalEndpoint, IPEndPoint).Port & "::SOCKET")
                    Using client = listener.AcceptTcpClient(), reader As New StreamReader(client.GetStream(), Encoding.ASCII)
                        ' Bounds ReadToEnd to five seconds if the session is never closed, so a
                        ' stuck test fails with an IOException instead of hanging.
                        client.ReceiveTimeout = 5000
                        Assert.True(ModuleCollaudo.connessoETL)
                        calls()
                        ModuleCollaudo.DisconnettiETL()
                        Assert.False(ModuleCollaudo.connessoETL)
                        ' The same calls after disconnecting must add nothing; ReadToEnd ends when
                        ' the closed session ends the stream.
                        calls()
                        ' Splitting only on LF and dropping empty entries means each command is
                        ' expected to end in a single LF.
                        lines = reader.ReadToEnd().Split(New Char() {ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
                    End Using
                End Sub))
            Return lines
        Finally
            listener.Stop()
        End Try
    End Function

    <Fact>
    Public Sub ConnectSendsWideBandOrShowsOpenFailed()
        Dim dead = "TCPIP0::127.0.0.1::" & FreePort() & "::SOCKET"
        ' A refused port must give exactly one box and leave the session flag false.
        Assert.Equal({"Open failed on INSTRUMENT SELECTED"}, Boxes(Sub() ModuleCollaudo.ConnettiETL(dead)))
        Assert.False(ModuleCollaudo.connessoETL)
        ' With no calls, only the wide-band setup is read.
        Assert.Equal(WideBand, Analyzer(Sub()
                                        End Sub))
    End Sub

    <Fact>
    Public Sub ViewsSendOnlyWhileConnected()
        ' frequenza is shared module state read by the spectrum commands, so it is set before
        ' connecting.
        ModuleCollaudo.frequenza = "474E6"
        Dim sent = Analyzer(
            Sub()
                ModuleCollaudo.ETL_SPECTRUM("0")
                ModuleCollaudo.ETL_SPALLA()
                ModuleCollaudo.ETL_CONSTELLATION()
                ModuleCollaudo.ETL_MER()
                ModuleCollaudo.ETL_OVERVIEW(7)
                ModuleCollaudo.ETL_OVERVIEW(8)
                ModuleCollaudo.ETL_ADJATTEN()
            End Sub)
        ' Traced order: ETL_SPECTRUM gives the six lines through RLEV 80 with CENT 474E6, the next
        ' three calls give DSPectrum, CONS and MERF, each overview gives OVER followed by B7MHZ or
        ' B8MHZ from its argument, and ETL_ADJATTEN gives the last line.
        Assert.Equal(WideBand.Concat({"INST SAN", "CALC1:MARK:AOFF", "SENS:FREQ:CENT 474E6", "SENS:FREQ:SPAN 100E6",
            "INP:ATT 10", "DISP:WIND:TRAC:Y:RLEV 80", "CONF:DTV:MEAS DSPectrum", "CONF:DTV:MEAS CONS",
            "CONF:DTV:MEAS MERF", "CONF:DTV:MEAS OVER", "SENS:DTV:BAND:CHAN B7MHZ", "CONF:DTV:MEAS OVER",
            "SENS:DTV:BAND:CHAN B8MHZ", "SENS:POW:ACH:PRES:RLEV:ADJ"}), sent)
    End Sub

    <Fact>
    Public Sub ChannelChangeRetunesSpectrumOrSetsBandAndRF()
        ModuleCollaudo.frequenza = "626E6"
        Dim sent = Analyzer(
            Sub()
                ModuleCollaudo.Cambia_CH_ETL("0", 8, True)
                ModuleCollaudo.Cambia_CH_ETL("0", 7, False)
            End Sub)
        ' With True only the spectrum retune without INST SAN is expected; with False, the B7MHZ
        ' band and FREQ:RF 626E6 follow.
        Assert.Equal(WideBand.Concat({"CALC1:MARK:AOFF", "SENS:FREQ:CENT 626E6", "SENS:FREQ:SPAN 100E6", "INP:ATT 10",
            "DISP:WIND:TRAC:Y:RLEV 80", "SENS:DTV:BAND:CHAN B7MHZ", "FREQ:RF 626E6"}), sent)
    End Sub

    ' Serves measures to every GET and an empty page to every POST, or never answers when measures
    ' is Nothing. Each request is kept as "METHOD path type body".
    Private Class Meter
        Implements IDisposable
        Public ReadOnly Address As String = "127.0.0.1:" & FreePort()
        Public ReadOnly Requests As New List(Of String)
        Private ReadOnly listener As New HttpListener()

        Public Sub New(ByVal measures As String)
            ' HttpListener prefixes must end in a slash.
            listener.Prefixes.Add("http://" & Address & "/")
            listener.Start()
            Dim serve As New Thread(
                Sub()
                    Try
                        Do
                            ' GetContext blocks; Dispose closing the listener makes it throw, and
                            ' the empty Catch ends the thread.
                            Dim ctx = listener.GetContext()
                            Dim body = New StreamReader(ctx.Request.InputStream).ReadToEnd()
                            ' Requests are added under a lock.
                            SyncLock Requests
                                Requests.Add(ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " " & ctx.Request.ContentType & " " & body)
                            End SyncLock
                            ' With measures Nothing the response is never closed, so the client
                            ' waits until its own timeout.
                            If measures IsNot Nothing Then
                                Dim reply = Encoding.ASCII.GetBytes(If(ctx.Request.HttpMethod = "GET", measures, ""))
                                ctx.Response.OutputStream.Write(reply, 0, reply.Length)
                                ctx.Response.Close()
                            End If
                        Loop
                    Catch ex As Exception
                    End Try
                End Sub)
            ' A background thread does not keep the test process alive.
            serve.IsBackground = True
            serve.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Close()
        End Sub
    End Class

    <Fact>
    Public Sub WritePostsTuningSettingsOrShowsTimeout()
        Using meter As New Meter("{}")
            Assert.Empty(Boxes(Sub()
                                   ModuleJSON.WriteJSON(meter.Address, 1175, "VL", 27500)
                                   ModuleJSON.WriteJSON(meter.Address, 1175, "OH", 27500)
                               End Sub))
            Assert.Equal(2, meter.Requests.Count)
            For Each r In meter.Requests
                Assert.StartsWith("POST /json/targetPost.htm application/json {", r)
                ' 1175 is expected as 11750000, i.e. times 10000; the symbol rate passes through
                ' unchanged.
                Assert.Contains("""frequency"":11750000,", r)
                Assert.Contains("""symbol_rate"":27500,", r)
            Next
            ' Traced: "VL" expects oscillator 9750 and polarization 1, "OH" expects 10600 and
            ' polarization 0.
            Assert.Contains("""oscillator_fr"":9750,""polarization"":1,", meter.Requests(0))
            Assert.Contains("""oscillator_fr"":10600,""polarization"":0,", meter.Requests(1))
        End Using
        Using silent As New Meter(Nothing)
            ' An unanswered POST must produce exactly this box.
            Assert.Equal({"TIMEOUT IN SCRITTURA"}, Boxes(Sub() ModuleJSON.WriteJSON(silent.Address, 1175, "VL", 27500)))
        End Using
    End Sub

    <Fact>
    Public Sub ReadReturnsReadingsAfterWritesOrTimeout()
        Dim culture = Thread.CurrentThread.CurrentCulture
        ' Invariant culture fixes the decimal point, so 52.3 does not format as 52,3.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            Using meter As New Meter("{""code"":1,""mode"":""DVB-S"",""status"":1,""alarm"":0,""power_measure_result"":1," &
                    """power_meas"":523,""nmarg_measure_result"":1,""nmarg_meas"":87,""qly_measure_result"":1," &
                    """qly_meas"":95,""bber_measure_result"":1,""bber_meas"":0}")
                ' Traced: power_meas 523, qly_meas 95 and nmarg_meas 87 are each divided by 10 and
                ' joined with # in the order power, quality, noise margin.
                Assert.Equal("52.3#9.5#8.7", ModuleJSON.ReadJSON_Misure(meter.Address))
                Dim result As String = Nothing
                Assert.Empty(Boxes(Sub()
                                       ModuleJSON.WriteJSON(meter.Address, 1175, "VL", 27500)
                                       ModuleJSON.WriteJSON(meter.Address, 1175, "VL", 27500)
                                       result = ModuleJSON.ReadJSON_Misure(meter.Address)
                                   End Sub))
                Assert.Equal("52.3#9.5#8.7", result)
                ' The first request is the GET on the measures page.
                Assert.StartsWith("GET /json/measure.json ", meter.Requests(0))
            End Using
            Dim dead As String = Nothing
            ' An unreachable meter is expected to show two numbered boxes and return "TIMEOUT".
            Assert.Equal({"TIMEOUT #1", "TIMEOUT #2"}, Boxes(Sub() dead = ModuleJSON.ReadJSON_Misure("127.0.0.1:" & FreePort())))
            Assert.Equal("TIMEOUT", dead)
        Finally
            ' Restored in Finally so a failed assertion does not leave the culture changed for
            ' later tests.
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
End Class
