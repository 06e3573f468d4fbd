' STAND-IN for the laboratory information system's REST API, which can't be had here. It answers
' GET .../getSamplePatientDetails?equipmentid=...&sample_id=... from a patients file and keeps the
' JSON body of each POST .../saveLabResults (printed, and appended to a results file).
' Usage: LisStub.exe PORT [PATIENTS_FILE] [RESULTS_FILE]
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json

Module LisStub

    Sub Main(args As String())
        Dim port As String = If(args.Length > 0, args(0), "8088")
        Dim patientsFile As String = If(args.Length > 1, args(1), "stubs/patients.csv")
        Dim resultsFile As String = If(args.Length > 2, args(2), "stubs/saved_results.txt")
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("LIS stand-in on http://127.0.0.1:" & port & "/")
        While True
            Dim ctx As HttpListenerContext = listener.GetContext()
            Dim request As HttpListenerRequest = ctx.Request
            Dim answer As String
            Console.WriteLine(request.HttpMethod & " " & request.Url.PathAndQuery)
            If request.HttpMethod = "GET" AndAlso request.Url.AbsolutePath.EndsWith("/getSamplePatientDetails") Then
                answer = JsonConvert.SerializeObject(FindPatient(patientsFile, request.QueryString("sample_id")))
            ElseIf request.HttpMethod = "POST" AndAlso request.Url.AbsolutePath.EndsWith("/saveLabResults") Then
                Dim body As String
                Using r As New StreamReader(request.InputStream, Encoding.UTF8)
                    body = r.ReadToEnd()
                End Using
                Console.WriteLine("  " & body)
                File.AppendAllText(resultsFile, body & Environment.NewLine)
                answer = "{""status"":""success"",""message"":""result saved""}"
            Else
                ctx.Response.StatusCode = 404
                answer = "{""status"":""error"",""message"":""unknown request""}"
            End If
            Console.WriteLine("  => " & answer)
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(answer)
            ctx.Response.ContentType = "application/json"
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        End While
    End Sub

    ' The patients file has a header line with the field names, then one patient a line. An
    ' unknown sample gets a record whose fields are all empty.
    Function FindPatient(patientsFile As String, sampleId As String) As Dictionary(Of String, String)
        Dim lines As String() = File.ReadAllLines(patientsFile)
        Dim names As String() = lines(0).Split(","c)
        Dim patient As Dictionary(Of String, String) = names.ToDictionary(Function(n) n, Function(n) "")
        For Each line As String In lines.Skip(1)
            Dim values As String() = line.Split(","c)
            If values(Array.IndexOf(names, "sample_id")) = sampleId Then
                For i As Integer = 0 To names.Length - 1
                    patient(names(i)) = values(i)
                Next
            End If
        Next
        Return patient
    End Function

End Module
