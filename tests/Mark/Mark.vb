' The program that the update test serves first: the updater starts it, and it leaves a mark in its working directory.
Module Mark
    Sub Main()
        IO.File.WriteAllText("mark.txt", "ran")
    End Sub
End Module
