' Stand-in for the main program SAP_B1.exe, which the updater downloads and starts at its end;
' not the real program. It only shows that it was started: a line on standard output and in
' SAP_B1.log beside it.
Module SAP_B1

    Sub Main()
        Dim line As String = "SAP_B1.exe started " & Date.Now.ToString("s")
        Console.WriteLine(line)
        ' The updater starts it by a path with a backslash, which Mono keeps in the location as it is.
        Dim folder As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location.Replace("\"c, IO.Path.DirectorySeparatorChar))
        IO.File.AppendAllText(IO.Path.Combine(folder, "SAP_B1.log"), line & Environment.NewLine)
    End Sub

End Module
