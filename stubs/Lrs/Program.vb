' Stands in for the xAPI statement store (LRS) the usage statements are uploaded to.
' Usage: Lrs.exe [port=8089] [file=statements.json] [user password]
' Listens on http://127.0.0.1:<port>/xapi/ and keeps every statement it accepts in <file>.
Module Program
    Sub Main(args As String())
        Dim port = If(args.Length > 0, args(0), "8089")
        Dim file = If(args.Length > 1, args(1), "statements.json")
        Dim store As New StatementStore($"http://127.0.0.1:{port}/xapi/", file, If(args.Length > 3, args(2), Nothing), If(args.Length > 3, args(3), Nothing))
        store.Start()
        Console.WriteLine($"xAPI statement store on http://127.0.0.1:{port}/xapi/ keeping {IO.Path.GetFullPath(file)}")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
