Public Class AddInStarterTests
    Implements IDisposable

    ''' <summary>
    ''' The same empty array goes ByRef into every add-in call of a test, so the add-in may replace
    ''' it between calls.
    ''' </summary>
    Private custom As Array = New Object() {}
    ''' <summary>
    ''' Stays Nothing unless AccessWithDatabase ran, and then Dispose deletes nothing.
    ''' </summary>
    Private database As String

    ''' <summary>Loads the add-in as Access does: by its ProgId, then connection and startup.</summary>
    Private Function Load(ByVal host As Object) As IDTExtensibility2
        Dim addIn As IDTExtensibility2 = CreateObject("SolteVio.BeispielComAddIn.AddInStarter")
        addIn.OnConnection(host, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        addIn.OnStartupComplete(custom)
        Return addIn
    End Function

    Private Function AccessWithDatabase() As Microsoft.Office.Interop.Access.Application
        Dim access As New Microsoft.Office.Interop.Access.Application
        ' GetTempFileName creates an empty file, which OpenCurrentDatabase needs because it throws
        ' for a missing file; the full path it returns is what the database button is expected to
        ' show.
        database = IO.Path.GetTempFileName()
        access.OpenCurrentDatabase(database)
        Return access
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If database IsNot Nothing Then IO.File.Delete(database)
    End Sub

    ''' <summary>Runs the action and returns the texts of the message boxes that it shows, each closed
    ''' by a timer that ticks inside the message box's loop.</summary>
    Private Function Shown(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        ' A Forms timer ticks only while this thread pumps messages, which the message box's modal
        ' loop does; an action that shows no box gets no tick and an empty list.
        Using timer As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    ' ToList copies the forms first, because Close removes a form from OpenForms
                    ' during the loop.
                    For Each box In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
                        ' The text comes from a non-public field by reflection, so this works only
                        ' where the box is a Form with a field of that name; otherwise GetField
                        ' gives Nothing and GetValue throws.
                        texts.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                        box.Close()
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return texts
    End Function

    ''' <summary>Clicks the button of the add-in's toolbar that has the caption.</summary>
    Private Function Click(ByVal access As Microsoft.Office.Interop.Access.Application, ByVal caption As String) As List(Of String)
        ' Fails the test if the toolbar is missing (the indexer throws) or if no button or more
        ' than one has the caption (Single throws).
        Return Shown(Sub() access.CommandBars("BeispielComAddInMenue").Controls.Single(Function(button) button.Caption = caption).Execute())
    End Function

    <Fact>
    Public Sub StartupWithDatabaseAddsToolbar()
        Dim access = AccessWithDatabase()
        Load(access)

        Dim bar = access.CommandBars("BeispielComAddInMenue")
        Assert.True(bar.Visible)
        Assert.Equal(MsoBarPosition.msoBarTop, bar.Position)
        ' Buttons are compared in the order in which the add-in added them.
        Assert.Equal({"Test", "Currentdb.Name"}, bar.Controls.Select(Function(button) button.Caption))
        Assert.Equal({"Startet die Add-In-Funktion Testfunktion", "Zeigt den Namen der geöffnenten DB an."}, bar.Controls.Select(Function(button) button.TooltipText))
        Assert.All(bar.Controls, Sub(button) Assert.Equal(MsoButtonStyle.msoButtonCaption, button.Style))
    End Sub

    <Fact>
    Public Sub NoToolbarWithoutDatabaseOrAccess()
        Dim access As New Microsoft.Office.Interop.Access.Application
        Load(access)
        Assert.Empty(access.CommandBars)

        ' A plain Object as host must still load, and its shutdown is expected to show nothing.
        Dim otherHost = Load(New Object)
        Assert.Empty(Shown(Sub() otherHost.OnBeginShutdown(custom)))
    End Sub

    <Fact>
    Public Sub TestButtonShowsTestfunktion()
        Dim access = AccessWithDatabase()
        Load(access)
        Assert.Equal({"Dieser Text kommt von der Testfunktion"}, Click(access, "Test"))
    End Sub

    <Fact>
    Public Sub DatabaseButtonShowsFullPath()
        Dim access = AccessWithDatabase()
        Load(access)
        Assert.Equal({database}, Click(access, "Currentdb.Name"))

        access.CloseCurrentDatabase()
        Assert.Empty(Click(access, "Currentdb.Name"))
    End Sub

    <Fact>
    Public Sub ShutdownSaysAccessClosesOnce()
        Dim addIn = Load(AccessWithDatabase())
        ' Under Mono, Marshal.ReleaseComObject refuses the stand-in after the message has shown.
        Dim shutdown As Action = Sub()
                                     Try
                                         addIn.OnBeginShutdown(custom)
                                     Catch ex As ArgumentException
                                     End Try
                                 End Sub
        Assert.Equal({"Microsoft Access wird geschlossen"}, Shown(shutdown))
        ' A second shutdown shows nothing, so the closing message appears once per load.
        Assert.Empty(Shown(shutdown))
    End Sub

    <Fact>
    Public Sub TestfunktionenAreCallable()
        Dim addIn As Object = CreateObject("SolteVio.BeispielComAddIn.AddInStarter")
        ' Declared As Object, so Testfunktion is called late-bound, outside IDTExtensibility2.
        Assert.Equal("Dieser Text kommt von der Testfunktion", addIn.Testfunktion())
        ' Created with New, not through COM.
        Assert.Equal("Dieser Text kommt von der Testfunktion der COM-unsichtbaren Klasse", New UnsichtbareKlasse().Testfunktion())
    End Sub

End Class
