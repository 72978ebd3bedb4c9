' Does Access's part, on the stand-in in stubs/: opens the database file named as the first
' argument, loads the add-in by its ProgId, prints the toolbars, clicks the buttons whose captions
' follow, then closes as Access does.
Module Programm

    Sub Main(ByVal args As String())
        Dim access As New Microsoft.Office.Interop.Access.Application
        If args.Length > 0 Then access.OpenCurrentDatabase(args(0))

        Dim addIn As IDTExtensibility2 = CreateObject("SolteVio.BeispielComAddIn.AddInStarter")
        Dim custom As Array = New Object() {}
        addIn.OnConnection(access, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        addIn.OnStartupComplete(custom)

        For Each bar In access.CommandBars
            Console.WriteLine(bar.Name & ": " & String.Join(", ", bar.Controls.Select(Function(button) button.Caption)))
        Next
        For Each caption In args.Skip(1)
            For Each button In access.CommandBars.SelectMany(Function(bar) bar.Controls).Where(Function(control) control.Caption = caption)
                button.Execute()
            Next
        Next

        ' Access closes all the same when the add-in fails a call.
        For Each closing As Action In {Sub() addIn.OnBeginShutdown(custom), Sub() addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)}
            Try
                closing()
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        Next
    End Sub

End Module
