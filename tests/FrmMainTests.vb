Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

' Each test starts behind the licence check: FrmMain is created, never shown, and its listener is
' started as FrmMain_Load does. The test speaks to it over TCP as the analyzer.
Public Class FrmMainTests

    <Fact>
    Public Sub ResultsArePostedToTheLis()
        Using lis As New Lis()
            ' ConnectAnalyzer sets the fake LIS's URL as the API endpoint and "ABL9-TEST" as the
            ' device ID, which the posts below carry as equipmentid.
            Dim s As NetworkStream = ConnectAnalyzer(lis.Url)
            ' Eight records give nine answers, one for the ENQ and one for each frame, and each
            ' must be ACK.
            Assert.Equal(Acks(9), SendMessage(s, "H|\^&|||ABL9", "P|1||PAT42", "O|1|ACC1|SAMPLE 1^Arterial",
                "R|1|^^^pH^M|?7.40||||||||20261214101500", "O|2||SAMPLE 2", "R|1|^^^pO2|95.0||||||||20261214101600",
                "C|1|I|checked", "L|1|N"))
            Dim p = lis.NextPost()
            ' Both barcode and sample_id are expected to hold the O record's third field, the
            ' accession number.
            Assert.Equal("ACC1", p("barcode"))
            Assert.Equal("ACC1", p("sample_id"))
            Assert.Equal("ABL9-TEST", p("equipmentid"))
            Assert.Equal("pH", p("testcode"))
            ' The R record's value "?7.40" is expected to arrive without its leading question
            ' mark.
            Assert.Equal("7.40", p("result"))
            ' The timestamp 20261214101500 is read as year 2026, month 12, day 14, then 10:15:00.
            Assert.Equal("2026-12-14 10:15:00", p("result_datetime"))
            ' An O record without an accession number saves under the P record's patient code
            p = lis.NextPost()
            Assert.Equal("PAT42", p("sample_id"))
            Assert.Equal("pO2", p("testcode"))
            Assert.Equal("95.0", p("result"))
            Assert.Equal("2026-12-14 10:16:00", p("result_datetime"))
        End Using
    End Sub

    <Fact>
    Public Sub BadChecksumGetsNakAndRepeatedFrameIsTakenOnce()
        Using lis As New Lis()
            Dim s As NetworkStream = ConnectAnalyzer(lis.Url)
            ' The single bytes are ENQ 5, ACK 6, NAK &H15 and EOT 4.
            Send(s, 5)
            Assert.Equal(6, s.ReadByte())
            Send(s, Frame(1, "O|1|ACC2|SAMPLE"))
            Assert.Equal(6, s.ReadByte())
            Dim bad As Byte() = Frame(2, "R|1|^^^pH|7.35")
            ' Byte 5 is the "|" after "R|1" (STX, FN "2", "R", "|", "1", "|"), so the text changes
            ' while the checksum stays that of the true frame and no longer matches.
            bad(5) = AscW("X")
            Send(s, bad)
            Assert.Equal(&H15, s.ReadByte())
            Send(s, Frame(2, "R|1|^^^pH|7.35"))
            Assert.Equal(6, s.ReadByte())
            ' Frame number 2 sent again after its ACK is still acknowledged but must not be saved
            ' twice, so the post after pH is pCO2.
            Send(s, Frame(2, "R|1|^^^pH|7.35"))
            Assert.Equal(6, s.ReadByte())
            Send(s, Frame(3, "R|2|^^^pCO2|40.1"))
            Assert.Equal(6, s.ReadByte())
            Send(s, 4)
            Assert.Equal("pH", lis.NextPost()("testcode"))
            Assert.Equal("pCO2", lis.NextPost()("testcode"))
        End Using
    End Sub

    <Fact>
    Public Sub QueryIsAnsweredFromTheLis()
        Using lis As New Lis()
            ' The fake LIS returns this patient for the lookup; the P record expected below is
            ' built from it.
            lis.Answer = "{""data"":{""Patient_id"":""P100"",""Patient_Name"":""Jane Roe"",""Patient_Age"":""40"",""Patient_Sex"":""female"",""testcode"":""BG"",""sample_id"":""ACC9""}}"
            Dim s As NetworkStream = ConnectAnalyzer(lis.Url)
            ' Three records plus the ENQ give four ACKs.
            Assert.Equal(Acks(4), SendMessage(s, "H|\^&|||ABL9", "Q|1|^ACC9||ALL", "L|1|N"))
            Dim r As String() = lis.NextRequest()
            Assert.Equal("GET", r(0))
            Assert.Contains("/getSamplePatientDetails?equipmentid=ABL9-TEST&sample_id=ACC9", r(1))
            ' The program now sends as the host; the test acknowledges as the analyzer
            Assert.Equal(5, s.ReadByte())
            Send(s, 6)
            Dim records As New List(Of String)
            Dim b As Integer = s.ReadByte()
            While b = 2
                Dim f As New List(Of Byte)
                Do
                    b = s.ReadByte()
                    f.Add(CByte(b))
                Loop Until b = 10
                ' f runs from FN to LF, so its last four bytes are C1 C2 CR LF and the sum covers
                ' FN through ETX.
                Dim sum As Integer = f.Take(f.Count - 4).Sum(Function(x) CInt(x)) Mod 256
                Assert.Equal(sum.ToString("X2"), Latin1.GetString(f.ToArray(), f.Count - 4, 2))
                ' Frame numbers must run 1 to 4 as ASCII digits; four frames never wrap past 7.
                Assert.Equal(AscW((records.Count + 1).ToString()), f(0))
                ' Dropping FN at the front and ETX C1 C2 CR LF at the end leaves the record plus
                ' the CR that TrimEnd removes.
                records.Add(Latin1.GetString(f.ToArray(), 1, f.Count - 6).TrimEnd(ChrW(13)))
                Send(s, 6)
                b = s.ReadByte()
            End While
            Assert.Equal(4, b)
            Assert.Equal(4, records.Count)
            Assert.StartsWith("H|\^&|||", records(0))
            ' The sex "female" is expected as "F", and the name as "Jane Roe^".
            Assert.Equal("P|1||P100||Jane Roe^|||F", records(1))
            Assert.Equal("O|1|ACC9", records(2))
            Assert.Equal("L|1|N", records(3))
        End Using
    End Sub

    <Fact>
    Public Sub FailedUploadIsKeptAsPending()
        ' A fresh sample ID keeps entries left by earlier runs in the shared pending file from
        ' satisfying the final assert.
        Dim sample As String = "PEND" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim pending As String = Path.Combine(Application.CommonAppDataPath, "Pending", "Pending_Uploads.txt")
        ' The file is read only once it has grown: under Mono a reader holding it open makes the
        ' program's append fail
        Dim before As Long = If(File.Exists(pending), New FileInfo(pending).Length, 0)
        ' A free port with nothing listening on it makes the upload to the LIS fail.
        Dim s As NetworkStream = ConnectAnalyzer("http://127.0.0.1:" & FreePort())
        ' ENQ and two frames give three ACKs; the message is taken even though the upload later
        ' fails.
        Assert.Equal(Acks(3), SendMessage(s, "O|1|" & sample & "|SAMPLE", "R|1|^^^pH|7.41"))
        ' Waits at most 150 times 100 ms, fifteen seconds, for the program to append.
        For i As Integer = 1 To 150
            If File.Exists(pending) AndAlso New FileInfo(pending).Length > before Then Exit For
            Thread.Sleep(100)
        Next
        Assert.Contains("""sample_id"":""" & sample & """", File.ReadAllText(pending))
    End Sub

    <Fact>
    Public Sub RecordReaderSavesOnlyPatientResults()
        Using lis As New Lis()
            Dim s As NetworkStream = ConnectAnalyzer(lis.Url)
            SendMessage(s, "O|1|QC1|CONTROL 1", "R|1|^^^pH^M|7.40",
                "O|2|ACC3|SAMPLE", "R|1|^^^pH^X|7.40", "R|2|^^^pCO2^M|",
                "R|3|^^^K^C|4.1||||||||20261214093000", "R|4|^^^Na^E|140||||||||20261399999999")
            ' Neither the control's result, nor a type X result, nor an empty value is posted
            Dim p = lis.NextPost()
            ' The K result of type C is the first one posted, with its own timestamp
            ' 20261214093000.
            Assert.Equal("K", p("testcode"))
            Assert.Equal("2026-12-14 09:30:00", p("result_datetime"))
            ' An unreadable timestamp keeps the time of the R record before it
            p = lis.NextPost()
            Assert.Equal("Na", p("testcode"))
            ' Month 13 makes 20261399999999 unreadable, so the K record's 09:30:00 is expected
            ' again.
            Assert.Equal("2026-12-14 09:30:00", p("result_datetime"))
        End Using
    End Sub

End Class
