' Stand-in for Microsoft Access (Microsoft.Office.Interop.Access), which can't run here: an
' application with its command bars and at most one open database file.
Namespace Microsoft.Office.Interop.Access

    Public Class Application
        Public ReadOnly Name As String = "Microsoft Access"
        ''' <summary>
        ''' Starts empty here, unlike Access, which already holds its built-in bars.
        ''' </summary>
        Public ReadOnly CommandBars As New Microsoft.Office.Core.CommandBars
        Private databasePath As String

        Public Sub OpenCurrentDatabase(ByVal filepath As String)
            If Not System.IO.File.Exists(filepath) Then Throw New System.IO.FileNotFoundException("Die Datenbank wurde nicht gefunden.", filepath)
            databasePath = System.IO.Path.GetFullPath(filepath)
        End Sub

        Public Sub CloseCurrentDatabase()
            databasePath = Nothing
        End Sub

        Public Function CurrentDb() As Dao.Database
            If databasePath Is Nothing Then Return Nothing
            Return New Dao.Database(databasePath)
        End Function
    End Class

End Namespace

Namespace Microsoft.Office.Interop.Access.Dao

    Public Class Database
        Public ReadOnly Name As String

        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

End Namespace
