' Saves the shared ScheduleItems collection and the application volume to an XML file and reads
' them back. The root element is MyriadSimpleScheduler, holding a Volume element and a
' ScheduleItems list of Item elements. Write saves only media items and playlist items. ReadAsync
' checks each Item, keeps only those that pass, and replaces the collection with them. It then
' awaits ScheduleItems.ReadMediaItemsAsync and calls CheckForCollisions. Filename must be set
' before either method is called. Both methods return 0 on success and -1 on failure.
Imports System.IO
Imports System.Threading.Tasks
Imports System.Xml
Imports GaldeLio.MyriadDatabaseCore5
Imports System.Xml.Linq

Public Class AutoPlayerSettings
    ''' <summary>
    ''' ReadAsync sets this to the reason for a failure and empties it after a successful read;
    ''' Write does not touch it.
    ''' </summary>
    Friend mstrLastError As String = ""
    Private mstrFilename As String = ""
    Public Property Filename As String
        Get
            Return mstrFilename
        End Get
        Set(value As String)
            mstrFilename = value
        End Set
    End Property

    Public Function Write() As Integer

        EnterMethod()

        Dim nodSettings = New XElement("MyriadSimpleScheduler")
        ' The empty text content makes the element serialize with start and end tags even when it
        ' has no children.
        nodSettings.Add("")
        Dim nodScheduleItems = New XElement("ScheduleItems")
        nodScheduleItems.Add("")

        For Each Item As AutoPlayerItem In ScheduleItems
            ' Only the first entry of MediaItemIds is written, and ReadAsync reads back a single
            ' HDRef.
            If Item.Type = AutoPlayerItem.ItemTypeEnum.MediaItem Then
                Dim nodItem = New XElement("Item")

                Dim nodType = New XElement("Type")
                ' The enum is written as its number, which ReadAsync compares against the enum
                ' values.
                nodType.Add(Val(AutoPlayerItem.ItemTypeEnum.MediaItem))
                nodItem.Add(nodType)

                Dim nodMediaItemId = New XElement("HDRef")
                nodMediaItemId.Add(Item.MediaItemIds(0))
                nodItem.Add(nodMediaItemId)

                Dim nodSecondInHour = New XElement("SecondInHour")
                ' Hour and SecondInHour are stored separately; ReadAsync needs both to rebuild the
                ' start within the week.
                nodSecondInHour.Add(Item.StartTime.SecondInHour)
                nodItem.Add(nodSecondInHour)

                Dim nodStartType = New XElement("StartType")
                nodStartType.Add(Val(Item.StartTime.Type))
                nodItem.Add(nodStartType)

                Dim nodHour = New XElement("Hour")
                nodHour.Add(Item.StartTime.HourInWeek)
                nodItem.Add(nodHour)

                Dim nodIndex = New XElement("Index")
                nodIndex.Add(Item.StartTime.IndexInHour)
                nodItem.Add(nodIndex)

                Dim nodIsLocked = New XElement("IsLocked")
                ' The Boolean is written as text, and ReadAsync reads it back with CBool.
                nodIsLocked.Add(Item.IsLocked)
                nodItem.Add(nodIsLocked)


                nodScheduleItems.Add(nodItem)
            ElseIf Item.Type = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist Then
                Dim nodItem = New XElement("Item")

                Dim nodType = New XElement("Type")
                nodType.Add(Val(AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist))
                nodItem.Add(nodType)

                Dim nodSecondInHour = New XElement("SecondInHour")
                nodSecondInHour.Add(Item.StartTime.SecondInHour)
                nodItem.Add(nodSecondInHour)

                Dim nodStartType = New XElement("StartType")
                nodStartType.Add(Val(Item.StartTime.Type))
                nodItem.Add(nodStartType)

                Dim nodHour = New XElement("Hour")
                nodHour.Add(Item.StartTime.HourInWeek)
                nodItem.Add(nodHour)

                Dim nodIndex = New XElement("Index")
                nodIndex.Add(Item.StartTime.IndexInHour)
                nodItem.Add(nodIndex)

                Dim nodIsLocked = New XElement("IsLocked")
                nodIsLocked.Add(Item.IsLocked)
                nodItem.Add(nodIsLocked)

                Dim nodPlaylistFilename = New XElement("Filename")
                nodPlaylistFilename.Add(Item.PadFilename)
                nodItem.Add(nodPlaylistFilename)


                nodScheduleItems.Add(nodItem)

            End If

        Next

        Dim nodPlayerVolume As New XElement("Volume")
        nodPlayerVolume.Add(My.Application.Volume)
        nodSettings.Add(nodPlayerVolume)
        nodSettings.Add(nodScheduleItems)

        Try
            File.WriteAllText(mstrFilename, nodSettings.ToString)

            Write = 0
        Catch ex As Exception
            ' Static keeps this across calls and it starts at DateTime.MinValue, so the first
            ' failure always shows a message box. Every failure is logged, but a message box
            ' appears only when more than five minutes have passed since the last one.
            Static lastMessageTime As DateTime
            Append("Error: " & ex.Message, DebugMode.Normal, DebugIndent.None)
            If DateDiff(DateInterval.Minute, lastMessageTime, Now) > 5 Then
                MsgBox("There was a problem saving the schedule which was reported as:" & StrDup(2, Environment.NewLine) & ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.Title)
                lastMessageTime = Now
            End If
            Write = -1
        End Try
        ExitMethod()
    End Function


    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns -1 with mstrLastError set if the file cannot be loaded or lacks the expected root or
    ''' item list. Otherwise it returns 0 after rebuilding ScheduleItems.
    ''' </summary>
    Public Async Function ReadAsync() As Task(Of Integer)

        EnterMethod()

        Dim schedXmlDoc As New XmlDocument
        Try
            schedXmlDoc.Load(mstrFilename)
        Catch ex As Exception
            mstrLastError = ex.Message
            ExitMethod("Error: " & mstrLastError)
            Return -1
        End Try

        Dim nodSettings = schedXmlDoc.SelectSingleNode("MyriadSimpleScheduler")
        If nodSettings Is Nothing Then
            mstrLastError = "File is not a valid settings file."
            ExitMethod("Error: " & mstrLastError)
            Return -1
        End If

        nodSettings = schedXmlDoc.SelectSingleNode("MyriadSimpleScheduler/Volume")
        If nodSettings Is Nothing Then
            ' A missing Volume element means full volume; a present value is passed through Range
            ' with 0 and 100.
            My.Application.Volume = 100
        Else
            My.Application.Volume = Range(CInt(Val(nodSettings.InnerText)), 0, 100)
        End If
        Append("Read Volume:" & My.Application.Volume, DebugMode.Normal, DebugIndent.None)


        Dim nodScheduleItems = schedXmlDoc.SelectNodes("MyriadSimpleScheduler/ScheduleItems/Item")
        If nodScheduleItems Is Nothing Then
            mstrLastError = "File does not contain any items"
            ExitMethod("Error: " & mstrLastError)
            Return -1
        End If

        ' The current schedule is cleared only after the file, root and item list checks have
        ' passed, so an early failure leaves it intact.
        ScheduleItems.Clear()

        Dim bValidated As Boolean
        For Each nodScheduleItem As XmlNode In nodScheduleItems
            ' A missing element is not an error. Only an element that is present with a bad value
            ' rejects the item, apart from Type, which is required, and the HDRef or Filename that
            ' the type needs.
            bValidated = True
            Dim siItem As New AutoPlayerItem
            Dim nodItemProperty = nodScheduleItem.SelectSingleNode("HDRef")
            If nodItemProperty IsNot Nothing Then
                ' Val reads the leading number, so text that is not numeric gives 0 and rejects
                ' the item.
                If Val(nodItemProperty.InnerText) > 0 Then
                    siItem.MediaItemIds.Add(CInt(Val(nodItemProperty.InnerText)))
                Else
                    bValidated = False
                End If
            End If

            ' Hour must be read before SecondInHour because the HourInWeek setter discards minutes
            ' and seconds. For example, Hour 50 followed by SecondInHour 754 gives day 2 at
            ' 02:12:34.
            nodItemProperty = nodScheduleItem.SelectSingleNode("Hour")
            If nodItemProperty IsNot Nothing Then
                If Val(nodItemProperty.InnerText) >= 0 And Val(nodItemProperty.InnerText) <= (24 * 7 - 1) Then
                    siItem.StartTime.HourInWeek = CInt(Val(nodItemProperty.InnerText))
                Else
                    bValidated = False
                End If
            End If

            nodItemProperty = nodScheduleItem.SelectSingleNode("SecondInHour")
            If nodItemProperty IsNot Nothing Then
                ' This value is bounded by SecondsInWeek rather than by one hour, and anything
                ' past the hour carries into later hours through the SecondInHour setter.
                If Val(nodItemProperty.InnerText) >= 0 And Val(nodItemProperty.InnerText) < SecondsInWeek Then
                    siItem.StartTime.SecondInHour = Val(nodItemProperty.InnerText)
                Else
                    bValidated = False
                End If
            End If

            nodItemProperty = nodScheduleItem.SelectSingleNode("Index")
            If nodItemProperty IsNot Nothing Then
                If Val(nodItemProperty.InnerText) > 0 Then
                    siItem.StartTime.IndexInHour = Val(nodItemProperty.InnerText)
                Else
                    bValidated = False
                End If
            End If

            nodItemProperty = nodScheduleItem.SelectSingleNode("StartType")
            If nodItemProperty IsNot Nothing Then
                ' StartType is stored as the enum's number, so only 1 or 2 is accepted.
                Dim n As Double = Val(nodItemProperty.InnerText)
                If n = AutoPlayerItemTime.ItemStartType.PinToPrevious Then
                    siItem.StartTime.Type = AutoPlayerItemTime.ItemStartType.PinToPrevious
                ElseIf n = AutoPlayerItemTime.ItemStartType.Fixed Then
                    siItem.StartTime.Type = AutoPlayerItemTime.ItemStartType.Fixed
                Else
                    bValidated = False
                End If
            End If

            nodItemProperty = nodScheduleItem.SelectSingleNode("IsLocked")
            If nodItemProperty IsNot Nothing Then
                Try
                    ' CBool throws on text it cannot convert, and the item is then rejected.
                    siItem.IsLocked = CBool(nodItemProperty.InnerText)
                Catch ex As Exception
                    bValidated = False
                End Try
            End If

            ' Type is read last because the media branch needs the HDRef already gathered into
            ' MediaItemIds.
            nodItemProperty = nodScheduleItem.SelectSingleNode("Type")
            If nodItemProperty IsNot Nothing Then
                Dim n = Val(nodItemProperty.InnerText)
                If n = AutoPlayerItem.ItemTypeEnum.MediaItem Then
                    siItem.Type = AutoPlayerItem.ItemTypeEnum.MediaItem
                    ' Without an HDRef the item has no media to play, show or save.
                    If siItem.MediaItemIds.Count = 0 Then bValidated = False
                    For Each i As Integer In siItem.MediaItemIds
                        ' An id that the database cannot read rejects the item. A found item
                        ' without a length is kept with a 15-minute duration and placeholder title
                        ' and artist.
                        Dim itm = MyriadDatabase.Media.ReadItem(i, False)


                        If itm IsNot Nothing Then
                            If itm.MediaLength.HasLength Then
                                siItem.Duration = itm.MediaLength.Length
                                siItem.Title = itm.ItemTitle
                                siItem.Artist = itm.ArtistNames
                            Else
                                siItem.Duration = TimeSpan.FromMinutes(15)
                                siItem.Title = "(Media Item " & i & " not found)."
                                siItem.Artist = "Check Media Item."
                            End If

                        Else
                            bValidated = False
                        End If

                    Next

                ElseIf n = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist Then
                    siItem.Type = AutoPlayerItem.ItemTypeEnum.MediaItemPlaylist
                    siItem.Title = "Playlist: "
                    nodItemProperty = nodScheduleItem.SelectSingleNode("Filename")
                    If nodItemProperty IsNot Nothing Then
                        Try
                            If CheckFileExists(nodItemProperty.InnerText) Then
                                With My.Computer.FileSystem.GetFileInfo(nodItemProperty.InnerText)
                                    ' The title is the file name without its extension, in proper
                                    ' case, so "morning news.pad" gives "Playlist: Morning News".
                                    siItem.Title = siItem.Title & StrConv(Replace(.Name, .Extension, "", Compare:=CompareMethod.Binary), VbStrConv.ProperCase)
                                    siItem.PadFilename = nodItemProperty.InnerText
                                End With
                            Else
                                bValidated = False
                            End If
                        Catch ex As Exception
                            bValidated = False

                        End Try
                    Else
                        bValidated = False
                    End If
                Else
                    bValidated = False
                End If
            Else
                bValidated = False
            End If

            ' Rejected items are dropped without a message.
            If bValidated Then ScheduleItems.Add(siItem)
        Next

        ' Media details are loaded and collisions are checked only after every valid item has been
        ' added.
        Await ScheduleItems.ReadMediaItemsAsync

        ScheduleItems.CheckForCollisions

        mstrLastError = ""

        ExitMethod("OK")
        Return 0
    End Function


End Class
