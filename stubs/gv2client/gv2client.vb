' Plain stand-in for the host's data viewer gv2client.exe, which is not to be had here: it prints the
' caption, icon, table files and table names that it was given as -t caption -i icon files... -n names.
Module gv2client
    Sub Main(ByVal args() As String)
        Dim iconAt As Integer = Array.IndexOf(args, "-i")
        Dim namesAt As Integer = Array.IndexOf(args, "-n")
        Console.WriteLine("gv2client キャプション: " & args(Array.IndexOf(args, "-t") + 1))
        Console.WriteLine("gv2client アイコン: " & args(iconAt + 1))
        Console.WriteLine("gv2client テーブル: " & String.Join(" ", args.Skip(iconAt + 2).Take(namesAt - iconAt - 2)))
        Console.WriteLine("gv2client 名前: " & String.Join(" ", args.Skip(namesAt + 1)))
    End Sub
End Module
