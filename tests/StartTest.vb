''' <summary>
''' Runs the built program under mono with a four-line request file and collects its "key: value"
''' output lines into a dictionary until an ISDebug key appears. It then checks that URL, FileOut,
''' TrapOn and ISDebug echo the request lines in that order.
''' </summary>
Public Class StartTest

    ' Starts the built program under mono, as a calling program does, with the request file's
    ' path quoted from a folder whose name holds a space, and reads what it echoes.
    <Fact>
    Public Sub EchoesTheRequestFileGivenQuoted()
        ' The "N" format gives 32 hex digits with no hyphens, so each run gets its own folder.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "request " & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim request As String = Path.Combine(folder, "in.txt")
        Dim lines() As String = {"http://localhost/order", Path.Combine(folder, "out.html"), "Order-Complete", "Y"}
        File.WriteAllLines(request, lines)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConfiguratorBrowserVB.exe")
        ' Wrapping each path in double quotes keeps the spaced folder name as one argument.
        Dim info As New ProcessStartInfo("mono", """" & exe & """ """ & request & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim echoed As New Dictionary(Of String, String)
        Using program As Process = Process.Start(info)
            Try
                Do Until echoed.ContainsKey("ISDebug")
                    Dim reading As Task(Of String) = program.StandardOutput.ReadLineAsync()
                    ' A Nothing result means output ended before ISDebug appeared.
                    Assert.True(reading.Wait(TimeSpan.FromSeconds(60)) AndAlso reading.Result IsNot Nothing,
                                "no ISDebug: line; echoed: " & String.Join(", ", echoed.Keys))
                    Dim colon As Integer = reading.Result.IndexOf(": ")
                    ' Lines without ": " after their first character are skipped, and a repeated
                    ' key keeps its last value.
                    If colon > 0 Then echoed(reading.Result.Substring(0, colon)) = reading.Result.Substring(colon + 2)
                Loop
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
        Assert.Equal(lines(0), echoed("URL"))
        Assert.Equal(lines(1), echoed("FileOut"))
        Assert.Equal(lines(2), echoed("TrapOn"))
        Assert.Equal(lines(3), echoed("ISDebug"))
        ' This only runs if every assertion passes, so a failing run leaves its folder in the temp
        ' directory.
        Directory.Delete(folder, True)
    End Sub
End Class
