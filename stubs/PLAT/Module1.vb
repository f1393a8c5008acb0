' Stand-in for PLAT.EXE, the log analyzer that these tools set up: it only says that it started.
Module Module1

    Sub Main()
        Console.WriteLine("PLAT stand-in started, arguments: " & Command())
    End Sub

End Module
