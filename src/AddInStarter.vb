Imports Access = Microsoft.Office.Interop.Access
Imports Office = Microsoft.Office.Core
Imports Extensibility
Imports System.Runtime.InteropServices


Public Class UnsichtbareKlasse
    Public Function Testfunktion() As String
        Return "Dieser Text kommt von der Testfunktion der COM-unsichtbaren Klasse"
    End Function
End Class
''' <summary>
''' Stellt die Klasse bereit, die in MSAccess geladen wird</summary>
<ComClass(), ComVisible(True)> _
Public Class AddInStarter
    Implements IDTExtensibility2

#Region "Private Felder und Klassen"

    ''' <summary>
    ''' Verweis auf die aktuelle MSACCESS-Instanz</summary>
    Dim accessApplication As Access.Application

    ''' <summary>Hält die Property für die WithEvents-Vereinbarung</summary>
    Private WithEvents _testFunktionCommandBarButton As Microsoft.Office.Core.CommandBarButton
    ''' <summary>Hält die Property für die WithEvents-Vereinbarung</summary>
    Private WithEvents _dataBaseInfoCommandBarButton As Microsoft.Office.Core.CommandBarButton

    ''' <summary>
    ''' Verweis auf den Schaltflächendruck im Add-in-Symbolleistenpulldown</summary>
    Private ReadOnly Property testFunktionCommandBarButton() As Microsoft.Office.Core.CommandBarButton
        Get
            Return _testFunktionCommandBarButton
        End Get
    End Property

    ''' <summary>
    ''' Verweis auf den Schaltflächendruck im Add-in-Symbolleistenpulldown</summary>
    Private ReadOnly Property dataBaseInfoCommandBarButton() As Microsoft.Office.Core.CommandBarButton
        Get
            Return _dataBaseInfoCommandBarButton
        End Get
    End Property
#End Region

#Region "Implementierung IDTExtensibility2"


    ''' <summary>
    ''' Wird ausgelöst, sobald ein Add-In entladen wird.</summary>
    Protected Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        ' OnDisconnection is empty, so the Access reference is released only here.
        Dispose()
    End Sub

    ''' <summary>
    ''' Wird ausgelöst, wenn das Add-In aktualisiert wurde.</summary>
    Protected Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub

    ''' <summary>
    ''' Wird ausgelöst, sobald der Host vollständig geladen wurde, wenn dieses Add-In geladen wurde.</summary>
    Protected Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        ' AndAlso skips reading CurrentDb when no Access instance is connected. The toolbar is
        ' only added when a database is open at startup.
        If Not accessApplication Is Nothing AndAlso _
        Not accessApplication.CurrentDb Is Nothing Then
            addCommandBars()
        End If
    End Sub

    ''' <summary>
    ''' Wird ausgelöst, wenn das Add-In entladen ist.</summary>
    Protected Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
    End Sub

    ''' <summary>
    ''' Wird ausgelöst, wenn das Add-In geladen werden muss.
    ''' </summary>
    Protected Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        ' For any other host the field stays Nothing. Then no toolbar is added and Dispose does
        ' nothing.
        If TypeOf application Is Access.Application Then
            accessApplication = application
        End If
    End Sub

#End Region

#Region "Dispose"

    ''' <summary>
    ''' MSAccess-Referenz und COM-Objekt freigeben</summary>
    Protected Sub Dispose()
        ' Forces a collection and waits for finalizers so that wrappers no longer referenced, such
        ' as the local command bar, release their COM references before the Access reference
        ' itself is released.
        GC.Collect()
        GC.WaitForPendingFinalizers()

        If Not accessApplication Is Nothing Then
            ' Name is read here, while the Access reference is still valid, before it is released.
            MsgBox(accessApplication.Name & " wird geschlossen")
            Try
                ' Try/Finally clears the field even if the release throws, so a second call skips
                ' this block.
                Marshal.ReleaseComObject(accessApplication)
            Finally
                accessApplication = Nothing
            End Try
        End If

    End Sub
#End Region

#Region "Test-Funktionen"
    ''' <summary>
    ''' Testfunktion zu Testzwecken</summary>
    ''' <returns>Zur Demonstration Text</returns>
    Public Function Testfunktion() As String
        Return "Dieser Text kommt von der Testfunktion"
    End Function

#End Region

#Region "Commandbars"

    ''' <summary>
    ''' neues Pulldown-Menü erzeugen</summary>
    Private Sub addCommandBars()
        Dim objNewCommandBar As Office.CommandBar
        ' Temporary:=True means Access does not save the toolbar, so it is rebuilt on every
        ' startup.
        objNewCommandBar = accessApplication.CommandBars.Add( _
                                Name:="BeispielComAddInMenue", _
                                Position:=Office.MsoBarPosition.msoBarTop, _
                                MenuBar:=Office.MsoBarType.msoBarTypeNormal, _
                                Temporary:=True)
        ' The button is stored in the WithEvents field, not a local variable. That keeps the
        ' wrapper alive and the Click handler hooked up. With Before omitted the button is
        ' appended, and the final True marks it temporary.
        _testFunktionCommandBarButton = objNewCommandBar.Controls.Add(Office.MsoControlType.msoControlButton, 1, , , True)
        With testFunktionCommandBarButton
            .Style = Office.MsoButtonStyle.msoButtonCaption
            .Caption = "Test"
            .TooltipText = "Startet die Add-In-Funktion Testfunktion"
        End With

        _dataBaseInfoCommandBarButton = objNewCommandBar.Controls.Add(Office.MsoControlType.msoControlButton, 1, , , True)
        With dataBaseInfoCommandBarButton
            .Style = Office.MsoButtonStyle.msoButtonCaption
            .Caption = "Currentdb.Name"
            .TooltipText = "Zeigt den Namen der geöffnenten DB an."
        End With

        objNewCommandBar.Visible = True
        ' This only drops the local reference. The toolbar remains in Access.
        objNewCommandBar = Nothing
    End Sub

    ''' <summary>
    ''' Aktion bei Klick eines Commandbar-Steuerelements</summary>
    ''' <param name="ctrl">das Stuerelement das die Aktion ausgelöst hat</param>
    Private Sub testFunktionCommandBarButton_Click(ByVal ctrl As Microsoft.Office.Core.CommandBarButton, ByRef cancelDefault As Boolean) Handles _testFunktionCommandBarButton.Click
        ' Calls this class's Testfunktion, not the one in UnsichtbareKlasse.
        MsgBox(Testfunktion)
    End Sub

    ''' <summary>
    ''' Aktion bei Klick eines Commandbar-Steuerelements</summary>
    ''' <param name="ctrl">das Stuerelement das die Aktion ausgelöst hat</param>
    Private Sub dataBaseInfoCommandBarButton_Click(ByVal ctrl As Microsoft.Office.Core.CommandBarButton, ByRef cancelDefault As Boolean) Handles _dataBaseInfoCommandBarButton.Click
        ' Achtung: currentdb ist von den Eigenschaften abhängig in denen die
        ' Funktionsaufrufe erfolgen
        Dim currentDatabase = accessApplication.CurrentDb
        If Not currentDatabase Is Nothing Then
            MsgBox(currentDatabase.Name)
        End If
    End Sub

#End Region

End Class
