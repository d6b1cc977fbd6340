' Stand-in for the maker's database list (GaldeLio.Common5.Databases): the database server is a
' folder, named by the connection string's Data Source, and each database is a sub-folder of it.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls

Public Class DatabaseDescription

    <Flags>
    Public Enum DatabaseTypeEnum
        Myriad = 1
        LocalComputer = 2
        [Shared] = 4
    End Enum

    Public Property DBName As String
    Public Property DatabaseType As Integer = DatabaseTypeEnum.Myriad
    Public Property DatabaseSubType As Integer
    Public Property Description As String = ""
    Public Property Version As Single = 5
    Public Property LastAccessedDateTime As Date
    Public Property LastAccessedSoftware As String = ""

End Class

Public Class Databases

    Public Shared Function ReadAllDatabaseDescriptions(connectionString As String, databaseTypes As DatabaseDescription.DatabaseTypeEnum, timeoutSeconds As Integer, silentMode As Boolean) As List(Of DatabaseDescription)
        Dim server As String = New SqlConnectionStringBuilder(connectionString).DataSource
        If Not Directory.Exists(server) Then Return New List(Of DatabaseDescription)
        Return (From folder In Directory.GetDirectories(server)
                Order By folder
                Select New DatabaseDescription With {.DBName = Path.GetFileName(folder), .LastAccessedDateTime = Directory.GetLastAccessTimeUtc(folder)}).ToList()
    End Function

    Public Shared Function ReadDatabaseDescriptions(connection As SqlConnection, owner As Object, Optional silentMode As Boolean = False) As List(Of DatabaseDescription)
        Return ReadAllDatabaseDescriptions(connection.ConnectionString, DatabaseDescription.DatabaseTypeEnum.Myriad, connection.ConnectionTimeout, silentMode)
    End Function

End Class

Public Class SelectDatabaseParams
    Public Property SelectedDatabase As String = ""
    Public Property AllowEditing As Boolean
End Class

''' <summary>Plain stand-in for the maker's database chooser: a list of the server's databases.</summary>
Public Class SelectDatabaseWindow
    Inherits Window

    Public Shared Shadows Function Show(owner As FrameworkElement, connectionString As String, databaseTypes As DatabaseDescription.DatabaseTypeEnum, title As String, params As SelectDatabaseParams) As String
        Dim names = Databases.ReadAllDatabaseDescriptions(connectionString, databaseTypes, 10, True).Select(Function(d) d.DBName)
        params.SelectedDatabase = Choose(New SelectDatabaseWindow, owner, title, names, params.SelectedDatabase)
        Return params.SelectedDatabase
    End Function

    ''' <summary>Shows the names in the dialog; "" when the user chose none.</summary>
    Friend Shared Function Choose(dialog As Window, owner As FrameworkElement, title As String, names As IEnumerable(Of String), selected As String) As String
        Dim list As New ListBox With {.ItemsSource = names.ToList(), .SelectedItem = names.FirstOrDefault(Function(n) n = selected), .Height = 200}
        Dim ok As New Button With {.Content = "OK", .IsDefault = True}
        Dim panel As New StackPanel
        panel.Children.Add(list)
        panel.Children.Add(ok)
        With dialog
            .Title = title
            .Width = 300
            .SizeToContent = SizeToContent.Height
            .Owner = TryCast(owner, Window)
            .Content = panel
        End With
        AddHandler ok.Click, Sub() dialog.DialogResult = list.SelectedItem IsNot Nothing
        Return If(dialog.ShowDialog() = True, CStr(list.SelectedItem), "")
    End Function

End Class
