' Stand-in host program: it does Excel's part for the add-in (loads it, edits cells, clicks the ribbon); it is not Excel.

''' <summary>Reads commands from standard input, one a line, until EOF or "quit".</summary>
Module Program

    <STAThread()>
    Sub Main()
        Dim session As New HostSession()
        Dim loaded As String = session.Start()
        If loaded <> "" Then Console.WriteLine(loaded)
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing AndAlso line.Trim() <> "quit"
            Dim result As String = session.Execute(line)
            If result <> "" Then Console.WriteLine(result)
            line = Console.ReadLine()
        Loop
    End Sub

End Module
