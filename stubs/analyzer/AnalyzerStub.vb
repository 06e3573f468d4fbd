' STAND-IN for the ABL9 blood gas analyzer, which can't be had here. It connects to the program's
' listener as the analyzer does and sends the records of a text file (one ASTM record a line) as one
' E1381 message: ENQ, frames numbered 1-7, 0 with checksums (resent on NAK), EOT. When the file
' holds a Q record it then takes the program's reply: it answers the ENQ and each frame with ACK
' (NAK on a bad checksum) and prints the records it got, up to EOT.
' Usage: AnalyzerStub.exe HOST PORT RECORDS_FILE
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Module AnalyzerStub

    Const STX As Byte = 2, ETX As Byte = 3, EOT As Byte = 4, ENQ As Byte = 5, ACK As Byte = 6, LF As Byte = 10, NAK As Byte = &H15
    ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Function Main(args As String()) As Integer
        Dim records As String() = File.ReadAllLines(args(2)).Where(Function(l) l.Trim() <> "").ToArray()
        Using client As New TcpClient(args(0), CInt(args(1)))
            Dim s As NetworkStream = client.GetStream()
            s.ReadTimeout = 30000
            s.WriteByte(ENQ)
            If s.ReadByte() <> ACK Then
                Console.WriteLine("The line was not granted")
                Return 1
            End If
            For i As Integer = 0 To records.Length - 1
                Dim frame As Byte() = BuildFrame((i + 1) Mod 8, records(i))
                Dim reply As Integer = NAK
                For attempt As Integer = 1 To 6
                    s.Write(frame, 0, frame.Length)
                    reply = s.ReadByte()
                    Console.WriteLine("-> " & records(i) & "   <- " & If(reply = ACK, "ACK", If(reply = NAK, "NAK", CStr(reply))))
                    If reply <> NAK Then Exit For
                Next
                If reply <> ACK Then
                    s.WriteByte(EOT)
                    Return 1
                End If
            Next
            s.WriteByte(EOT)
            If Not records.Any(Function(r) r.StartsWith("Q|")) Then Return 0

            ' The program answers the query as the sender
            If s.ReadByte() <> ENQ Then
                Console.WriteLine("No reply to the query")
                Return 1
            End If
            s.WriteByte(ACK)
            Dim b As Integer = s.ReadByte()
            While b = STX
                Dim f As New List(Of Byte)
                Do
                    b = s.ReadByte()
                    f.Add(CByte(b))
                Loop Until b = LF
                ' FN text ETX C1 C2 CR LF; the checksum is taken over FN to ETX
                Dim sum As Integer = f.Take(f.Count - 4).Sum(Function(x) CInt(x)) Mod 256
                Dim good As Boolean = sum.ToString("X2") = Latin1.GetString(f.ToArray(), f.Count - 4, 2)
                Console.WriteLine("<- " & Latin1.GetString(f.ToArray(), 1, f.Count - 6).TrimEnd(ChrW(13)) & If(good, "", "   (bad checksum, NAK)"))
                s.WriteByte(If(good, ACK, NAK))
                b = s.ReadByte()
            End While
            Return If(b = EOT, 0, 1)
        End Using
    End Function

    ' STX FN record CR ETX C1 C2 CR LF
    Function BuildFrame(fn As Integer, record As String) As Byte()
        Dim body As String = fn.ToString() & record & vbCr & ChrW(ETX)
        Dim sum As Integer = Latin1.GetBytes(body).Sum(Function(b) CInt(b)) Mod 256
        Return Latin1.GetBytes(ChrW(STX) & body & sum.ToString("X2") & vbCrLf)
    End Function

End Module
