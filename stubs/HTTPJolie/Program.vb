' Stand-in for DVD Profiler's HTTPJolie plug-in: serves the profiles of a collection export on
' localhost until it is stopped. Usage: HTTPJolie COLLECTION.xml [PORT]
Imports System.Net
Imports System.Reflection
Imports System.Text

Module Program
    Sub Main(args As String())
        If args.Length = 0 Then
            Console.Error.WriteLine("Usage: HTTPJolie COLLECTION.xml [PORT]")
            Environment.Exit(1)
        End If
        Dim Port As Integer = If(args.Length > 1, CInt(args(1)), 8080)
        Dim Profiles As New Dictionary(Of String, XElement)
        For Each DVD In XElement.Load(args(0)).Elements("DVD")
            Profiles(If(DVD.Element("ID")?.Value, String.Empty)) = DVD
        Next
        Dim Version As String = Assembly.GetExecutingAssembly().GetName().Version.ToString()
        Dim Listener As New HttpListener
        Listener.Prefixes.Add($"http://localhost:{Port}/")
        Listener.Start()
        Console.WriteLine($"HTTPJolie stand-in {Version}: {Profiles.Count} profiles on http://localhost:{Port}/ (Ctrl+C stops it)")
        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Dim Answer As String = Nothing
            Dim Profile As XElement = Nothing
            Select Case Context.Request.Url.AbsolutePath
                Case "/version"
                    Answer = Version
                Case "/profile"
                    ' QueryString has the id URL-decoded.
                    If Profiles.TryGetValue(If(Context.Request.QueryString("id"), String.Empty), Profile) Then Answer = Profile.ToString()
            End Select
            Using Response As HttpListenerResponse = Context.Response
                If Answer Is Nothing Then
                    Response.StatusCode = 404
                Else
                    Dim Bytes As Byte() = Encoding.UTF8.GetBytes(Answer)
                    Response.ContentType = If(Profile Is Nothing, "text/plain", "application/xml") & "; charset=utf-8"
                    Response.OutputStream.Write(Bytes, 0, Bytes.Length)
                End If
                Console.WriteLine($"{Context.Request.HttpMethod} {Context.Request.RawUrl} {Response.StatusCode}")
            End Using
        Loop
    End Sub
End Module
