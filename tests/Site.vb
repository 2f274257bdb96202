Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The running host (./test.sh starts it) and its database, as the tests reach them.</summary>
Public Module Site
    Public ReadOnly Root As String = FindRoot(AppContext.BaseDirectory)
    Public ReadOnly LogFile As String = Path.Combine(Root, "src", "App_Data", "ErrorLog.txt")
    Public ReadOnly BaseUrl As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("WEB_PORT"), "8080")

    Private Function FindRoot(ByVal dir As String) As String
        Do Until File.Exists(Path.Combine(dir, "start.sh"))
            dir = Path.GetDirectoryName(dir)
        Loop
        Return dir
    End Function

    ''' <summary>A client with a session signed in through the stand-in.</summary>
    Public Function SignedIn(Optional ByVal user As String = "U1", Optional ByVal hospital As String = "H1") As HttpClient
        Dim client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
        client.GetStringAsync(BaseUrl & "/SignIn.axd?UserCode=" & user & "&HoCode=" & hospital).Wait()
        Return client
    End Function

    Public Function Ask(ByVal client As HttpClient, ByVal query As String) As String
        Return client.GetStringAsync(BaseUrl & "/IP/IPAjaxRequest.aspx?" & query).Result
    End Function

    ''' <summary>The page's answer to a request of user U1 signed in to hospital H1.</summary>
    Public Function Page(ByVal query As String) As String
        Return Ask(SignedIn(), query)
    End Function

    ''' <summary>Runs SQL on the module's database.</summary>
    Public Sub Sql(ByVal text As String)
        Dim p = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mariadb", "--defaults-file=db/mariadb.cnf --socket=db/run/db.sock -uroot ipdb -e """ & text & """") With {.WorkingDirectory = Root})
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
    End Sub

    ''' <summary>The values of an attribute (or the arguments of a script call) in the order they stand.</summary>
    Public Function All(ByVal html As String, ByVal pattern As String) As String
        Return String.Join(" ", Text.RegularExpressions.Regex.Matches(html, pattern).Select(Function(m) m.Groups(1).Value))
    End Function
End Module
