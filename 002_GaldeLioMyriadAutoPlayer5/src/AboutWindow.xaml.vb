Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports GaldeLio.Common5.Metrics
Imports Prism.Commands


Friend Class AboutWindow
    Private ReadOnly _WindowWatcher As WindowWatcher
    Private _AdditionalLicenseTextFilename As String
    Public Sub New()
        MyBase.New()
        Me._WindowWatcher = New WindowWatcher(Me)
        ' InitializeComponent() call is required for each control.
        InitializeComponent()
    End Sub

    Private Sub OkButton_Click(sender As Object, e As Windows.RoutedEventArgs) Handles OkButton.Click
        ' The watcher is told before DialogResult is set, because setting DialogResult to True
        ' closes the dialog and ends ShowDialog.
        Me._WindowWatcher.UserClickedOk()
        Me.DialogResult = True
    End Sub


    Public Function GetInformationalVersion(myAssembly As Assembly) As String

        ' Reads ProductVersion from the version resource of the file at the assembly's Location,
        ' not from the loaded assembly's attributes.
        Return FileVersionInfo.GetVersionInfo(myAssembly.Location).ProductVersion

    End Function

    Private Sub AboutWindow_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        Dim strTitle As String

        If My.Application.Info.Title <> "" Then
            strTitle = My.Application.Info.Title
        Else
            strTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Title = String.Format("About {0}", strTitle)

        Me.productnameTextBlock.Text = My.Application.Info.ProductName

        Dim oMainExeVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location)
        Dim strVersionNumber As String = oMainExeVersionInfo.FileVersion

        Dim strInformationalVersion = GetInformationalVersion(Application.ResourceAssembly)
        If strInformationalVersion <= "" Then
            strInformationalVersion = My.Application.Info.Version.ToString
        End If

        Me.versionTextBlock.Text = $"Version {strInformationalVersion} (v{strVersionNumber})"

        ' Convert FileVersion String to equivalent DateTime 
        ' e.g. filename.FileVersion = "1.0.1.165" 
        ' 
        ' This code requires 4 dotted values in the version number and
        ' sets the Build Number to the YYDDD portion of the version, and
        ' the revision to the HHMM (24-hexademial)

        If oMainExeVersionInfo.FileBuildPart > 17000 Then

            ' Worked example: build 17045 splits into 17, added to 2000 for the year, and 45,
            ' which after the one-based correction is the 45th day of that year; revision 1430
            ' then adds 14 hours and 30 minutes. Builds of 17000 or less clear the text instead.
            Dim BuildSegement As Integer = oMainExeVersionInfo.FileBuildPart
            Dim RevisionSegement As Integer = oMainExeVersionInfo.FilePrivatePart

            ' Any exception while building the date is swallowed, leaving builtTextBlock as it
            ' was.
            Try

                ' Create Date 
                Dim FileVersionDate As Date = New Date(2000 + BuildSegement \ 1000, 1, 1)
                ' Add Build Number 
                FileVersionDate = FileVersionDate.AddDays(BuildSegement Mod 1000)
                ' Make 1 based 
                FileVersionDate = FileVersionDate.AddDays(-1)
                ' Add Revision (HHMM) 
                FileVersionDate = FileVersionDate.AddHours(RevisionSegement \ 100)
                Dim built As Date = FileVersionDate.AddMinutes(RevisionSegement Mod 100)

                Me.builtTextBlock.Text = $"(Built: {built.ToString("F")} GMT)"

            Catch ex As Exception

            End Try
        Else
            builtTextBlock.Text = ""
        End If

        Me.copyrightTextBlock.Text = My.Application.Info.Copyright
        Me.companyTextBlock.Text = My.Application.Info.CompanyName
        Me.descriptionTextBlock.Text = My.Application.Info.Description

        Me._AdditionalLicenseTextFilename = Path.Combine(My.Application.Info.DirectoryPath, "License.txt")
        ' The path is kept in the field so LicenseHyperLink_Click opens the same file whose
        ' existence decided the link's visibility.
        AdditionaLicenseTextBlock.Visibility = If(File.Exists(Me._AdditionalLicenseTextFilename), Windows.Visibility.Visible, Windows.Visibility.Collapsed)

    End Sub
    Public Shared Property DisplayCommand As New DelegateCommand(Of Window)(AddressOf ExecuteDisplay)
    Public Shared Sub ExecuteDisplay(owner As Window)
        ' Setting Owner ties the modal dialog to the calling window; ShowDialog blocks until the
        ' dialog closes, for example after OK sets DialogResult.
        Dim aboutDialog = New AboutWindow() With {.Owner = owner}
        aboutDialog.ShowDialog()
        aboutDialog.Close()
    End Sub

    Private Sub LicenseHyperLink_Click(sender As Object, e As Windows.RoutedEventArgs) Handles LicenseHyperLink.Click
        Me._WindowWatcher.TrackEvent("LicenseHyperLink")
        Try
            System.Diagnostics.Process.Start(Me._AdditionalLicenseTextFilename)
        Catch ex As Exception

        End Try
    End Sub
End Class
