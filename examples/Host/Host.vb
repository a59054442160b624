' Stand-in for the chat program: hands the plug-in each typed command, prints what the chat would send.
Module Host
    ''' <summary>
    ''' Command indexes run from 1 to the count that GetPublishInfo returned, and each one is listed
    ''' as a slash command with its help.
    ''' </summary>
    Sub Main(args As String())
        Dim plugin As New MessengerSQLPlugin.MessengerSQLPlugin
        plugin.Initialize(1, "user@example.com", Nothing)
        Dim name As String = "", commands As Long, tags As Long
        plugin.GetPublishInfo(name, commands, tags)
        Console.WriteLine(name)
        For i As Long = 1 To commands
            Dim title As String = "", value As String = "", help As String = ""
            plugin.GetPublishCommandInfo(i, title, value, help)
            Console.WriteLine("/" & value & " - " & help)
        Next
        If args.Length > 0 AndAlso args(0) = "configure" Then
            plugin.Configure()
        Else
            Dim line As String = Console.ReadLine()
            While line IsNot Nothing
                Dim result As String = line
                If line.StartsWith("/") Then
                    ' Appending a space gives even an argument-free line a split point: "/xslct a
                    ' b" gives 6, so the name is "/xslct" and the 1-based Mid starts at 8, giving
                    ' "a b"; "/x" gives name "/x" and empty arguments.
                    Dim space As Integer = (line & " ").IndexOf(" "c)
                    ' A command the plug-in declines is printed exactly as typed.
                    If Not plugin.ParseCommand(line.Substring(0, space), Mid(line, space + 2), Nothing, result) Then result = line
                End If
                Console.WriteLine(result)
                line = Console.ReadLine()
            End While
        End If
        plugin.Uninitialize()
    End Sub
End Module
