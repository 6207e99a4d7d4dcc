' Reads the launcher's saved player name, changes it to the first argument, saves it and prints it back.
' Run it twice: the second run reads the name that the first one saved.
Module Program
    Sub Main(args As String())
        Console.WriteLine("Saved player name: " & Global.My.Settings.playername)
        Global.My.Settings.playername = If(args.Length > 0, args(0), "Example Player")
        Global.My.Settings.Save()
        Global.My.Settings.Reload()
        Console.WriteLine("Player name now:   " & Global.My.Settings.playername)
    End Sub
End Module
