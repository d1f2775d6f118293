' Stand-in for Windows' notepad.exe: "notepad.exe file" shows the file, read-only, in a window.
Module Notepad

    Sub Main(args As String())
        Dim file As String = String.Join(" ", args)
        Dim text As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill,
            .Text = IO.File.ReadAllText(file.Replace("\"c, IO.Path.DirectorySeparatorChar)).Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)}
        Dim window As New Form With {.Text = IO.Path.GetFileName(file.Replace("\"c, "/"c)) & " - Editor", .Width = 800, .Height = 600}
        window.Controls.Add(text)
        Application.Run(window)
    End Sub

End Module
