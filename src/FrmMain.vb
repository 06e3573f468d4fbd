Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Globalization
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class FrmMain

#Region " Connection "

    ' ASTM (E1381/E1394 line discipline) over TCP. The analyzer initiates the
    ' connection to this application, so this program must be listening on the
    ' configured IP:Port before the instrument goes online.

    Private Const XN_DEVICE As String = "ABL9"

    ' Grid limits: number of rows kept and characters of each Data cell shown
    Private Const GRID_MAX_ROWS As Integer = 500
    Private Const GRID_MAX_CHARS As Integer = 200
    ' Maximum text characters sent in one ASTM frame
    Private Const FRAME_MAX As Integer = 240

    ' ASTM control characters
    Private Const A_SOH As Byte = &H1
    Private Const A_STX As Byte = &H2
    Private Const A_ETX As Byte = &H3
    Private Const A_EOT As Byte = &H4
    Private Const A_ENQ As Byte = &H5
    Private Const A_ACK As Byte = &H6
    Private Const A_LF As Byte = &HA
    Private Const A_CR As Byte = &HD
    Private Const A_NAK As Byte = &H15
    Private Const A_ETB As Byte = &H17

    '###################################################################################################################################
    Private serverSocket As TcpListener
    Private listenEndPoint As IPEndPoint
    Private listenerThread As Thread

    ' One object per connected instrument. While Sending is True our own
    ' exchange is running, and the background reader hands every control byte
    ' (ENQ, ACK, NAK, EOT) to Replies instead of answering it itself.
    Private Class AstmLink
        Public Stream As NetworkStream
        Public ReadOnly SendLock As New Object
        Public ReadOnly Replies As New System.Collections.Concurrent.BlockingCollection(Of Byte)()
        Public Sending As Boolean
        Public LastFN As Byte = 0
    End Class

    ''' <summary>
    ''' Code page 28591 maps each byte 0-255 to exactly one character and back. Frame text, byte
    ''' counts and checksums therefore stay aligned.
    ''' </summary>
    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    '###################################################################################################################################
    Private Sub FrmMain_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If serverSocket IsNot Nothing Then
                ' Stopping the listener makes AcceptTcpClient throw with SocketError.Interrupted.
                ' ListenForAnalyzer treats that as a normal shutdown.
                serverSocket.[Stop]()
            End If
        Catch ex As Exception
            ' closing down anyway
        End Try
        End
    End Sub

    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim License = Licensing.GenerateHash(Licensing.RequestCode())
        If My.Settings.LicenseKey <> "" Then
            ' The first character of the stored key is a digit giving the 1-based start position
            ' in License. The key must be that digit followed by the six characters found there,
            ' so for "3ABCDEF", Mid(License, 3, 6) must be "ABCDEF".
            If My.Settings.LicenseKey <> Mid(My.Settings.LicenseKey, 1, 1) + Mid(License, CInt(Mid(My.Settings.LicenseKey, 1, 1)), 6) Then
                dlgLicense.ShowDialog()
            End If
        Else
            dlgLicense.ShowDialog()
        End If

        ' settings
        PnlSettings.Height = 40

        lblUpTime.Text = Format(Now, "dd-MMM-yyyy hh:mm tt")
        txtErbaIP.Text = My.Settings.erba_ip
        TxtErbaPort.Text = My.Settings.erba_port
        ChkErba.Checked = My.Settings.erba_enabled

        txtApiKey.Text = My.Settings.ApiKey
        txtDeviceID.Text = My.Settings.DeviceID
        txtGetSampleDetails.Text = My.Settings.GetSampleDetails
        txtSaveResult.Text = My.Settings.SaveResult
        TxtEndPoint.Text = My.Settings.ApiEndPoint

        If Not My.Settings.erba_enabled Then
            SetStatus("Communication not Enabled", Color.Yellow)
            Exit Sub
        End If

        ' Listen for incoming connections (the machine connects to us)
        Dim listenAddr As IPAddress = Nothing
        Dim listenPort As Integer
        If Not IPAddress.TryParse(My.Settings.erba_ip, listenAddr) OrElse
           Not Integer.TryParse(My.Settings.erba_port, listenPort) Then
            SetStatus("Invalid listener IP/port in settings", Color.Red)
            Exit Sub
        End If

        ' The listener IP must be one of this PC's own addresses
        If Not LocalAddresses().Any(Function(a) a.Equals(listenAddr)) Then
            SetStatus("Listener IP address " & listenAddr.ToString() & " not present on this PC", Color.Yellow)
            Exit Sub
        End If

        listenEndPoint = New IPEndPoint(listenAddr, listenPort)
        SetStatus("Listening for ABL9 on " & listenAddr.ToString() & ":" & listenPort, Color.Green)

        ' AcceptTcpClient blocks, so it runs on a background thread. That thread does not keep the
        ' process alive.
        listenerThread = New Thread(AddressOf ListenForAnalyzer)
        listenerThread.IsBackground = True
        listenerThread.Start()

    End Sub
    Private Function LocalAddresses() As IPAddress()
        Try
            Return Dns.GetHostAddresses(Dns.GetHostName())
        Catch
            Return New IPAddress() {}
        End Try
    End Function
    ' Thread-safe status update (called from the listener thread)
    Private Sub SetStatus(text As String, color As Color)
        If lblEM200Status.InvokeRequired Then
            Try
                lblEM200Status.BeginInvoke(New Action(Of String, Color)(AddressOf SetStatus), text, color)
            Catch
            End Try
        Else
            lblEM200Status.Text = text
            lblEM200Status.ForeColor = color
        End If
    End Sub

    ' Waits for the instrument to connect (it dials us)
    Private Sub ListenForAnalyzer()
        Try
            serverSocket = New TcpListener(listenEndPoint)
            serverSocket.Start()

            While True
                ' Wait for the instrument to initiate the link
                Dim client As TcpClient = serverSocket.AcceptTcpClient()
                ' Each connection gets its own thread and its own AstmLink, so their state is
                ' never shared.
                AddGridRow("Info", "ABL9 connected from " & client.Client.RemoteEndPoint.ToString())

                ' Hand the live connection to a worker thread
                Dim comm As New Thread(AddressOf HandleRadioClientComm)
                comm.IsBackground = True
                comm.Start(client)
            End While

        Catch ex As SocketException When ex.SocketErrorCode = SocketError.Interrupted
            ' Normal shutdown, server stopped
        Catch ex As Exception
            SetStatus("Listener error: " & ex.Message, Color.Red)
            LogXN("ListenForAnalyzer: " & ex.ToString())
        End Try
    End Sub

    ' Handles the live ASTM communication with the instrument (runs on a worker thread)
    Private Sub HandleRadioClientComm(client As Object)
        Dim tcpClient As TcpClient = DirectCast(client, TcpClient)
        Dim link As New AstmLink()
        Try
            ' Detect a silently-dead peer: without keepalive a half-open TCP
            ' connection can sit blocked in Read forever.
            tcpClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, True)
            link.Stream = tcpClient.GetStream()
            Dim tcpBuffer As Byte() = New Byte(8191) {}
            Dim frame As New List(Of Byte)()
            Dim message As New StringBuilder()
            Dim inText As Boolean = False
            Dim inFrame As Boolean = False

            While True
                ' Read blocks until data arrives. A return of 0 means the analyzer closed the
                ' connection.
                Dim bytesRead As Integer = link.Stream.Read(tcpBuffer, 0, tcpBuffer.Length)

                If bytesRead = 0 Then
                    ' The remote host closed down or we are not connected any more
                    Exit While
                End If

                For i As Integer = 0 To bytesRead - 1
                    Dim b As Byte = tcpBuffer(i)

                    ' --- Inside an SOH block: accumulate until EOT ---
                    If inFrame Then
                        If b = A_EOT Then
                            inFrame = False
                            ProcessRadioMessage(Latin1.GetString(frame.ToArray()), link)
                            frame.Clear()
                        Else
                            frame.Add(b)
                        End If
                        Continue For
                    End If

                    ' --- Inside an STX frame: accumulate until the closing LF ---
                    If inText Then
                        frame.Add(b)
                        If b = A_LF Then
                            ' The frame is accepted if its checksum is valid, otherwise the sender resends
                            inText = False
                            ' The reader writes ACK or NAK even while SendAstm is using the
                            ' stream. WriteBytes locks the stream so the two threads never
                            ' interleave bytes.
                            WriteBytes(link, New Byte() {If(AcceptFrame(frame, link, message), A_ACK, A_NAK)})
                            frame.Clear()
                        End If
                        Continue For
                    End If

                    Select Case b
                        Case A_ENQ
                            ' Instrument wants to send - grant it by answering ACK. During our own
                            ' exchange the ENQ is handed to that exchange instead
                            If link.Sending Then
                                link.Replies.Add(b)
                            Else
                                message.Clear()
                                ' The reset keeps frame 1 of a new transmission from being taken
                                ' as a repeat of the previous session's last frame.
                                link.LastFN = 0
                                WriteBytes(link, New Byte() {A_ACK})
                            End If
                        Case A_STX
                            inText = True
                            frame.Clear()
                        Case A_ACK, A_NAK
                            ' Reply to a frame we sent - only our exchange consumes it
                            If link.Sending Then
                                link.Replies.Add(b)
                            End If
                        Case A_EOT
                            ' End of transmission
                            '  - during our exchange: hand the byte to our sender
                            '  - otherwise: process the completed message
                            If link.Sending Then
                                link.Replies.Add(b)
                            ElseIf message.Length > 0 Then
                                Dim text As String = message.ToString()
                                message.Clear()
                                ProcessRadioMessage(text, link)
                            End If
                        Case A_SOH
                            ' Start of a block that runs until EOT
                            inFrame = True
                            frame.Clear()
                        ' An ETX outside a frame is ignored.
                        Case A_ETX
                            ' ignore end of text
                            Continue For
                    End Select
                Next i
            End While

            AddGridRow("Info", "ABL9 disconnected")

        Catch ex As IOException
            LogXN("Connection lost: " & ex.Message)
            AddGridRow("Info", "ABL9 connection lost")
        Catch ex As ObjectDisposedException
            ' NetworkStream already closed
        Catch ex As Exception
            LogXN("HandleRadioClientComm: " & ex.ToString())
        Finally
            Try
                tcpClient.Close()
            Catch
            End Try
        End Try
    End Sub

#End Region

#Region " Communication (ASTM) "

    ' ---------------------------------------------------------------------
    ' ASTM session bookkeeping
    '   ENQ   - channel request
    '   ACK   - positive answer, last frame accepted
    '   NAK   - negative answer, retransmission requested
    '   EOT   - end of transmission
    '
    '   STX <FN> [...max. 240 char...] ETB <C1> <C2> <CR> <LF> - intermediate frame
    '   STX <FN> [...max. 240 char...] ETX <C1> <C2> <CR> <LF> - the last frame of a message
    ' ---------------------------------------------------------------------

    ' Checks a received frame and appends its text to the message. The caller
    ' answers ACK or NAK from the result
    Private Function AcceptFrame(f As List(Of Byte), link As AstmLink, message As StringBuilder) As Boolean
        ' <FN><Text><ETX|ETB><C1><C2><CR><LF>  (STX is not included)
        If f.Count < 6 Then Return False

        ' The last five bytes are taken as ETX or ETB, C1, C2, CR and LF. The checksum characters
        ' are read from the two bytes after the end mark.
        Dim iETX As Integer = f.Count - 5          ' index of ETX / ETB byte
        If f(iETX) <> A_ETX AndAlso f(iETX) <> A_ETB Then Return False

        ' Check sum: the sum of all characters from the frame number up to and
        ' including ETX/ETB, modulo 256, sent in hex ASCII as C1 and C2
        Dim sum As Integer = 0
        ' For example, the frame "1H|" followed by ETX gives 49 + 72 + 124 + 3 = 248, which is
        ' sent as "F8". STX is not part of the sum.
        For k As Integer = 0 To iETX
            sum = sum + f(k)
        Next
        Dim bytes As Byte() = f.ToArray()
        If Not (sum Mod 256).ToString("X2").Equals(Latin1.GetString(bytes, iETX + 1, 2), StringComparison.OrdinalIgnoreCase) Then
            LogXN("Checksum mismatch on frame " & ChrW(f(0)))
            Return False
        End If

        ' A valid frame whose number was processed before is a retransmission.
        ' Do not process the text again - only acknowledge it
        If f(0) = link.LastFN Then
            Return True
        End If

        link.LastFN = f(0)
        ' The text runs from index 1 up to iETX - 1, which excludes the frame number and the end
        ' mark.
        message.Append(Latin1.GetString(bytes, 1, iETX - 1))  ' text between frame number and ETX/ETB
        Return True
    End Function
    Private Sub ProcessRadioMessage(text As String, link As AstmLink)
        Try
            ShowXNTraffic("RX", text)
            ' LF is dropped and records are split on CR, and empty records are removed.
            Dim rec As String() = text.Replace(vbLf, "").Split(New Char() {CChar(vbCr)}, StringSplitOptions.RemoveEmptyEntries)

            ' --- Patient data queries ---

            Dim qr As String = rec.FirstOrDefault(Function(r) r.StartsWith("Q|"))
            If qr IsNot Nothing Then
                Dim Qrr As String() = qr.Split("|")
                ' A nonempty field 10 is refused and no reply is sent.
                If Part_arr(Qrr, 10) <> "" Then
                    AddGridRow("Warning", "Patient-by-department query not supported: " & Part_arr(Qrr, 10))
                    Exit Sub
                End If
                ' Component 0 is used as the patient ID and component 1 as the accession number.
                Dim QrrSp As String() = Part_arr(Qrr, 2).Split("^")
                Dim Pid As String = Part_arr(QrrSp, 0)
                Dim ONum As String = Part_arr(QrrSp, 1)

                ' Run the lookup and send the reply on a worker thread so the
                ' reader keeps handling the instrument's bytes
                ' SendAstm waits for ACK, NAK and EOT bytes that only this reader thread delivers
                ' through Replies. Sending from here would block the reader, and every wait would
                ' run out after 15 s, so the lookup and reply run on a separate task.
                Task.Factory.StartNew(Sub()
                                          Dim response As List(Of String) = BuildRadioPatientResponse(Pid, ONum)
                                          If response IsNot Nothing Then SendAstm(link, response, 1)
                                      End Sub)
                Exit Sub
            End If

            ' --- Results from the instrument ---
            If rec.Any(Function(r) r.StartsWith("O|")) Then
                updateRadiometer(rec)
            End If

        Catch ex As Exception
            LogXN("ProcessRadioMessage: " & ex.ToString())
        End Try
    End Sub
    Private Function BuildRadioPatientResponse(patientId As String, accession As String) As List(Of String)
        ' The accession number takes precedence over the patient ID. With neither present, no
        ' reply is sent.
        Dim lookupNumber As String = If(accession <> "", accession, patientId)
        If lookupNumber = "" Then Return Nothing

        Dim patdetails As String = GetPatientDetails(lookupNumber)
        If patdetails = "" Then Return Nothing   ' no details found

        ' PatientDetails returned : PatientID | PatientName | age | PatSex | testCode | Sample ID
        Dim pdArr As String() = patdetails.Split("|")
        Dim sex As String = MapSex(Part_arr(pdArr, 3))
        ' An unknown or missing sex is sent as "U".
        Dim ASTMsex As String = If(sex = "", "U", sex.Substring(0, 1))

        Dim responseRec As New List(Of String)
        responseRec.Add("H|\^&|||GarnoNex^LIS||||||||1|" & Format$(Now, "yyyyMMddHHmmss"))
        ' AstmClean keeps API text from adding delimiters that would shift the reply's fields.
        responseRec.Add("P|1||" & AstmClean(Part_arr(pdArr, 0)) & "||" & AstmClean(Part_arr(pdArr, 1)) & "^|||" & ASTMsex)
        ' The O record is sent only when the query carried an accession number.
        If accession <> "" Then
            responseRec.Add("O|1|" & AstmClean(accession))
        End If
        responseRec.Add("L|1|N")
        Return responseRec
    End Function
    ' Results are saved under the accession number of the O record, or under the
    ' patient code of the P record when that is empty; only patient samples count
    Private Sub updateRadiometer(recs() As String)
        Dim PatientCode As String = ""
        Dim SampleNumber As String = ""
        Dim PatientOfSample As Boolean = False
        Dim resultDatetime As DateTime = Now
        Dim currentTest As String = ""
        For Each rec As String In recs
            Try
                Dim aRec() As String = rec.Split("|")

                Select Case Part_arr(aRec, 0).ToUpper
                    Case "P"
                        ' Patient info
                        PatientCode = Unescape(Part_arr(aRec, 3))
                    Case "O"
                        ' Order: accession number and sample type
                        Dim accession As String = Unescape(Part_arr(aRec, 2))
                        Dim sampleType As String = Part_arr(Part_arr(aRec, 3).Split(Chr(94)), 0).Replace(" ", "").ToUpper
                        ' Only orders whose field 3 starts with "SAMPLE" (after removing spaces
                        ' and uppercasing) are saved. Every later R and C record is skipped until
                        ' the next O.
                        PatientOfSample = sampleType.StartsWith("SAMPLE")
                        SampleNumber = If(accession <> "", accession, PatientCode)
                        ' The time is reset for each O. Within one order, an R record without a
                        ' usable timestamp keeps the time of the R before it.
                        resultDatetime = Now
                        currentTest = ""
                        If Not PatientOfSample Then
                            LogXN("Radiometer " & Part_arr(aRec, 3) & " message ignored (not a patient sample)")
                        ElseIf SampleNumber = "" Then
                            AddGridRow("Warning", "Radiometer " & Part_arr(aRec, 3) & ": no accession number or patient ID; results not saved")
                        End If
                        If Part_arr(aRec, 25).ToUpper = "C" Then AddGridRow("Info", SampleNumber & ": corrected result resend (audit trail)")
                    Case "R"
                        ' Result record
                        If Not PatientOfSample OrElse SampleNumber = "" Then
                            Continue For
                        End If
                        ' Component 3 of field 2 is the test name and component 4 is the result
                        ' type flag.
                        Dim testIdParts() As String = Part_arr(aRec, 2).Split(Chr(94))
                        Dim testName As String = Unescape(Part_arr(testIdParts, 3))
                        Dim flag As String = If(testIdParts.Length >= 5, testIdParts(4).Trim().ToUpper(), "")
                        currentTest = testName
                        ' Result timestamp [11], else [12]
                        Dim valueDateTime As String = Part_arr(aRec, 11)
                        If valueDateTime = "" Then valueDateTime = Part_arr(aRec, 12)
                        ' Only the first 14 characters, yyyyMMddHHmmss, are parsed. Shorter or
                        ' unreadable values leave the time unchanged.
                        Dim parsedDatetime As DateTime
                        If valueDateTime.Length >= 14 AndAlso DateTime.TryParseExact(valueDateTime.Substring(0, 14), "yyyyMMddHHmmss", CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDatetime) Then resultDatetime = parsedDatetime
                        If testName = "" OrElse Not RADIO_SAVE_TYPES.Contains(flag) Then
                            ' Undefined test or a result type that is not saved
                            Continue For
                        End If
                        Dim value As String = Part_arr(aRec, 3)
                        ' A leading "?" only raises a warning row. The value is still saved,
                        ' without the "?".
                        Dim errored As Boolean = value.StartsWith("?")
                        value = value.TrimStart("?"c)
                        ' Empty, or only punctuation
                        If value = "" OrElse value.Trim("."c, "*"c, "#"c) = "" Then
                            Continue For
                        End If
                        If errored Then AddGridRow("Warning", SampleNumber & " / " & testName & " has an error flag (" & Part_arr(aRec, 3) & ")")
                        SaveResult(SampleNumber, testName, value, resultDatetime)
                    Case "C"
                        If Not PatientOfSample Then
                            Continue For
                        End If
                        Dim comment As String = Unescape(Part_arr(aRec, 3)).Replace("^", " ")
                        If comment <> "" Then AddGridRow("Analyzer", SampleNumber & If(currentTest <> "", " / " & currentTest, "") & ": " & comment)

                End Select
            Catch ex As Exception
                LogXN("updateRadiometer: " & rec.Substring(0, Math.Min(rec.Length, 60)) & ": " & ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' The empty string lets an R record without a flag component be saved.
    ''' </summary>
    Private Shared ReadOnly RADIO_SAVE_TYPES As New HashSet(Of String) From {"M", "C", "E", ""}

    ' Unescapes an ASTM field and trims padding spaces
    Private Function Unescape(s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        ' "&&" is replaced by a placeholder first, so the ampersand it stands for cannot start
        ' another escape sequence.
        Return s.Replace("&&", vbNullChar).Replace("&^", "^").Replace("&|", "|").Replace("&\", "\").Replace(vbNullChar, "&").Trim()
    End Function

    ' ---------------------------------------------------------------------
    ' Sending ASTM records. Each frame gets its checksum; ACK or EOT accepts
    ' a frame, on NAK it is sent again up to six times in all
    ' ---------------------------------------------------------------------
    Private Sub SendAstm(link As AstmLink, records As List(Of String), attempt As Integer)
        ' Only one sender at a time; while Sending is True the reader hands the
        ' instrument's replies to us
        SyncLock link.SendLock
            Try

                ' Drop answers to earlier exchanges
                Dim stale As Byte
                ' Replies are only queued while Sending is True. Anything still queued is
                ' therefore a late answer from an earlier exchange, such as an ACK that arrived
                ' after a timeout.
                While link.Replies.TryTake(stale)
                End While
                link.Sending = True
                ' Enquiry - request the line
                WriteBytes(link, New Byte() {A_ENQ})
                ' WaitReply returns 0 on timeout. Zero never equals ACK, so a silent analyzer ends
                ' up on the failure path.
                Dim reply As Byte = WaitReply(link, 15000)
                If reply <> A_ACK Then
                    ' The analyzer sent its own ENQ at the same moment. This is retried once, 20 s
                    ' later, on another task. That task blocks on SendLock until this call has
                    ' left it. A second attempt that meets contention is not retried again.
                    If reply = A_ENQ AndAlso attempt = 1 Then
                        LogXN("Contention with analyzer; retrying in 20 s")
                        Task.Factory.StartNew(Sub()
                                                  Thread.Sleep(20000)
                                                  SendAstm(link, records, 2)
                                              End Sub)
                    Else
                        LogXN("No ACK to ENQ (got " & reply & "); reply dropped")
                        AddGridRow("Warning", "ABL9 did not accept the patient information reply")
                        ' When the analyzer's ENQ won, no EOT is sent and the line is left to the
                        ' analyzer.
                        If reply <> A_ENQ Then WriteBytes(link, New Byte() {A_EOT})
                    End If
                    Exit Sub
                End If

                Dim seq As Integer = 1
                For Each rec As String In records
                    Dim text As String = rec & vbCr   ' records end with CR
                    Dim p As Integer = 0
                    While p < text.Length
                        ' Records are cut into pieces of at most FRAME_MAX characters. For
                        ' example, a 500-character record including its CR is sent as frames of
                        ' 240, 240 and 20 characters, where the first two end with ETB.
                        Dim piece As String = text.Substring(p, Math.Min(FRAME_MAX, text.Length - p))
                        p = p + piece.Length
                        ' ETX if the record ends here, ETB if more is to follow
                        Dim frame As Byte() = BuildFrame(seq, piece, p >= text.Length)
                        Dim accepted As Boolean = False
                        ' A frame is sent at most six times. Only NAK causes a resend; a timeout
                        ' or any other byte aborts the exchange at once.
                        For i As Integer = 1 To 6
                            WriteBytes(link, frame)
                            Dim r As Byte = WaitReply(link, 15000)
                            ' An EOT in reply is counted as acceptance of the frame.
                            If r = A_ACK OrElse r = A_EOT Then
                                accepted = True
                                Exit For
                            ElseIf r <> A_NAK Then
                                Exit For
                            End If
                        Next
                        If Not accepted Then
                            LogXN("Frame " & seq & " not accepted; aborting")
                            WriteBytes(link, New Byte() {A_EOT})
                            Exit Sub
                        End If
                        ' Frame numbers run 1 to 7, then 0, 1 and so on. Each number stays a
                        ' single ASCII digit in BuildFrame.
                        seq = (seq + 1) Mod 8
                    End While
                Next
                WriteBytes(link, New Byte() {A_EOT})
                ShowXNTraffic("TX", String.Join(vbCr, records))

            Catch ex As Exception
                LogXN("SendAstm: " & ex.Message)
            Finally
                ' Sending is cleared on every exit path, including the early Exit Sub calls.
                ' Without this, the reader would keep diverting control bytes and never answer the
                ' analyzer's ENQ again.
                link.Sending = False
            End Try
        End SyncLock
    End Sub
    Private Function BuildFrame(fn As Integer, text As String, last As Boolean) As Byte()
        Dim body As Byte() = Latin1.GetBytes(fn.ToString() & text)
        ' Last frame of a record ETX, an intermediate one ETB
        Dim end_mark As Byte = If(last, A_ETX, A_ETB)
        Dim sum As Integer = end_mark
        For Each b As Byte In body
            sum = sum + b
        Next
        Dim f As New List(Of Byte) From {A_STX}
        f.AddRange(body)
        f.Add(end_mark)
        f.AddRange(Latin1.GetBytes((sum Mod 256).ToString("X2")))
        f.Add(A_CR)
        f.Add(A_LF)
        Return f.ToArray()
    End Function

    ' Waits up to timeoutMs for the analyzer's reply byte; 0 on timeout
    Private Function WaitReply(link As AstmLink, timeoutMs As Integer) As Byte
        Dim b As Byte
        If link.Replies.TryTake(b, timeoutMs) Then
            Return b
        End If
        Return 0
    End Function

    Private Sub WriteBytes(link As AstmLink, data As Byte())
        ' The reader thread and the sending task can both write to the stream. The lock keeps each
        ' frame's bytes contiguous on the wire.
        SyncLock link.Stream
            link.Stream.Write(data, 0, data.Length)
        End SyncLock
    End Sub

#End Region

#Region " Database Functions "
    Function GetPatientDetails(SID As String) As String
        ' An empty result means no details, whether from blank input, no match or an error. The
        ' caller then sends no reply.
        If String.IsNullOrWhiteSpace(SID) Then Return ""
        Dim sampleNo As String = SID.Trim()

        Try
            Dim URL = BuildApiUrl(My.Settings.GetSampleDetails, "/prinevik_test/public/lab/integration/getSamplePatientDetails")
            URL = URL & "?equipmentid=" & HttpUtility.UrlEncode(EquipmentId()) & "&sample_id=" & HttpUtility.UrlEncode(sampleNo)

            Dim Response As String
            Using c As New WebClient()
                c.Encoding = Encoding.UTF8
                c.Headers(HttpRequestHeader.Authorization) = "Bearer " & ApiKey()
                c.Headers(HttpRequestHeader.Accept) = "application/json"
                Response = c.DownloadString(URL)
            End Using
            AddGridRow("API Query", sampleNo & " → " & (If(Response.Replace(vbLf, "") = "", "(empty)", Response.Replace(vbLf, ""))))
            SaveAnalyzerLOG("[API GET] " & URL & " => " & Response.Replace(vbLf, ""))

            ' The lookup may return one record (or a one-element array); the
            ' details may also sit inside a data element
            Dim token As JToken = JToken.Parse(Response)
            ' An empty array becomes Nothing and results in "".
            If token.Type = JTokenType.Array Then token = If(token.HasValues, token.First, Nothing)
            Dim jObj As JObject = TryCast(token, JObject)
            If jObj Is Nothing Then Return ""
            Dim dataToken As JToken = jObj.GetValue("data", StringComparison.OrdinalIgnoreCase)
            ' When a "data" object is present, its fields are read instead of the top level.
            If dataToken IsNot Nothing AndAlso dataToken.Type = JTokenType.Object Then jObj = CType(dataToken, JObject)

            Dim patId As String = JVal(jObj, "Patient_id")
            Dim patName As String = JVal(jObj, "Patient_Name")
            ' The record counts as not found only when both ID and name are empty.
            If patId = "" AndAlso patName = "" Then
                AddGridRow("API Query", sampleNo & ": not found")
                Return ""
            End If

            Dim sampleId As String = JVal(jObj, "sample_id")
            ' 0 PatientID | 1 PatientName | 2 age | 3 PatSex | 4 testcode | 5 SampleID
            Return String.Join("|", New String() {patId, patName, JVal(jObj, "Patient_Age"), JVal(jObj, "Patient_Sex"), JVal(jObj, "testcode"), If(sampleId = "", sampleNo, sampleId)})
        Catch ex As WebException
            Dim errBody As String = ReadErrorBody(ex)
            AddGridRow("API Error", sampleNo & " query (" & ex.Message & ")" & If(errBody <> "", " → " & errBody, ""))
            SaveAnalyzerLOG("[API GET ERROR] " & sampleNo & " => " & ex.Message & " " & errBody)
        Catch ex As Exception
            AddGridRow("API Error", sampleNo & " query (" & ex.Message & ")")
            SaveAnalyzerLOG("[API GET ERROR] " & sampleNo & " => " & ex.Message)
        End Try
        Return ""
    End Function

    Private Sub SaveResult(OrderNo As String, TestName As String, Value As String, ResultOn As DateTime)
        ' The payload is declared outside the Try so the Catch blocks can queue it. It stays empty
        ' if serialization itself failed, and SaveUploadPending ignores an empty string.
        Dim res As String = ""
        ' Identifies this result in the grid and log
        Dim display As String = OrderNo.Trim & " / " & TestName.Trim
        Try
            ' One record per test result of a sample, identified by the sample
            ' number and the test name
            Dim URL = BuildApiUrl(My.Settings.SaveResult, "/prinevik_test/public/lab/integration/saveLabResults")
            Dim SID As String = OrderNo.Trim()
            Dim Payload As New Dictionary(Of String, String)()
            ' Both fields carry the same sample number.
            Payload("barcode") = SID
            Payload("sample_id") = SID
            Payload("equipmentid") = EquipmentId()
            Payload("testcode") = TestName.Trim()
            Payload("result") = Value
            Payload("result_datetime") = ResultOn.ToString("yyyy-MM-dd HH:mm:ss")
            Payload("patient_id") = ""
            Payload("patient_name") = ""

            res = JsonConvert.SerializeObject(Payload)

            Dim Response As String
            Using c As New WebClient()
                c.Encoding = Encoding.UTF8
                c.Headers(HttpRequestHeader.ContentType) = "application/json"
                c.Headers(HttpRequestHeader.Authorization) = "Bearer " & ApiKey()
                Response = c.UploadString(URL, "POST", res)
            End Using
            AddGridRow("API Sent", display & " = " & Value)
            AddGridRow("API Reply", display & " → " & (If(Response.Replace(vbLf, "") = "", "(empty)", Response.Replace(vbLf, ""))))
            SaveAnalyzerLOG("[API POST] " & res & " => " & Response.Replace(vbLf, ""))

        Catch ex As WebException
            Dim errBody As String = ReadErrorBody(ex)
            ' Each failed upload is appended as one line of JSON.
            SaveUploadPending(res)
            AddGridRow("API Error", display & " (" & ex.Message & ")" & If(errBody <> "", " → " & errBody, ""))
            SaveAnalyzerLOG("[API POST ERROR] " & res & " => " & ex.Message & " " & errBody)
        Catch ex As Exception
            SaveUploadPending(res)
            AddGridRow("Error", display & " (" & ex.Message & ")")
            SaveAnalyzerLOG("[API POST ERROR] " & res & " => " & ex.Message)
        End Try
    End Sub
    ' Joins an endpoint setting to the API server base URL. A blank setting
    ' falls back to the built-in default
    Private Function BuildApiUrl(endpoint As String, defaultEndpoint As String) As String
        If String.IsNullOrWhiteSpace(endpoint) Then endpoint = defaultEndpoint
        endpoint = endpoint.Trim()

        ' A full URL as an endpoint setting is used as it is
        If endpoint.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse
           endpoint.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
            Return endpoint
        End If

        Dim baseUrl As String = My.Settings.ApiEndPoint
        If String.IsNullOrWhiteSpace(baseUrl) Then baseUrl = "http://203.0.113.10:8088"
        Return baseUrl.Trim().TrimEnd("/"c) & "/" & endpoint.TrimStart("/"c)
    End Function

    Private Function EquipmentId() As String
        Return If(String.IsNullOrWhiteSpace(My.Settings.DeviceID), "EQP006", My.Settings.DeviceID.Trim())
    End Function

    Private Function ApiKey() As String
        Return If(String.IsNullOrWhiteSpace(My.Settings.ApiKey), "YOUR_API_KEY", My.Settings.ApiKey.Trim())
    End Function

    ' JSON value as text - arrays as a comma-separated list
    Private Function JVal(jo As JObject, key As String) As String
        Dim t As JToken = jo.GetValue(key, StringComparison.OrdinalIgnoreCase)
        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return ""
        If t.Type = JTokenType.Array Then
            ' For example, ["A", "B"] becomes "A,B".
            Return String.Join(",", CType(t, JArray).Select(Function(x) x.ToString().Trim()))
        End If
        Return t.ToString().Trim()
    End Function

    ' Response body of a failed REST call, when the server returns one
    Private Function ReadErrorBody(ex As WebException) As String
        Try
            If ex.Response IsNot Nothing Then
                Using sr As New StreamReader(ex.Response.GetResponseStream())
                    Return sr.ReadToEnd()
                End Using
            End If
        Catch
        End Try
        Return ""
    End Function

    ' Replaces ASTM delimiters and line breaks with spaces so they cannot break field splitting
    Private Function AstmClean(s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Return s.Replace("|", " ").Replace("\", " ").Replace("^", " ").Replace("&", " ").Replace(vbCr, " ").Replace(vbLf, " ").Trim()
    End Function
    ''' <summary>
    ''' An index out of range or a Nothing array gives "" instead of an exception, so short records
    ''' need no length checks.
    ''' </summary>
    Private Function Part_arr(arr() As String, i As Integer) As String
        If arr IsNot Nothing AndAlso i >= 0 AndAlso i < arr.Length Then
            Return arr(i).Trim()
        Else
            Return ""
        End If
    End Function
    ' The sex field (M = male, F = female) mapped to a string, empty if unknown
    Private Function MapSex(raw As String) As String
        If String.IsNullOrEmpty(raw) Then Return ""
        Select Case raw.Trim().ToUpper()
            Case "M", "MALE" : Return "Male"
            Case "F", "FEMALE" : Return "Female"
            Case Else : Return ""
        End Select
    End Function

#End Region

#Region " Grid / Files "

    ' Appends a message to the grid. If called from a different
    ' thread than the grid was created on, schedule it via BeginInvoke

    Private Sub ShowXNTraffic(direction As String, message As String)
        ' Before the handle exists or after the form is disposed, the message is dropped rather
        ' than invoked.
        If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return
        If Me.InvokeRequired Then
            Try
                Me.BeginInvoke(New Action(Of String, String)(AddressOf ShowXNTraffic), direction, message)
            Catch
            End Try
        Else
            Try
                Dim fromDevice As Boolean = (direction = "RX")
                Dim device As String = If(fromDevice, "From ", "To ") & XN_DEVICE
                DataGridView1.SuspendLayout()
                ' A received block can contain several records; one grid row each
                For Each rec As String In message.Split(New Char() {CChar(vbCr), CChar(vbLf)}, StringSplitOptions.RemoveEmptyEntries)
                    ' Only the grid cell is cut to GRID_MAX_CHARS plus " …". The log receives the
                    ' full message.
                    DataGridView1.Rows.Add(Now, device, If(rec.Length > GRID_MAX_CHARS, rec.Substring(0, GRID_MAX_CHARS) & " …", rec))
                Next
                TrimGrid()
                DataGridView1.ResumeLayout()
                ' Arrow marks the direction in the log
                SaveAnalyzerLOG((If(fromDevice, "<--", "-->")) & message)
            Catch ex As Exception
                LogXN("ShowXNTraffic: " & ex.Message)
            End Try
        End If
    End Sub
    Private Sub AddGridRow(label As String, text As String)
        If Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return
        If Me.InvokeRequired Then
            Try
                Me.BeginInvoke(New Action(Of String, String)(AddressOf AddGridRow), label, text)
            Catch
            End Try
        Else
            Try
                If text Is Nothing Then text = ""
                DataGridView1.Rows.Add(Now, label, If(text.Length > GRID_MAX_CHARS, text.Substring(0, GRID_MAX_CHARS) & " …", text))
                TrimGrid()
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub TrimGrid()
        ' Remove the oldest rows beyond GRID_MAX_ROWS
        While DataGridView1.Rows.Count > GRID_MAX_ROWS AndAlso Not DataGridView1.Rows(0).IsNewRow
            DataGridView1.Rows.RemoveAt(0)
        End While
        If DataGridView1.RowCount > 0 Then
            ' The grid scrolls so the newest row stays in view.
            DataGridView1.FirstDisplayedScrollingRowIndex = DataGridView1.RowCount - 1
        End If
    End Sub

    ' Serializes writes to the log files
    Private Shared ReadOnly logLock As New Object

    ' Activity and error log: CommonAppDataPath\Radiometer_ASTM.log
    Private Sub LogXN(msg As String)
        Try
            SyncLock logLock
                File.AppendAllText(Path.Combine(Application.CommonAppDataPath, "Radiometer_ASTM.log"), Format(Now, "yyyy-MM-dd HH:mm:ss") & "  " & msg & vbCrLf)
            End SyncLock
        Catch
        End Try
    End Sub

    ' Communication and data transfer log: CommonAppDataPath\Radiometer_Log_dd_MMM_yyyy.txt
    Private Sub SaveAnalyzerLOG(logData As String)
        Try
            SyncLock logLock
                ' A new log file starts each day.
                Dim f As String = Path.Combine(Application.CommonAppDataPath, "Radiometer_Log_" & Format(Now.Date, "dd_MMM_yyyy") & ".txt")
                ' The header is written once, when the day's file is created.
                If Not File.Exists(f) Then File.WriteAllText(f, "ASTM DATA LOG ON " & Format(Now.Date, "dd_MMM_yyyy") & vbCrLf & "Created By GarnoNex" & vbCrLf & New String("_"c, 50) & vbCrLf & vbCrLf)
                File.AppendAllText(f, logData & vbCrLf)
            End SyncLock
        Catch
        End Try
    End Sub

    ' Appends the payload of a failed upload to Pending\Pending_Uploads.txt
    Private Sub SaveUploadPending(Data As String)
        If String.IsNullOrEmpty(Data) Then Return
        Try
            SyncLock logLock
                Dim folder As String = Path.Combine(Application.CommonAppDataPath, "Pending")
                If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
                File.AppendAllText(Path.Combine(folder, "Pending_Uploads.txt"), Data & vbCrLf)
            End SyncLock
        Catch
        End Try
    End Sub

#End Region

    Private Sub ChkErba_CheckedChanged(sender As Object, e As EventArgs) Handles ChkErba.CheckedChanged
        ' The setting is saved immediately but only read in FrmMain_Load, so it takes effect at
        ' the next start.
        My.Settings.erba_enabled = ChkErba.Checked
        My.Settings.Save()
    End Sub

    Private Sub Label7_Click(sender As Object, e As EventArgs) Handles Label7.Click
        MsgBox(String.Join(vbCrLf, LocalAddresses().Select(Function(a) a.ToString())))
    End Sub

    Private Sub lblUpTime_Click(sender As Object, e As EventArgs) Handles lblUpTime.Click
        Process.Start("explorer.exe", Application.CommonAppDataPath)
    End Sub

    Private Sub btnErbaLog_Click(sender As Object, e As EventArgs) Handles btnErbaLog.Click
        Process.Start("explorer.exe", Application.CommonAppDataPath)
    End Sub

    Private Sub btnEditErba_Click(sender As Object, e As EventArgs) Handles btnEditErba.Click
        If btnEditErba.Text = "Settings" Then
            If InputBox("Please enter the Password for Editing Settings", "Password Required") <> "express" Then
                MsgBox("Invalid Password", MsgBoxStyle.Critical)
            Else
                btnEditErba.Text = "Save"
                SetSettingsEnabled(True)
                ' Height 250 shows the settings fields, and height 40 shows only the top row.
                PnlSettings.Height = 250
            End If
        Else
            btnEditErba.Text = "Settings"
            SetSettingsEnabled(False)

            My.Settings.erba_ip = txtErbaIP.Text
            My.Settings.erba_port = TxtErbaPort.Text
            My.Settings.ApiEndPoint = TxtEndPoint.Text
            My.Settings.ApiKey = txtApiKey.Text
            My.Settings.DeviceID = txtDeviceID.Text
            My.Settings.SaveResult = txtSaveResult.Text
            My.Settings.GetSampleDetails = txtGetSampleDetails.Text
            My.Settings.erba_enabled = ChkErba.Checked
            My.Settings.Save()

            PnlSettings.Height = 40
            ' The listener address is read only in FrmMain_Load, so new values need a restart.
            MsgBox("Settings Saved Successfully, Please Restart the Application", MsgBoxStyle.Information)
        End If
    End Sub
    Private Sub SetSettingsEnabled(enabled As Boolean)
        txtErbaIP.Enabled = enabled
        TxtErbaPort.Enabled = enabled
        txtDeviceID.Enabled = enabled
        txtApiKey.Enabled = enabled
        TxtEndPoint.Enabled = enabled
        txtSaveResult.Enabled = enabled
        txtGetSampleDetails.Enabled = enabled
    End Sub

End Class
