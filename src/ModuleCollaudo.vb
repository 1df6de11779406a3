' Drives a measuring instrument through a VISA session using text commands. ConnettiETL opens the
' session, attaches it to the shared FormattedIO488 object and applies the LargaBanda view, then
' raises connessoETL. The ETL_ routines and Cambia_CH_ETL send nothing unless that flag is True,
' and DisconnettiETL closes the session and lowers the flag. Each routine catches its own
' exceptions, so a caller learns of a failure only from a dialog or from the flag.
Imports Ivi.Visa.Interop
Module ModuleCollaudo
    Public rm As ResourceManager
    Public ConnessioneLAN As New FormattedIO488
    Public msg As IMessage
    Public IP_ADDRESS As String
    ''' <summary>
    ''' This flag is also True when LargaBanda failed during connection, because LargaBanda handles
    ''' its own errors. It is left unchanged when closing the session throws.
    ''' </summary>
    Public connessoETL As Boolean = False
    Public SemaforoExpand As Boolean = False
    Public StrLetta As String
    Public m_strReturn As String
    Public frequenza As String
    Public nPasso As UInt16


    ''' <summary>
    ''' Opens the VISA session at Indirizzo with a 15000 ms open timeout and no lock, then applies
    ''' the wide-band default view. Only the IO session of ConnessioneLAN is replaced here.
    ''' </summary>
    Public Sub ConnettiETL(ByVal Indirizzo As String)
        Try
            rm = New ResourceManager()
            msg = rm.Open(Indirizzo, AccessMode.NO_LOCK, 15000, "")
            ConnessioneLAN.IO = msg
            ' LargaBanda does not check connessoETL, which is why it can send commands before the
            ' flag is raised.
            LargaBanda()
            connessoETL = True
        Catch ex As Exception
            MessageBox.Show("Open failed on INSTRUMENT SELECTED", "CONNECTION FAILURE", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' If there is no session or Close throws, the error is dropped silently.
    ''' </summary>
    Public Sub DisconnettiETL()
        Try
            ConnessioneLAN.IO.Close()
            connessoETL = False
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Selects the analyser mode and shows 40 MHz to 900 MHz. It clears every marker before placing
    ''' four at 170, 240, 465 and 865 MHz, all inside that span. The first command that throws stops
    ''' the rest, so the instrument can be left partly set up.
    ''' </summary>
    Public Sub LargaBanda()
        Try
            ConnessioneLAN.WriteString("INST SAN")
            ConnessioneLAN.WriteString("CALC1:MARK:AOFF")
            ConnessioneLAN.WriteString("SENS:FREQ:STAR 40E6") '40
            ConnessioneLAN.WriteString("SENS:FREQ:STOP 900E6") '900
            ConnessioneLAN.WriteString("CALC1:MARK1:X 170E6")
            ConnessioneLAN.WriteString("CALC1:MARK2:X 240E6")
            ConnessioneLAN.WriteString("CALC1:MARK3:X 465E6")
            ConnessioneLAN.WriteString("CALC1:MARK4:X 865E6")
            ConnessioneLAN.WriteString("INP:ATT 10")
            ConnessioneLAN.WriteString("DISP:WIND:TRAC:Y:RLEV 80")
            ConnessioneLAN.WriteString("DET RMS")
            ConnessioneLAN.WriteString("SYST:DISP:UPD ON")
        Catch ex As Exception
            'MESSAGGIO SE AVVIENE UN ERRORE NELL'INVIO DELL'ISTRUZIONE
            MsgBox("ERRORE COMANDI ETL")
        End Try
    End Sub
    ''' <summary>
    ''' Like every ETL_ routine, this sends nothing while connessoETL is False.
    ''' </summary>
    Public Sub ETL_ADJATTEN()
        If connessoETL Then
            Try
                ConnessioneLAN.WriteString("SENS:POW:ACH:PRES:RLEV:ADJ")
            Catch ex As Exception
                'MESSAGGIO SE AVVIENE UN ERRORE NELL'INVIO DELL'ISTRUZIONE
                MsgBox("ERRORE COMANDI ETL")
            End Try
        End If
    End Sub
    Public Sub ETL_SPECTRUM(ByVal Frequency As String)
        If connessoETL Then
            Try
                ConnessioneLAN.WriteString("INST SAN")
                ConnessioneLAN.WriteString("CALC1:MARK:AOFF")
                ' The centre comes from the shared field frequenza, not from the Frequency
                ' argument, so callers must set frequenza first. It is appended as text in the
                ' same form as the other commands, for example 474E6 for 474 MHz.
                ConnessioneLAN.WriteString("SENS:FREQ:CENT " & frequenza)
                ConnessioneLAN.WriteString("SENS:FREQ:SPAN 100E6")
                ConnessioneLAN.WriteString("INP:ATT 10")
                ConnessioneLAN.WriteString("DISP:WIND:TRAC:Y:RLEV 80")
            Catch ex As Exception
                'MESSAGGIO SE AVVIENE UN ERRORE NELL'INVIO DELL'ISTRUZIONE
                MsgBox("ERRORE COMANDI ETL")
            End Try
        End If
    End Sub
    Public Sub ETL_SPALLA()
        If connessoETL Then
            Try
                ' This sends one command only, so the frequency and bandwidth set earlier stay as
                ' they are.
                ConnessioneLAN.WriteString("CONF:DTV:MEAS DSPectrum")
            Catch ex As Exception
                'MESSAGGIO SE AVVIENE UN ERRORE NELL'INVIO DELL'ISTRUZIONE
                MsgBox("ERRORE COMANDI ETL")
            End Try
        End If
    End Sub
    Public Sub ETL_CONSTELLATION()
        If connessoETL Then
            Try
                ConnessioneLAN.WriteString("CONF:DTV:MEAS CONS")
            Catch ex As Exception
                'MESSAGGIO SE AVVIENE UN ERRORE NELL'INVIO DELL'ISTRUZIONE
                MsgBox("ERRORE COMANDI ETL")
            End Try
        End If
    End Sub
    Public Sub ETL_MER()
        If connessoETL Then
            Try
                ConnessioneLAN.WriteString("CONF:DTV:MEAS MERF")
            Catch ex As Exception
                'MESSAGGIO SE AVVIENE UN ERRORE NELL'INVIO DELL'ISTRUZIONE
                MsgBox("ERRORE COMANDI ETL")
            End Try
        End If
    End Sub
    Public Sub ETL_OVERVIEW(ByVal LarghBanda As UInt16)
        If connessoETL Then
            Try
                ConnessioneLAN.WriteString("CONF:DTV:MEAS OVER")
                ' A value below 8 gives a 7 MHz channel and anything else gives 8 MHz: 6 or 7 give
                ' B7MHZ, 8 or more give B8MHZ.
                If LarghBanda < 8 Then
                    ConnessioneLAN.WriteString("SENS:DTV:BAND:CHAN B7MHZ")
                Else
                    ConnessioneLAN.WriteString("SENS:DTV:BAND:CHAN B8MHZ")
                End If
            Catch ex As Exception
                'MESSAGGIO SE AVVIENE UN ERRORE NELL'INVIO DELL'ISTRUZIONE
                MsgBox("ERRORE COMANDI ETL")
            End Try
        End If
    End Sub
    Public Sub Cambia_CH_ETL(ByVal Frequency As String, ByVal LarghBanda As UInt16, ByVal Spectrum As Boolean)
        If connessoETL Then
            Try
                ' The spectrum branch repeats ETL_SPECTRUM without INST SAN, so the analyser must
                ' already be selected. The other branch sets the channel bandwidth before tuning
                ' FREQ:RF. Both branches read frequenza, not Frequency.
                If Spectrum = True Then
                    ConnessioneLAN.WriteString("CALC1:MARK:AOFF")
                    ConnessioneLAN.WriteString("SENS:FREQ:CENT " & frequenza)
                    ConnessioneLAN.WriteString("SENS:FREQ:SPAN 100E6")
                    ConnessioneLAN.WriteString("INP:ATT 10")
                    ConnessioneLAN.WriteString("DISP:WIND:TRAC:Y:RLEV 80")
                Else
                    If LarghBanda < 8 Then
                        ConnessioneLAN.WriteString("SENS:DTV:BAND:CHAN B7MHZ")
                    Else
                        ConnessioneLAN.WriteString("SENS:DTV:BAND:CHAN B8MHZ")
                    End If
                    ConnessioneLAN.WriteString("FREQ:RF " & frequenza)
                End If

            Catch ex As Exception
                'MESSAGGIO SE AVVIENE UN ERRORE NELL'INVIO DELL'ISTRUZIONE
                MsgBox("ERRORE COMANDI ETL")
            End Try
        End If
    End Sub
End Module
