' Exchanges JSON with a measuring device over HTTP. WriteJSON fills a SettingsTarget with fixed
' tuning values plus the frequency, polarisation and symbol rate it is given, serialises it and
' posts it to the device's targetPost.htm page. ReadJSON_Misure fetches measure.json with up to
' three attempts and returns three numbers, picked by their position in the text, as one
' '#'-separated string. The other classes describe the shapes of these JSON messages, and
' MisureJson carries Newtonsoft attributes that tie each property to its key.
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.IO
Imports Newtonsoft.Json
Imports System.Xml.Serialization

Module ModuleJSON
    ''' <summary>
    ''' JavaScriptSerializer in WriteJSON turns each public property into a JSON key with exactly
    ''' its name. Renaming a property or changing its casing therefore changes what the device
    ''' receives.
    ''' </summary>
    Public Class SettingsTarget

        Private _plan_type As Integer
        Public Property plan_type() As Integer
            Get
                Return _plan_type
            End Get
            Set(ByVal value As Integer)
                _plan_type = value
            End Set
        End Property

        Private _plan_number As String
        Public Property plan_number() As String
            Get
                Return _plan_number
            End Get
            Set(ByVal value As String)
                _plan_number = value
            End Set
        End Property

        Private _program_index As Integer
        Public Property program_index() As Integer
            Get
                Return _program_index
            End Get
            Set(ByVal value As Integer)
                _program_index = value
            End Set
        End Property

        Private _code As Integer
        Public Property code() As Integer
            Get
                Return _code
            End Get
            Set(ByVal value As Integer)
                _code = value
            End Set
        End Property

        Private _mode As String
        Public Property mode() As String
            Get
                Return _mode
            End Get
            Set(ByVal value As String)
                _mode = value
            End Set
        End Property

        Private _frequency As Integer
        Public Property frequency() As Integer
            Get
                Return _frequency
            End Get
            Set(ByVal value As Integer)
                _frequency = value
            End Set
        End Property

        Private _telealim As Integer
        Public Property telealim() As Integer
            Get
                Return _telealim
            End Get
            Set(ByVal value As Integer)
                _telealim = value
            End Set
        End Property

        Private _analog_tv As String
        Public Property analog_tv() As String
            Get
                Return _analog_tv
            End Get
            Set(ByVal value As String)
                _analog_tv = value
            End Set
        End Property

        Private _audio_fr As Integer
        Public Property audio_fr() As Integer
            Get
                Return _audio_fr
            End Get
            Set(ByVal value As Integer)
                _audio_fr = value
            End Set
        End Property

        Private _bandwidth As Integer
        Public Property bandwidth() As Integer
            Get
                Return _bandwidth
            End Get
            Set(ByVal value As Integer)
                _bandwidth = value
            End Set
        End Property

        Private _oscillator_fr As Integer
        Public Property oscillator_fr() As Integer
            Get
                Return _oscillator_fr
            End Get
            Set(ByVal value As Integer)
                _oscillator_fr = value
            End Set
        End Property

        Private _polarization As Integer
        Public Property polarization() As Integer
            Get
                Return _polarization
            End Get
            Set(ByVal value As Integer)
                _polarization = value
            End Set
        End Property

        Private _symbol_rate As Integer
        Public Property symbol_rate() As Integer
            Get
                Return _symbol_rate
            End Get
            Set(ByVal value As Integer)
                _symbol_rate = value
            End Set
        End Property

        Private _diseqc As Integer
        Public Property diseqc() As Integer
            Get
                Return _diseqc
            End Get
            Set(ByVal value As Integer)
                _diseqc = value
            End Set
        End Property

        Private _qam_mode As Integer
        Public Property qam_mode() As Integer
            Get
                Return _qam_mode
            End Get
            Set(ByVal value As Integer)
                _qam_mode = value
            End Set
        End Property

        Private _vsb_mode As Integer
        Public Property vsb_mode() As Integer
            Get
                Return _vsb_mode
            End Get
            Set(ByVal value As Integer)
                _vsb_mode = value
            End Set
        End Property

        Private _mask As Integer
        Public Property mask() As Integer
            Get
                Return _mask
            End Get
            Set(ByVal value As Integer)
                _mask = value
            End Set
        End Property

        Private _span As Integer
        Public Property span() As Integer
            Get
                Return _span
            End Get
            Set(ByVal value As Integer)
                _span = value
            End Set
        End Property

        Private _ref_level As Integer
        Public Property ref_level() As Integer
            Get
                Return _ref_level
            End Get
            Set(ByVal value As Integer)
                _ref_level = value
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Errors go to two handlers. A failure while the settings are filled in reaches the outer
    ''' handler, which shows the full exception. Any failure of the HTTP exchange shows the timeout
    ''' message. In both cases nothing is returned, so the caller cannot tell success from failure.
    ''' </summary>
    Public Sub WriteJSON(ByVal ipaddress As String, ByVal freq As UInt32, ByVal pol As String, ByVal SR As UInt32)
        Dim sett As New SettingsTarget()

        Try
            'TEST SERIALIZZAZIONE SU JSON MEDIANTE LIBRERIA JSON
            sett.plan_type = 2
            sett.plan_number = "75"
            sett.program_index = 0
            sett.code = 3
            sett.mode = "DVB-S"
            ' frequency is freq times 10000, so freq 1210 gives 12100000. Above 214748 the product
            ' no longer fits the Integer property, and the conversion fails into the outer
            ' handler.
            sett.frequency = freq * 10000
            sett.telealim = 0
            sett.analog_tv = "PAL"
            sett.audio_fr = 5500
            ' The letter pair chooses oscillator and polarisation: L gives 9750 and H gives 10600,
            ' while V sets polarization 1 and O sets 0, so VH gives 10600 and 1. NO_OSC and any
            ' string not listed both leave the two fields at 0, because an unmatched Select Case
            ' sets nothing and the fields start at 0.
            Select Case (pol)
                Case "VL"
                    sett.oscillator_fr = 9750
                    sett.polarization = 1
                Case "OL"
                    sett.oscillator_fr = 9750
                    sett.polarization = 0
                Case "VH"
                    sett.oscillator_fr = 10600
                    sett.polarization = 1
                Case "OH"
                    sett.oscillator_fr = 10600
                    sett.polarization = 0
                Case "NO_OSC"
                    sett.oscillator_fr = 0
                    sett.polarization = 0
            End Select
            ' SR is a UInt32 stored into an Integer, so a value above Integer.MaxValue fails into
            ' the outer handler.
            sett.symbol_rate = SR
            sett.diseqc = 0
            sett.qam_mode = 4
            sett.vsb_mode = 0
            sett.mask = 1
            sett.span = 7
            sett.ref_level = 30000
            ' The JSON is built before the request is created, so a serialisation failure never
            ' opens a connection.
            Dim json = New JavaScriptSerializer().Serialize(sett)

            ' Create a web request to the URL given
            Try

                Dim req As HttpWebRequest = HttpWebRequest.Create("http://" & ipaddress & "/json/targetPost.htm")

                ' Both limits are 2000 ms. Timeout covers waiting for the request stream and the
                ' response, and ReadWriteTimeout covers writing the body.
                req.ReadWriteTimeout = 2000
                req.Timeout = 2000
                req.Method = "POST"
                req.ContentType = "application/json"
                ' ContentLength counts characters, which equals the byte count only because the
                ' writer below encodes ASCII at one byte per character. With another encoding the
                ' declared length could differ from the bytes sent and the post would fail.
                req.ContentLength = json.Length
                ' With no proxy, the request goes straight to the device even when a system proxy
                ' is configured.
                req.Proxy = Nothing

                ' Post
                Dim sw As StreamWriter = New StreamWriter(req.GetRequestStream(), System.Text.Encoding.ASCII)
                sw.Write(json)
                ' Sends the body, then takes the meter's reply and closes it; a failed Close or a
                ' reply that does not come throws to the report below.
                sw.Close()
                req.GetResponse().Close()
                req = Nothing
            Catch ex As Exception
                MsgBox("TIMEOUT IN SCRITTURA")
                Exit Sub
            End Try

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' A plain data class with no logic. As with SettingsTarget, its property names would become
    ''' the JSON keys when it is serialised.
    ''' </summary>
    Public Class Settings

        Private _code As Integer
        Public Property code() As Integer
            Get
                Return _code
            End Get
            Set(ByVal value As Integer)
                _code = value
            End Set
        End Property

        Private _mode As String
        Public Property mode() As String
            Get
                Return _mode
            End Get
            Set(ByVal value As String)
                _mode = value
            End Set
        End Property

        Private _status As Integer
        Public Property status() As Integer
            Get
                Return _status
            End Get
            Set(ByVal value As Integer)
                _status = value
            End Set
        End Property

        Private _mask As Integer
        Public Property mask() As Integer
            Get
                Return _mask
            End Get
            Set(ByVal value As Integer)
                _mask = value
            End Set
        End Property

        Private _url As String
        Public Property url() As String
            Get
                Return _url
            End Get
            Set(ByVal value As String)
                _url = value
            End Set
        End Property

        Private _program_index As Integer
        Public Property program_index() As Integer
            Get
                Return _program_index
            End Get
            Set(ByVal value As Integer)
                _program_index = value
            End Set
        End Property

        Private _frequency As Integer
        Public Property frequency() As Integer
            Get
                Return _frequency
            End Get
            Set(ByVal value As Integer)
                _frequency = value
            End Set
        End Property

        Private _oscillator_fr As Integer
        Public Property oscillator_fr() As Integer
            Get
                Return _oscillator_fr
            End Get
            Set(ByVal value As Integer)
                _oscillator_fr = value
            End Set
        End Property

        Private _polarization As Integer
        Public Property polarization() As Integer
            Get
                Return _polarization
            End Get
            Set(ByVal value As Integer)
                _polarization = value
            End Set
        End Property

        Private _symbol_rate As Integer
        Public Property symbol_rate() As Integer
            Get
                Return _symbol_rate
            End Get
            Set(ByVal value As Integer)
                _symbol_rate = value
            End Set
        End Property

        Private _diseqc As Integer
        Public Property diseqc() As Integer
            Get
                Return _diseqc
            End Get
            Set(ByVal value As Integer)
                _diseqc = value
            End Set
        End Property

    End Class


    ''' <summary>
    ''' Wraps an array of measurement records under the field name posts, which a JSON deserialiser
    ''' would match to a key of that name.
    ''' </summary>
    Public Class PostWrapper
        Public posts() As MisureJson
    End Class


    ''' <summary>
    ''' Returns three values, each divided by ten and rounded to one decimal, joined with '#' in the
    ''' order of comma-separated pieces 5, 9 and 7. It returns TIMEOUT after three failed attempts.
    ''' On any later error it shows the exception and returns whatever part of the result was
    ''' already built, possibly an empty string.
    ''' </summary>
    Public Function ReadJSON_Misure(ByVal ipaddr As String) As String
        Dim request As HttpWebRequest = Nothing
        Dim response As HttpWebResponse = Nothing
        Dim strResult As String = ""
        Dim str As String
        Dim attempts As Byte
        Dim reader As StreamReader

        Dim requestUrl As String = Nothing

        requestUrl = "http://" + ipaddr + "/json/measure.json"


        Try
            attempts = 0
            ' Each pass builds a fresh request, since an HttpWebRequest can be sent only once. The
            ' loop ends through Exit Do on success or through Return on the third failure, so it
            ' runs at most three times.
            Do
                Try
                    request = DirectCast(WebRequest.Create(requestUrl), HttpWebRequest)
                    request.Timeout = 5000
                    request.ReadWriteTimeout = 5000
                    ' KeepAlive False closes the connection after each reply, so every poll opens
                    ' a new connection.
                    request.KeepAlive = False
                    request.Proxy = Nothing
                    response = DirectCast(request.GetResponse(), HttpWebResponse)
                    reader = New IO.StreamReader(response.GetResponseStream)
                    Exit Do
                Catch ex As Exception
                    request = Nothing
                    response = Nothing
                    attempts += 1
                    ' After the first and second failures the operator sees TIMEOUT #1 or #2 and
                    ' must dismiss it before the next attempt, which paces the retries. The third
                    ' failure returns TIMEOUT at once; the Finally block still runs and finds no
                    ' response to close.
                    If attempts < 3 Then
                        MsgBox("TIMEOUT #" & attempts)
                    Else
                        Return "TIMEOUT"
                    End If
                End Try
            Loop

            str = reader.ReadToEnd()

            ' The reply is cut on commas and fields are taken by position, not by key, so the
            ' order and count of keys in the reply must stay as the code expects. A reply with
            ' fewer than ten pieces throws on the index and ends in the handler below.
            Dim lines() As String = str.Split(New Char() {","c})
            Dim words() As String = lines(5).Split(New Char() {":"c})
            ' Only the text after the first colon of the piece is used. It is divided by 10 and
            ' rounded to one decimal, so a piece ending in :853 gives 85.3 and one ending in :-125
            ' gives -12.5. The division converts the text to a number first, so text that is not a
            ' plain number throws.
            strResult = Math.Round(Val(words(1) / 10), 1) & "#"

            words = lines(9).Split(New Char() {":"c})
            ' Concatenating a Double writes it with the current culture's decimal separator. Under
            ' a culture with a decimal comma the result reads like 85,3#, so the caller must split
            ' and parse with the same culture.
            strResult = strResult & Math.Round(Val(words(1) / 10), 1) & "#"

            words = lines(7).Split(New Char() {":"c})
            ' The third value ends the string without a trailing '#', giving three numbers
            ' separated by two '#' characters.
            strResult = strResult & Math.Round(Val(words(1) / 10), 1)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally

            ' Only a successful attempt sets response, so this closes the reply, and with it the
            ' reader's stream, only when one was obtained.
            If Not response Is Nothing Then
                request = Nothing
                response.Close()
                response = Nothing
            End If
        End Try

        Return strResult
    End Function


    ''' <summary>
    ''' Each JsonProperty gives Newtonsoft the JSON key for its property, here the same as the
    ''' property name. Renaming a property keeps the mapping, while editing the attribute string
    ''' changes it. Every value is held as text, numbers included.
    ''' </summary>
    <JsonObject>
    Public Class MisureJson
        Private _code As String
        <JsonProperty("code")>
        Public Property code() As String
            Get
                Return _code
            End Get
            Set(ByVal value As String)
                _code = value
            End Set
        End Property

        Private _mode As String
        <JsonProperty("mode")>
        Public Property mode() As String
            Get
                Return _mode
            End Get
            Set(ByVal value As String)
                _mode = value
            End Set
        End Property

        Private _status As String
        <JsonProperty("status")>
        Public Property status() As String
            Get
                Return _status
            End Get
            Set(ByVal value As String)
                _status = value
            End Set
        End Property

        Private _alarm As String
        <JsonProperty("alarm")>
        Public Property alarm() As String
            Get
                Return _alarm
            End Get
            Set(ByVal value As String)
                _alarm = value
            End Set
        End Property

        Private _power_measure_result As String
        <JsonProperty("power_measure_result")>
        Public Property power_measure_result() As String
            Get
                Return _power_measure_result
            End Get
            Set(ByVal value As String)
                _power_measure_result = value
            End Set
        End Property

        Private _power_meas As String
        <JsonProperty("power_meas")>
        Public Property power_meas() As String
            Get
                Return _power_meas
            End Get
            Set(ByVal value As String)
                _power_meas = value
            End Set
        End Property

        Private _nmarg_measure_result As String
        <JsonProperty("nmarg_measure_result")>
        Public Property nmarg_measure_result() As String
            Get
                Return _nmarg_measure_result
            End Get
            Set(ByVal value As String)
                _nmarg_measure_result = value
            End Set
        End Property

        Private _nmarg_meas As String
        <JsonProperty("nmarg_meas")>
        Public Property nmarg_meas() As String
            Get
                Return _nmarg_meas
            End Get
            Set(ByVal value As String)
                _nmarg_meas = value
            End Set
        End Property

        Private _mer_measure_result As String
        <JsonProperty("mer_measure_result")>
        Public Property mer_measure_result() As String
            Get
                Return _mer_measure_result
            End Get
            Set(ByVal value As String)
                _mer_measure_result = value
            End Set
        End Property

        Private _mer_meas As String
        <JsonProperty("mer_meas")>
        Public Property mer_meas() As String
            Get
                Return _mer_meas
            End Get
            Set(ByVal value As String)
                _mer_meas = value
            End Set
        End Property

        Private _qly_measure_result As String
        <JsonProperty("qly_measure_result")>
        Public Property qly_measure_result() As String
            Get
                Return _qly_measure_result
            End Get
            Set(ByVal value As String)
                _qly_measure_result = value
            End Set
        End Property

        Private _qly_meas As String
        <JsonProperty("qly_meas")>
        Public Property qly_meas() As String
            Get
                Return _qly_meas
            End Get
            Set(ByVal value As String)
                _qly_meas = value
            End Set
        End Property

        Private _bber_measure_result As String
        <JsonProperty("bber_measure_result")>
        Public Property bber_measure_result() As String
            Get
                Return _bber_measure_result
            End Get
            Set(ByVal value As String)
                _bber_measure_result = value
            End Set
        End Property

        Private _bber_meas As String
        <JsonProperty("bber_meas")>
        Public Property bber_meas() As String
            Get
                Return _bber_meas
            End Get
            Set(ByVal value As String)
                _bber_meas = value
            End Set
        End Property

        Private _aber_measure_result As String
        <JsonProperty("aber_measure_result")>
        Public Property aber_measure_result() As String
            Get
                Return _aber_measure_result
            End Get
            Set(ByVal value As String)
                _aber_measure_result = value
            End Set
        End Property

        Private _aber_meas As String
        <JsonProperty("aber_meas")>
        Public Property aber_meas() As String
            Get
                Return _aber_meas
            End Get
            Set(ByVal value As String)
                _aber_meas = value
            End Set
        End Property

        Private _bch_measure_result As String
        <JsonProperty("bch_measure_result")>
        Public Property bch_measure_result() As String
            Get
                Return _bch_measure_result
            End Get
            Set(ByVal value As String)
                _bch_measure_result = value
            End Set
        End Property

        Private _bch_meas As String
        <JsonProperty("bch_meas")>
        Public Property bch_meas() As String
            Get
                Return _bch_meas
            End Get
            Set(ByVal value As String)
                _bch_meas = value
            End Set
        End Property

        Private _ldpc_measure_result As String
        <JsonProperty("ldpc_measure_result")>
        Public Property ldpc_measure_result() As String
            Get
                Return _ldpc_measure_result
            End Get
            Set(ByVal value As String)
                _ldpc_measure_result = value
            End Set
        End Property

        Private _ldpc_meas As String
        <JsonProperty("ldpc_meas")>
        Public Property ldpc_meas() As String
            Get
                Return _ldpc_meas
            End Get
            Set(ByVal value As String)
                _ldpc_meas = value
            End Set
        End Property

        Private _ru_measure_result As String
        <JsonProperty("ru_measure_result")>
        Public Property ru_measure_result() As String
            Get
                Return _ru_measure_result
            End Get
            Set(ByVal value As String)
                _ru_measure_result = value
            End Set
        End Property

        Private _ru_meas As String
        <JsonProperty("ru_meas")>
        Public Property ru_meas() As String
            Get
                Return _ru_meas
            End Get
            Set(ByVal value As String)
                _ru_meas = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Holds the same record as public fields with no attributes, so each field name is its own
    ''' key. It has no mer_measure_result or mer_meas field, so those keys find no field here.
    ''' </summary>
    Public Class MisureJsonNoProp
        Public code As String
        Public mode As String
        Public status As String
        Public alarm As String
        Public power_measure_result As String
        Public power_meas As String
        Public nmarg_measure_result As String
        Public nmarg_meas As String
        Public qly_measure_result As String
        Public qly_meas As String
        Public bber_measure_result As String
        Public bber_meas As String
        Public aber_measure_result As String
        Public aber_meas As String
        Public bch_measure_result As String
        Public bch_meas As String
        Public ldpc_measure_result As String
        Public ldpc_meas As String
        Public ru_measure_result As String
        Public ru_meas As String
    End Class

End Module
