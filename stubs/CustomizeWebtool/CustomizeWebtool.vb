' Stand-in for the program that the updater hands out (stubs/): prints one line, leaves it in started.txt beside itself, and exits.
Module CustomizeWebtool
    Sub Main()
        Dim line As String = "Customize Webtool stand-in started from " & AppDomain.CurrentDomain.BaseDirectory
        Console.WriteLine(line)
        IO.File.WriteAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "started.txt"), line)
    End Sub
End Module
