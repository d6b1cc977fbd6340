Imports System.ComponentModel
Imports GaldeLio.MyriadPlayoutCore5
Imports Prism.Commands

''' <summary>
''' The DataContext of the settings window's tabs. The profile list, Edit Profiles and the playout
''' settings are the joined window's own, so its OK saves what the tabs edit. Startup holds the
''' debug log's settings, which the window applies on OK.
''' </summary>
Public Class AutoPlayerSettingsDataProvider
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Set by the window once it has loaded its settings. Every binding then re-reads.
    ''' </summary>
    Public Property SettingsWindow As AutoPlayerSettingsWindow
        Get
            Return _SettingsWindow
        End Get
        Set(value As AutoPlayerSettingsWindow)
            _SettingsWindow = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nothing))
        End Set
    End Property
    Private _SettingsWindow As AutoPlayerSettingsWindow

    Public ReadOnly Property ProfileList As List(Of ProfileDescription)
        Get
            Return _SettingsWindow?.ProfileList
        End Get
    End Property

    Public ReadOnly Property EditProfilesCommand As DelegateCommand
        Get
            Return _SettingsWindow?.EditProfilesCommand
        End Get
    End Property

    Public ReadOnly Property PlayoutSettings As PlayoutSettingsCore
        Get
            Return _SettingsWindow?.PlayoutSettings
        End Get
    End Property

    Public ReadOnly Property Startup As New StartupLogSettings

    ''' <summary>
    ''' The log types of the debug log, read when the window opens and applied by Save.
    ''' </summary>
    Public Class StartupLogSettings

        Private ReadOnly _DebugLog As New GlobalLogType(GetType(BRDebug), BRDebug.DebugMode)

        ''' <summary>
        ''' An array, so the grid neither adds nor deletes rows.
        ''' </summary>
        Public ReadOnly Property GlobalLogTypes As GlobalLogType() = {_DebugLog}

        Public Sub Save()
            BRDebug.DebugMode = _DebugLog.DebugMode
        End Sub

    End Class

    ''' <summary>
    ''' One row of the log types grid: the logger, the add-in (assembly) it belongs to and whether
    ''' it writes debug statements.
    ''' </summary>
    Public Class GlobalLogType

        Public Sub New(loggerType As Type, debugMode As modDebug.DebugMode)
            LoggerGuid = loggerType.GUID
            AddInName = loggerType.Assembly.GetName().Name
            LoggerName = loggerType.Name
            Me.DebugMode = debugMode
        End Sub

        Public Property LoggerGuid As Guid
        Public Property AddInName As String
        Public Property LoggerName As String
        Public Property DebugMode As modDebug.DebugMode

    End Class

End Class
