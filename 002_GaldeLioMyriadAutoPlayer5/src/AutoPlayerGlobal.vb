' Holds process-wide references to the database, shared and playout settings, media engine and
' local player, schedule items and auto-player engine; each property is Nothing until assigned.
Imports GaldeLio.MyriadDatabaseCore5
Imports GaldeLio.MyriadPlayoutCore5
Imports GaldeLio.MyriadMediaEngineCore5

Public Module AutoPlayerGlobal
    Property MyriadDatabase As MyriadDatabase
    Property MyriadSharedSettings As SharedSettings
    Property MyriadPlayoutSettings As PlayoutSettingsCore
    Property MyriadMediaEngine As MediaEngine
    Property MediaPlayer As MediaPlayerLocal
    Property MediaEngineSettings As MediaEngineSettings
    Property ScheduleItems As AutoPlayerItemCollection
    Property AutoPlayerEngine As AutoPlayerEngine

End Module
