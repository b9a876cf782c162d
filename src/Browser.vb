Public Class Browser

    Private strFileIn As String
    Private strFileOut As String
    Private strURL As String
    Private strTrapOn As String
    Private strISDebug As String

    Private Sub Browser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' read FileTemp from command line
        Console.WriteLine("Command: " + Command())
        ' Only the first argument is used; a path that holds spaces is given quoted.
        strFileIn = My.Application.CommandLineArgs(0)
        ' read from temp file
        Dim reader As System.IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(strFileIn, System.Text.Encoding.UTF8)
        ' The temp file's lines must be in this order: URL, output file, trap text, debug flag.
        strURL = reader.ReadLine()
        strFileOut = reader.ReadLine()
        strTrapOn = reader.ReadLine()
        strISDebug = reader.ReadLine()
        reader.Close()
        'update console
        Console.WriteLine("URL: " + strURL)
        Console.WriteLine("FileOut: " + strFileOut)
        Console.WriteLine("TrapOn: " + strTrapOn)
        Console.WriteLine("ISDebug: " + strISDebug)
        ' navigate to url
        wb.Navigate(strURL)
        ' set the form to the maximum page size
        WindowState = FormWindowState.Maximized

    End Sub

    ''' <summary>
    ''' This runs for every completed document, and the form stays open until one matches.
    ''' </summary>
    Private Sub wb_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wb.DocumentCompleted
        Dim strPage As String
        Dim strCheck As String
        strPage = wb.DocumentText
        If strISDebug.StartsWith("Y") Then
            Console.WriteLine("********** PAGE RECEIVED **************")
            Console.WriteLine(strPage)
        End If
        ' check to see if trap condition in html
        strCheck = strPage.ToLower()
        If strCheck.IndexOf(strTrapOn.ToLower()) >= 0 Then
            ' write out the html
            My.Computer.FileSystem.WriteAllText(strFileOut, strPage, False)
            ' Closing the main form ends the application.
            Close()
        Else
            ' check to see if trap condition in text
            strPage = wb.Document.Body.InnerText
            strCheck = strPage.ToLower()
            If strCheck.IndexOf(strTrapOn.ToLower()) >= 0 Then
                ' write out the text
                My.Computer.FileSystem.WriteAllText(strFileOut, strPage, False)
                Close()
            End If
        End If
    End Sub
End Class
