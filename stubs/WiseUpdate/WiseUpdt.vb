' Stand-in for the WISE updater, WiseUpdt.exe: the outside program that Help>Check for updates
' (AppUpdate) starts from the program's folder. No update source is reachable from here, so it
' says so and ends, leaving the program as it is.

Module WiseUpdt

    Function Main() As Integer
        Console.WriteLine("WiseUpdt: no update source is reachable from here; nothing was updated.")
        Return 0
    End Function

End Module
