Imports GaldeLio.MyriadDatabaseCore5
Imports GaldeLio.MyriadPlayoutCore5
Imports GaldeLio.MyriadMediaEngineCore5

''' <summary>
''' Process-wide shared state. Each property stays Nothing until something assigns it, so any code
''' that reads one relies on startup having set it first.
''' </summary>
Public Class AutoPlayerGlobal
    Shared Property MyriadDatabase As MyriadDatabase
    Shared Property MyriadSharedSettings As SharedSettings
    Shared Property MyriadPlayoutSettings As PlayoutSettingsCore
    Shared Property MyriadMediaEngine As MediaEngine
    Shared Property MediaPlayer As MediaPlayerLocal
    Shared Property MediaEngineSettings As MediaEngineSettings
    Shared Property ScheduleItems As AutoPlayerItemCollection
    Shared Property AutoPlayerEngine As AutoPlayerEngine

End Class
