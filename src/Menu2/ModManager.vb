' Loads appearance presets from INI files in a folder into Entries, and lets each preset dress a
' ped with attached props and colour tints and then undo it. ScanDirectory and ImportDirectory
' walk the folder. LoadConfig turns one file into a ModEntry with its prop and colour groups and
' records the file's name in ProcessedNames, which ScanDirectory consults before handing a file
' on; WriteConfig stores an entry's fields back to the same settings. AttachProps and DetachProps
' share the static CurrentPedModel: when the target is the player's ped, AttachProps stores the
' player's model there before switching, and DetachProps streams that model and switches back, so
' a DetachProps relies on an earlier matching AttachProps. A blank title, or the default title
' that CreateDefaultFile seeds into a new file, marks the default preset, which ScanDirectory with
' overwrite set creates when none is loaded.
Imports System.IO

Namespace Menu2
    Partial Public Class ModManager
        ''' <summary>
        ''' Presets in load order. LoadConfig and ImportDirectory give each new entry an Index of
        ''' Entries.Count + 1 before adding it, so Index is 1-based and matches the entry's position
        ''' as long as nothing is removed. FindByKey and FindByName scan this list from the front
        ''' and return the first match.
        ''' </summary>
        Public Entries As List(Of ModEntry)
        ''' <summary>
        ''' Shared by every ModManager and ModEntry. The constructor sets it from the player's ped,
        ''' falling back to DefaultPedModel, and AttachProps overwrites it with the player's model
        ''' just before switching the player, so DetachProps can switch back to it.
        ''' </summary>
        Private Shared CurrentPedModel As GTA.Model
        Private Shared AltModel1 As GTA.Model
        Private Shared DefaultPedModel As GTA.Model
        Private Shared AltModel2 As GTA.Model
        ''' <summary>
        ''' File names that LoadConfig accepted; a file is added only after it passes the validity
        ''' check. ScanDirectory tests each candidate against this list before handing the file on,
        ''' so a name appears here only once it has loaded.
        ''' </summary>
        Public ProcessedNames As List(Of String)

        ''' <summary>
        ''' Builds three reference models from looked-up names, then reads the model of the player's
        ''' current ped. If that model matches none of the three by handle, CurrentPedModel falls
        ''' back to DefaultPedModel, so later restores in DetachProps always aim at one of the three
        ''' known models.
        ''' </summary>
        Public Sub New()
            Diagnostics2.iad(Diagnostics2.hzj)
            Diagnostics2.iad(Diagnostics2.hzk)
            Entries = New List(Of ModEntry)
            ProcessedNames = New List(Of String)
            AltModel1 = New GTA.Model(HashLookup.iaj(22740, HashLookup.iag))
            ModelUnloader.iuc(AltModel1, ModelUnloader.iua)
            DefaultPedModel = New GTA.Model(HashLookup.iaj(22812, HashLookup.iag))
            ModelUnloader.iuc(DefaultPedModel, ModelUnloader.iua)
            AltModel2 = New GTA.Model(HashLookup.iaj(22882, HashLookup.iag))
            ModelUnloader.iuc(AltModel2, ModelUnloader.iua)
            CurrentPedModel = ModelLoader2.ivv(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelLoader2.ivt)
            ' Each comparison uses ModelHandles.ivx on both sides, so a match means equal handles.
            ' Example: if the player's ped uses AltModel2, the third test is false, the whole And
            ' is false, and the player's own model is kept. An unknown model makes all three tests
            ' true and swaps in DefaultPedModel.
            If ModelHandles.ivx(CurrentPedModel, ModelHandles.ivw) <> ModelHandles.ivx(AltModel1, ModelHandles.ivw) AndAlso ModelHandles.ivx(CurrentPedModel, ModelHandles.ivw) <> ModelHandles.ivx(DefaultPedModel, ModelHandles.ivw) AndAlso ModelHandles.ivx(CurrentPedModel, ModelHandles.ivw) <> ModelHandles.ivx(AltModel2, ModelHandles.ivw) Then
                CurrentPedModel = DefaultPedModel
            End If
        End Sub

        ''' <summary>
        ''' Only acts when ActionRunner.kin reports false for the entry. Then the item's border and
        ''' text take the same colour, and the item is passed on to FileWriterHelper together with a
        ''' value derived from the item joined to a fixed string. The item is ByRef, so the colour
        ''' changes reach the caller's variable.
        ''' </summary>
        Public Sub Populate(entry As ModEntry, ByRef item As Global.Menu.ScriptHost.MenuItem)
            If Not ActionRunner.kin(entry, ActionRunner.khx) Then
                item.BorderColor = ColorFactory.iet(ColorFactory.iep)
                item.TextColor = ColorFactory.iet(ColorFactory.iep)
                Dim current As Global.Menu.ScriptHost.MenuItem = item
                FileWriterHelper.idc(current, BlipFactory.iei(Converter.idx(current, Converter.idq), HashLookup.iaj(49172, HashLookup.iag), BlipFactory.ieh), FileWriterHelper.icu)
            End If
        End Sub

        ''' <summary>
        ''' Returns the first entry whose HotKey equals key, or Nothing when none does. HotKey is
        ''' left at Keys.None unless the file supplies one, so a lookup for Keys.None matches the
        ''' first entry without a hotkey.
        ''' </summary>
        Public Function FindByKey(key As System.Windows.Forms.Keys) As ModEntry
            For Each entry As ModEntry In Entries
                If entry.HotKey = key Then
                    Return entry
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Compares each entry's FilePath with name through NativeInput.ibh, where a result of 0
        ''' counts as a match, and returns the first hit or Nothing. Entries start with FilePath "",
        ''' and LoadConfig and ImportDirectory set it to the file they came from, so name must be
        ''' given in that same form.
        ''' </summary>
        Public Function FindByName(name As String) As ModEntry
            For Each entry As ModEntry In Entries
                If NativeInput.ibh(Converter.idx(entry.FilePath, Converter.idd), Converter.idx(name, Converter.idd), False, NativeInput.ibg) = 0 Then
                    Return entry
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Creates a new preset file in folder and appends its path to files, which is ByRef so the
        ''' caller's list grows. The folder gets a directory separator appended only if OptionReader
        ''' reports none at its end, which avoids a doubled separator. The file name comes from
        ''' pattern with two looked-up strings passed to FileFilters.
        ''' </summary>
        Friend Sub CreateDefaultFile(folder As String, pattern As String, ByRef files As List(Of String))
            Dim filePath As String = folder
            If Not OptionReader.irm(filePath, CharFormat.kbi(Path.DirectorySeparatorChar, CharFormat.kbh), OptionReader.irh) Then
                filePath = BlipFactory.iei(filePath, CharFormat.kbi(Path.DirectorySeparatorChar, CharFormat.kbh), BlipFactory.ieh)
            End If
            filePath = BlipFactory.iei(filePath, FileFilters.iqk(pattern, HashLookup.iaj(45410, HashLookup.iag), HashLookup.iaj(49212, HashLookup.iag), FileFilters.iqj), BlipFactory.ieh)
            ' Opening a StreamWriter creates the file, or truncates an existing one of the same
            ' name, before anything is written.
            Dim writer As New StreamWriter(filePath)
            FileWriterHelper.idc(writer, HashLookup.iaj(49248, HashLookup.iag), FileWriterHelper.icm)
            MessageSender.icf(writer, MessageSender.ibr)
            MessageSender.icf(writer, MessageSender.ibs)
            ' The writer steps above run before the IniFile is opened on the same path, so keep
            ' them first. The four reads below pass True and throw away their results, so they are
            ' made only for what they do to the file. The title read uses the default-title string
            ' that LoadConfig and IsDefaultTitle later recognise, and the fourth setting is the
            ' one LoadConfig reads into Locked.
            Dim ini As New IniStorage.IniFile(filePath, "")
            FileQuery.iba(ini, HashLookup.iaj(49270, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), HashLookup.iaj(49282, HashLookup.iag), True, FileQuery.iaz)
            FileQuery.iba(ini, HashLookup.iaj(49338, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), HashLookup.iaj(49352, HashLookup.iag), True, FileQuery.iaz)
            FileQuery.iba(ini, HashLookup.iaj(17660, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), HashLookup.iaj(2220, HashLookup.iag), True, FileQuery.iaz)
            IniValues.joc(ini, HashLookup.iaj(49368, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), False, True, IniValues.job)
            ' Callers use files(files.Count - 1) to reach the new file, so the Add has to stay
            ' last.
            files.Add(filePath)
        End Sub

        ''' <summary>
        ''' Makes sure the folder exists, lists files that match pattern, and hands each one not yet
        ''' in ProcessedNames to FileWriterHelper. With overwrite set it also ensures a default
        ''' preset. Example: an empty folder sets hasDefault at once and creates one file, which the
        ''' loop then handles. A folder with three files whose entries all carry real titles reaches
        ''' the end with hasDefault false, so a fourth default file is created and handled.
        ''' </summary>
        Public Sub ScanDirectory(folder As String, pattern As String, kind As String, Optional overwrite As Boolean = True, Optional searchOption As SearchOption = SearchOption.TopDirectoryOnly)
            Try
                If Not PathChecks.iqg(folder, PathChecks.ipy) Then
                    DirectoryTools.jnk(folder, DirectoryTools.jnj)
                End If
                Dim dirInfo As New DirectoryInfo(folder)
                Dim files As New List(Of String)
                Dim foundFiles As FileInfo() = DirectorySearch.idz(dirInfo, pattern, searchOption, DirectorySearch.idy)
                For Each fileItem As FileInfo In foundFiles
                    ' Only the converted path of each FileInfo is kept, so the list can later take
                    ' the plain path that CreateDefaultFile appends.
                    files.Add(Converter.idx(fileItem, Converter.ide))
                Next
                Dim hasDefault As Boolean = False
                ' With overwrite set and nothing found, a default file is created before the loop,
                ' so it is handled like any scanned file, and hasDefault stops a second one being
                ' made afterwards.
                If overwrite AndAlso files.Count = 0 Then
                    hasDefault = True
                    FileScanner.kkl(Me, folder, pattern, files, FileScanner.kkk)
                End If
                ScriptHelpers.jya(ScriptHelpers.jxx)
                For Each fileName As String In files
                    ' Each file has its own Try, so one bad file is logged and shown to the player
                    ' while the rest of the folder still loads.
                    Try
                        Timing.kkn(250, Timing.kkm)
                        ' The key tested here is built from folder and the file's name, while
                        ' LoadConfig stores only the name from PathHelper. The membership test
                        ' depends on both sides producing the same text.
                        If Not ProcessedNames.Contains(BlipFactory.iei(folder, PathHelper.jro(fileName, PathHelper.jrm), BlipFactory.ieh)) Then
                            FileWriterHelper.idc(Me, fileName, FileWriterHelper.icv)
                        End If
                    Catch ex As Exception
                        ErrorLogger2.jru(BlipFactory.iei(HashLookup.iaj(49432, HashLookup.iag), Converter.idx(ex, Converter.idi), BlipFactory.ieh), ErrorLogger2.jrt)
                        HelpMessenger.inv(BlipFactory.iei(HashLookup.iaj(49432, HashLookup.iag), Converter.idx(ex, Converter.idi), BlipFactory.ieh), HelpMessenger.ino)
                    End Try
                Next
                If overwrite Then
                    ' Having no empty folder is not enough: the loaded entries are also checked,
                    ' and any entry whose title is blank or equals the default-title string counts
                    ' as the default. This is the same test IsDefaultTitle applies.
                    If Not hasDefault Then
                        For Each entry As ModEntry In Entries
                            If NativeInput.ibh(DirectCast(entry.Title, String), "", False, NativeInput.ibg) = 0 OrElse NativeInput.ibh(DirectCast(entry.Title, String), HashLookup.iaj(49352, HashLookup.iag), False, NativeInput.ibg) = 0 Then
                                hasDefault = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not hasDefault Then
                        FileScanner.kkl(Me, folder, pattern, files, FileScanner.kkk)
                        ' Relies on the call above having appended the new file's path to files,
                        ' so the last item is the new file.
                        FileWriterHelper.idc(Me, files(files.Count - 1), FileWriterHelper.icv)
                    End If
                End If
            Catch ex As Exception
                ErrorLogger2.jru(BlipFactory.iei(HashLookup.iaj(49432, HashLookup.iag), Converter.idx(ex, Converter.idi), BlipFactory.ieh), ErrorLogger2.jrt)
                HelpMessenger.inv(BlipFactory.iei(HashLookup.iaj(49432, HashLookup.iag), Converter.idx(ex, Converter.idi), BlipFactory.ieh), HelpMessenger.ino)
            End Try
        End Sub

        ''' <summary>
        ''' Turns one INI file into a ModEntry. It reads the title, migrates an older layout if the
        ''' title is missing, and gives up quietly on an invalid file. It then records the file,
        ''' fills the entry's top-level settings, and reads up to 99 prop groups and 99 colour
        ''' groups, each numbered from 1. The entry is added to Entries before most settings are
        ''' read, so an exception part-way through leaves a partly filled entry in the list.
        ''' </summary>
        Public Sub LoadConfig(filePath As String)
            Dim ini As New IniStorage.IniFile(filePath, "")
            Dim title As String = FileQuery.iba(ini, HashLookup.iaj(49338, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), "", True, FileQuery.iaz)
            ' When the title is empty, it is looked for under a second section and key pair. If
            ' found there, it is copied into both the title and description settings and the
            ' hotkey setting is seeded, so the file takes the current layout on its next load.
            If NativeInput.ibh(title, "", False, NativeInput.ibg) = 0 Then
                title = FileQuery.iba(ini, HashLookup.iaj(49478, HashLookup.iag), HashLookup.iaj(49490, HashLookup.iag), "", False, FileQuery.iaz)
                If NativeInput.ibh(title, "", False, NativeInput.ibg) <> 0 Then
                    IniWriter.ibk(ini, HashLookup.iaj(49338, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), title, IniWriter.ibi)
                    IniWriter.ibk(ini, HashLookup.iaj(49270, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), title, IniWriter.ibi)
                    FileQuery.iba(ini, HashLookup.iaj(17660, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), HashLookup.iaj(2220, HashLookup.iag), True, FileQuery.iaz)
                End If
            End If
            ' A file is valid only with a non-empty title, a non-empty description, and a hotkey
            ' setting whose text differs from the default passed in. A missing hotkey reads back
            ' as that default, compares equal, and fails the check.
            Dim isValid As Boolean = NativeInput.ibh(title, "", False, NativeInput.ibg) <> 0 AndAlso NativeInput.ibh(FileQuery.iba(ini, HashLookup.iaj(17660, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), HashLookup.iaj(49518, HashLookup.iag), False, FileQuery.iaz), HashLookup.iaj(49518, HashLookup.iag), False, NativeInput.ibg) <> 0 AndAlso NativeInput.ibh(FileQuery.iba(ini, HashLookup.iaj(49270, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), "", False, FileQuery.iaz), "", False, NativeInput.ibg) <> 0
            If Not isValid Then
                Return
            End If
            ProcessedNames.Add(PathHelper.jro(filePath, PathHelper.jrm))
            ' The default-title string that CreateDefaultFile seeds is turned into "", so a
            ' default preset always has an empty Title. IsDefaultTitle and ScanDirectory accept
            ' either form.
            If NativeInput.ibh(title, HashLookup.iaj(49352, HashLookup.iag), False, NativeInput.ibg) = 0 Then
                title = ""
            End If
            ' The description default is a prefix joined with the entry's coming 1-based number,
            ' for example the prefix plus "3" for the third entry. The validity check has already
            ' required a description, so the stored one is what is read here.
            Dim entry As New ModEntry(title, FileQuery.iba(ini, HashLookup.iaj(49270, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49544, HashLookup.iag), HashLookup.iaj(Entries.Count + 1, HashLookup.iah), BlipFactory.ieh), True, FileQuery.iaz), Entries.Count + 1)
            entry.Config = ini
            entry.Parent = Me
            entry.Index = Entries.Count + 1
            Entries.Add(entry)
            entry.FilePath = filePath
            ' Visible, Locked and HotKey are read with the entry's current values as defaults:
            ' True from the constructor, False, and Keys.None. A file without these settings keeps
            ' those values.
            entry.Visible = IniValues.joc(ini, HashLookup.iaj(49574, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), entry.Visible, True, IniValues.job)
            entry.Locked = IniValues.joc(ini, HashLookup.iaj(49368, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), entry.Locked, True, IniValues.job)
            entry.HotKey = IniReader.ifq(ini, HashLookup.iaj(17660, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), entry.HotKey, True, IniReader.ifp)
            entry.Command = FileQuery.iba(ini, HashLookup.iaj(49616, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), DirectCast(entry.Command, String), True, FileQuery.iaz)

            Dim index As Short = 1
            ' Walks numbered prop groups 1, 2, 3… and stops at the first group whose model setting
            ' is empty, or after group 99, since index must stay below 100. Example: groups 1 and
            ' 2 filled and group 3 empty gives two props and leaves index at 3. Each group
            ' supplies a bone number, three offset values and three rotation values, which become
            ' the two Vector3s.
            While index < 100 AndAlso NativeInput.ibh(FileQuery.iba(ini, HashLookup.iaj(49338, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), "", True, FileQuery.iaz), "", False, NativeInput.ibg) <> 0
                EntityFactory.kkp(entry,
                    FileQuery.iba(ini, HashLookup.iaj(49338, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), "", True, FileQuery.iaz),
                    iy.ijo(ini, HashLookup.iaj(49668, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0, True, iy.ijn),
                    New GTA.Math.Vector3(CSng(iv.ijb(ini, HashLookup.iaj(49684, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija)),
                                         CSng(iv.ijb(ini, HashLookup.iaj(49712, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija)),
                                         CSng(iv.ijb(ini, HashLookup.iaj(49740, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija))),
                    New GTA.Math.Vector3(CSng(iv.ijb(ini, HashLookup.iaj(49768, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija)),
                                         CSng(iv.ijb(ini, HashLookup.iaj(49796, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija)),
                                         CSng(iv.ijb(ini, HashLookup.iaj(49824, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija))),
                    EntityFactory.kko)
                ' Assumes EntityFactory.kkp has just appended the prop, so Count - 1 is the new
                ' one. HasCollision is true only when the stored text, which defaults to one
                ' looked-up string, equals a second looked-up string under NativeInput.ibh.
                entry.Properties(entry.Properties.Count - 1).HasCollision = NativeInput.ibh(FileQuery.iba(ini, HashLookup.iaj(49852, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), HashLookup.iaj(1214, HashLookup.iag), True, FileQuery.iaz), HashLookup.iaj(1220, HashLookup.iag), False, NativeInput.ibg) = 0
                entry.Properties(entry.Properties.Count - 1).Value = FileQuery.iba(ini, HashLookup.iaj(49270, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), "", True, FileQuery.iaz)
                index = CShort(index + 1)
            End While
            ' When not even group 1 exists, every setting of group 1 is read with the True flag
            ' and the results thrown away. These are the same reads the loop makes, so a file
            ' without props still has each group-1 setting read once.
            If index = 1 AndAlso NativeInput.ibh(FileQuery.iba(ini, HashLookup.iaj(49338, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), "", True, FileQuery.iaz), "", False, NativeInput.ibg) = 0 Then
                FileQuery.iba(ini, HashLookup.iaj(49338, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), "", True, FileQuery.iaz)
                iy.ijo(ini, HashLookup.iaj(49668, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0, True, iy.ijn)
                iv.ijb(ini, HashLookup.iaj(49684, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija)
                iv.ijb(ini, HashLookup.iaj(49712, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija)
                iv.ijb(ini, HashLookup.iaj(49740, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija)
                iv.ijb(ini, HashLookup.iaj(49768, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija)
                iv.ijb(ini, HashLookup.iaj(49796, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija)
                iv.ijb(ini, HashLookup.iaj(49824, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0.0R, True, iv.ija)
                FileQuery.iba(ini, HashLookup.iaj(49852, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), HashLookup.iaj(1214, HashLookup.iag), True, FileQuery.iaz)
                FileQuery.iba(ini, HashLookup.iaj(49270, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), "", True, FileQuery.iaz)
            End If

            ' Same text test as HasCollision. Dirty later decides whether AttachProps and
            ' DeleteProps change the owner ped's state.
            entry.Dirty = NativeInput.ibh(FileQuery.iba(ini, HashLookup.iaj(49892, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), HashLookup.iaj(1214, HashLookup.iag), True, FileQuery.iaz), HashLookup.iaj(1220, HashLookup.iag), False, NativeInput.ibg) = 0

            index = 1
            ' Colour groups follow the same numbering and the same limit of 99. A group counts
            ' only if its first colour setting is non-empty. Each of the three parts defaults to 0
            ' and is stored without range checks.
            While index < 100 AndAlso NativeInput.ibh(FileQuery.iba(ini, HashLookup.iaj(49926, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49948, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), "", True, FileQuery.iaz), "", False, NativeInput.ibg) <> 0
                Dim tint As New ModEntry.Rgb(
                    iy.ijo(ini, HashLookup.iaj(49926, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49948, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0, True, iy.ijn),
                    iy.ijo(ini, HashLookup.iaj(49968, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49948, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0, True, iy.ijn),
                    iy.ijo(ini, HashLookup.iaj(49990, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49948, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0, True, iy.ijn))
                entry.Colors.Add(tint)
                index = CShort(index + 1)
            End While
            ' When there is no colour group 1, the three settings of group 1 are read and thrown
            ' away, matching the prop case above.
            If index = 1 AndAlso NativeInput.ibh(FileQuery.iba(ini, HashLookup.iaj(49926, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49948, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), "", True, FileQuery.iaz), "", False, NativeInput.ibg) = 0 Then
                iy.ijo(ini, HashLookup.iaj(49926, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49948, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0, True, iy.ijn)
                iy.ijo(ini, HashLookup.iaj(49968, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49948, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0, True, iy.ijn)
                iy.ijo(ini, HashLookup.iaj(49990, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49948, HashLookup.iag), HashLookup.iaj(index, HashLookup.iah), BlipFactory.ieh), 0, True, iy.ijn)
            End If
        End Sub

        ''' <summary>
        ''' A lighter load than LoadConfig that builds entries only for listing. It applies the same
        ''' title migration and validity test, but it blanks every title, sets only the description,
        ''' FilePath and HotKey, and reads no props, colours or flags. It does not add to
        ''' ProcessedNames, so a later ScanDirectory of the same folder still hands these files on.
        ''' Per-file and outer failures are logged with their own message prefix and never thrown.
        ''' </summary>
        Public Sub ImportDirectory(folder As String, pattern As String, Optional searchOption As SearchOption = SearchOption.TopDirectoryOnly)
            Try
                If Not PathChecks.iqg(folder, PathChecks.ipy) Then
                    DirectoryTools.jnk(folder, DirectoryTools.jnj)
                End If
                Dim dirInfo As New DirectoryInfo(folder)
                Dim files As New List(Of FileInfo)
                files.AddRange(DirectorySearch.idz(dirInfo, pattern, searchOption, DirectorySearch.idy))
                ScriptHelpers.jya(ScriptHelpers.jxx)
                For Each fileItem As FileInfo In files
                    Try
                        Timing.kkn(250, Timing.kkm)
                        Dim ini As New IniStorage.IniFile(Converter.idx(fileItem, Converter.ide), "")
                        Dim title As String = FileQuery.iba(ini, HashLookup.iaj(49338, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), "", True, FileQuery.iaz)
                        If NativeInput.ibh(title, "", False, NativeInput.ibg) = 0 Then
                            title = FileQuery.iba(ini, HashLookup.iaj(49478, HashLookup.iag), HashLookup.iaj(49490, HashLookup.iag), "", False, FileQuery.iaz)
                            If NativeInput.ibh(title, "", False, NativeInput.ibg) <> 0 Then
                                IniWriter.ibk(ini, HashLookup.iaj(49338, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), title, IniWriter.ibi)
                                IniWriter.ibk(ini, HashLookup.iaj(49270, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), title, IniWriter.ibi)
                                FileQuery.iba(ini, HashLookup.iaj(17660, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), HashLookup.iaj(2220, HashLookup.iag), True, FileQuery.iaz)
                            End If
                        End If
                        Dim isValid As Boolean = NativeInput.ibh(title, "", False, NativeInput.ibg) <> 0 AndAlso NativeInput.ibh(FileQuery.iba(ini, HashLookup.iaj(17660, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), HashLookup.iaj(49518, HashLookup.iag), False, FileQuery.iaz), HashLookup.iaj(49518, HashLookup.iag), False, NativeInput.ibg) <> 0 AndAlso NativeInput.ibh(FileQuery.iba(ini, HashLookup.iaj(49270, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), "", False, FileQuery.iaz), "", False, NativeInput.ibg) <> 0
                        If isValid Then
                            ' Blanking the title here makes every imported entry pass
                            ' IsDefaultTitle.
                            title = ""
                            Dim entry As New ModEntry(title, FileQuery.iba(ini, HashLookup.iaj(49270, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49544, HashLookup.iag), HashLookup.iaj(Entries.Count + 1, HashLookup.iah), BlipFactory.ieh), True, FileQuery.iaz), Entries.Count + 1)
                            entry.FilePath = Converter.idx(fileItem, Converter.ide)
                            entry.HotKey = IniReader.ifq(ini, HashLookup.iaj(17660, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), entry.HotKey, True, IniReader.ifp)
                            ' The entry is added only after its reads have succeeded, so a
                            ' throwing file leaves nothing behind in Entries.
                            Entries.Add(entry)
                        End If
                    Catch ex As Exception
                        ErrorLogger2.jru(BlipFactory.iei(HashLookup.iaj(50018, HashLookup.iag), Converter.idx(ex, Converter.idi), BlipFactory.ieh), ErrorLogger2.jrt)
                        HelpMessenger.inv(BlipFactory.iei(HashLookup.iaj(50018, HashLookup.iag), Converter.idx(ex, Converter.idi), BlipFactory.ieh), HelpMessenger.ino)
                    End Try
                Next
            Catch ex As Exception
                ErrorLogger2.jru(BlipFactory.iei(HashLookup.iaj(50018, HashLookup.iag), Converter.idx(ex, Converter.idi), BlipFactory.ieh), ErrorLogger2.jrt)
                HelpMessenger.inv(BlipFactory.iei(HashLookup.iaj(50018, HashLookup.iag), Converter.idx(ex, Converter.idi), BlipFactory.ieh), HelpMessenger.ino)
            End Try
        End Sub

        Partial Public Class ModEntry
            ''' <summary>
            ''' Model tied to this preset. ResolveModel and RefreshModel set it, and GetModelHash
            ''' and PollInput read it. Until one of them runs it holds the default GTA.Model.
            ''' </summary>
            Private PedModel As GTA.Model
            ''' <summary>
            ''' Kept as Object but read back through DirectCast(..., String) throughout, so it must
            ''' hold a String or Nothing.
            ''' </summary>
            Public Title As Object
            Public Index As Integer
            Public Description As Object
            Public Enabled As Boolean
            Public Colors As List(Of Rgb)
            ''' <summary>
            ''' The ped this preset is applied to. AttachProps sets it, and when the player's model
            ''' is switched it re-reads it as the player's current ped. ApplyColors, ResetPed,
            ''' DeleteProps and DetachProps all act on it, so they expect AttachProps to have run
            ''' first.
            ''' </summary>
            Public Owner As Object
            Public Visible As Boolean
            Public HotKey As System.Windows.Forms.Keys
            Public Locked As Boolean
            Public Parent As Object
            Public Command As Object
            Public Config As Object
            ''' <summary>
            ''' Attached props in file order. Their position + 1 gives the group number that
            ''' WriteConfig writes.
            ''' </summary>
            Public Properties As List(Of AttachedProp)
            ''' <summary>
            ''' Loaded from the file. When set, AttachProps and DeleteProps apply extra changes to
            ''' the owner ped.
            ''' </summary>
            Public Dirty As Boolean
            Public Priority As Integer
            Public FilePath As Object

            ''' <summary>
            ''' A preset with a title, a description and its 1-based position in the folder; its
            ''' props and clothing lists start empty, and it is shown in the menu until its file
            ''' says otherwise.
            ''' </summary>
            Public Sub New(title As String, description As String, index As Integer)
                Diagnostics2.iad(Diagnostics2.hzj)
                Diagnostics2.iad(Diagnostics2.hzk)
                Me.Title = title
                Me.Description = description
                Me.Index = index
                ' Command and FilePath start as "" rather than Nothing, so the string comparisons
                ' in RunCommand, ReadConfigValue and WriteConfig see an empty String until the
                ' file supplies a value.
                Colors = New List(Of Rgb)
                Properties = New List(Of AttachedProp)
                Command = ""
                FilePath = ""
                Visible = True
            End Sub

            ''' <summary>
            ''' Does nothing when Command is empty. Otherwise the command text is first shown
            ''' through HelpMessenger, then Delays is called with 0, and then the text is passed
            ''' with the ped to Effects.kpa.
            ''' </summary>
            Public Sub RunCommand(ped As GTA.Ped)
                If NativeInput.ibh(DirectCast(Command, String), "", False, NativeInput.ibg) <> 0 Then
                    HelpMessenger.inv(DirectCast(Command, String), HelpMessenger.inu)
                    Delays.ihm(0, Delays.ihd)
                    Effects.kpa(ped, DirectCast(Command, String), 1.0R, Effects.koz)
                End If
            End Sub

            ''' <summary>
            ''' Re-reads PedModel from the player's current ped whenever Holder04 reports Slot02, or
            ''' does not report Slot03. In any other case it returns whatever PedModel last held,
            ''' which may be a model RefreshModel streamed. The delay goes to Delays after the
            ''' status flag is set and before the return.
            ''' </summary>
            Public Function ResolveModel(Optional delay As Short = 0) As GTA.Model
                If Holder04.llq(Me, Holder04.Holder04Slot02) OrElse Not Holder04.llq(Me, Holder04.Holder04Slot03) Then
                    PedModel = ModelLoader2.ivv(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelLoader2.ivt)
                End If
                StatusFlags.lgy(Me, StatusFlags.lgv)
                Delays.ihm(delay, Delays.ihd)
                Return PedModel
            End Function

            ''' <summary>
            ''' Does nothing without tints. Otherwise it sets a status flag, calls Delays with 100,
            ''' and for each tint makes a native query with the owner ped and the three parts. The
            ''' second native, with the same parts and a trailing 0, runs only when that query
            ''' returns True. Owner must already be a ped, as set by AttachProps.
            ''' </summary>
            Public Sub ApplyColors()
                If Colors.Count > 0 Then
                    StatusFlags.lgy(Me, StatusFlags.lgw)
                    Delays.ihm(100, Delays.ihd)
                    For Each tint As Rgb In Colors
                        If GTA.Native.[Function].Call(Of Boolean)(CType(16728047655949133597UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.ivz(DirectCast(Owner, GTA.Ped), NativeArgs.ivy), ArgValues.jil(tint.Red, ArgValues.jik), ArgValues.jil(tint.Green, ArgValues.jik), ArgValues.jil(tint.Blue, ArgValues.jik)}) Then
                            NativeInvoker.jhd(CType(2750315038012726912UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.ivz(DirectCast(Owner, GTA.Ped), NativeArgs.ivy), ArgValues.jil(tint.Red, ArgValues.jik), ArgValues.jil(tint.Green, ArgValues.jik), ArgValues.jil(tint.Blue, ArgValues.jik), ArgValues.jil(0, ArgValues.jik)}, NativeInvoker.jhc)
                        End If
                    Next
                End If
            End Sub

            ''' <summary>
            ''' Acts only on Locked presets: it calls Delays with 100 and then a native call on the
            ''' owner ped. Unlocked presets leave the ped unchanged.
            ''' </summary>
            Public Sub ResetPed()
                If Locked Then
                    Delays.ihm(100, Delays.ihd)
                    NativeInvoker.jhd(CType(5039218013098765667UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.ivz(DirectCast(Owner, GTA.Ped), NativeArgs.ivy)}, NativeInvoker.jhc)
                End If
            End Sub

            Public Function HasProperties() As Boolean
                Return Properties.Count > 0
            End Function

            ''' <summary>
            ''' Builds a prop from its placement alone. Model and Entity stay empty until
            ''' AttachProps fills them, HasCollision stays False and Value stays Nothing.
            ''' </summary>
            Public Sub AddProperty(modelName As String, boneIndex As Integer, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3)
                Dim prop As New AttachedProp()
                prop.ModelName = modelName
                prop.BoneIndex = boneIndex
                prop.Offset = offset
                prop.Rotation = rotation
                Properties.Add(prop)
            End Sub

            ''' <summary>
            ''' True when Holder04 reports either Slot02 or Slot04 for this preset.
            ''' </summary>
            Public Function ShouldRender() As Boolean
                Return Holder04.llq(Me, Holder04.Holder04Slot02) OrElse Holder04.llq(Me, Holder04.Holder04Slot04)
            End Function

            ''' <summary>
            ''' Applies the preset to ped and returns False only for its two early exits: Holder04
            ''' not reporting Slot03, which shows a message naming the title, or an owner ped that
            ''' fails EntityChecks. Everything after those exits returns True, even if props fail to
            ''' spawn or an exception is caught and shown as a notification. Without refresh, props
            ''' get new models; with refresh, it reuses the models from an earlier call.
            ''' </summary>
            Public Function AttachProps(ped As GTA.Ped, Optional refresh As Boolean = False, Optional settle As Boolean = False, Optional waitAfter As Boolean = False, Optional releasePlayer As Boolean = False, Optional delay As Integer = 100) As Boolean
                If delay > 0 Then
                    Delays.ihm(delay, Delays.ihd)
                End If
                If Not Holder04.llq(Me, Holder04.Holder04Slot03) Then
                    Delayer.jrs(MessageFormatter.ifs(HashLookup.iaj(92442, HashLookup.iag), DirectCast(Title, String), HashLookup.iaj(92506, HashLookup.iag), MessageFormatter.ifr), 10000, Delayer.jrr)
                    Delays.ihm(2000, Delays.ihd)
                    Return False
                End If
                Owner = ped
                If Not EntityChecks.iio(DirectCast(Owner, GTA.Entity), EntityChecks.iie) Then
                    Return False
                End If
                AnimationControl.irf(Owner, True, AnimationControl.iqq)
                EntityMarker.ipw(Owner, EntityMarker.ipu)
                If settle Then
                    Delays.ihm(100, Delays.ihh)
                    Delays.ihm(200, Delays.ihd)
                End If
                ' The model switch happens only when the owner is the player's own ped, compared
                ' by EntityKeys, and Holder04 reports Slot05. The player's current model is stored
                ' in the shared CurrentPedModel first, so DetachProps can switch back.
                If EntityKeys.jcr(Owner, EntityKeys.jbx) = EntityKeys.jcr(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityKeys.jbx) AndAlso Holder04.llq(Me, Holder04.Holder04Slot05) Then
                    ModManager.CurrentPedModel = ModelLoader2.ivv(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelLoader2.ivt)
                    PedPlacer.iur(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelHandles.ivx(ModelLoader2.ivv(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelLoader2.ivt), ModelHandles.ivw), PedPlacer.iup)
                    PedPlacer.iur(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelHandles.ivx(ModelLoader2.ivv(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelLoader2.ivt), ModelHandles.ivw), PedPlacer.iun)
                    If delay > 0 Then
                        Delays.ihm(delay, Delays.ihd)
                    End If
                    ' The two TimeSource values are taken before the native model change and
                    ' handed back to HudMetrics afterwards, so they come through the switch with
                    ' the same values.
                    Dim animTime As Double = TimeSource.ixw(TimeSource.ixu)
                    Dim animSpeed As Double = TimeSource.ixw(TimeSource.ixv)
                    NativeInvoker.jhd(CType(45540521788082230UL, GTA.Native.Hash), New GTA.Native.InputArgument() {PlayerModels.jij(GameWorld.igv(GameWorld.igu), PlayerModels.jii), ArgValues.jil(Holder05.llt(Me, Holder05.Holder05Slot01), ArgValues.jik)}, NativeInvoker.jhc)
                    PedWaits.khs(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), 2000, PedWaits.khr)
                    HudMetrics.jhu(CSng(animSpeed), HudMetrics.jht)
                    HudMetrics.jhu(CSng(animTime), HudMetrics.jhr)
                    If releasePlayer Then
                        AnimationControl.irf(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), False, AnimationControl.iqq)
                    End If
                    If delay > 0 Then
                        Delays.ihm(delay, Delays.ihd)
                    End If
                    ' Owner is re-read from the player after the native call, so every later step
                    ' targets the player's current ped and not the one captured on entry.
                    Owner = ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw)
                    StatusFlags.lgy(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), StatusFlags.lgx)
                End If
                Try
                    Dim missing As New List(Of String)
                    ' The first run works in three passes over all props: load every model, then
                    ' spawn every prop, then attach every prop that exists. A Delays call of 10
                    ' sits between passes. Each model is given 500 to stream, and an error from
                    ' the call at the owner's position is ignored so one prop cannot stop the
                    ' rest.
                    If Not refresh Then
                        For Each prop As AttachedProp In Properties
                            prop.Model = New GTA.Model(DirectCast(prop.ModelName, String))
                            ModelStreaming.ihs(prop.Model, 500, ModelStreaming.ihr)
                            Try
                                Dim position As GTA.Math.Vector3 = EntityPosition.iib(Owner, EntityPosition.iht)
                                PedTasks.knc(prop.Model, position, 1.5R, Nothing, PedTasks.knb)
                            Catch ex As Exception
                            End Try
                        Next
                        Delays.ihm(10, Delays.ihd)
                        For Each prop As AttachedProp In Properties
                            If Not ModelFilter.jgr(prop.Model, ModelFilter.jgq) Then
                                missing.Add(BlipFactory.iei(HashLookup.iaj(92570, HashLookup.iag), DirectCast(prop.ModelName, String), BlipFactory.ieh))
                            End If
                            ' Props are spawned at a point from Geometry.izv with 15 and 15, not
                            ' at the ped. AttachOps then moves each one onto its bone.
                            prop.Entity = PropFactory.kaj(prop.Model, Geometry.izv(15.0R, 15.0R, True, Geometry.izu), False, False, PropFactory.kai)
                        Next
                        Delays.ihm(10, Delays.ihd)
                        For Each prop As AttachedProp In Properties
                            If EntityChecks.iio(DirectCast(prop.Entity, GTA.Entity), EntityChecks.iie) Then
                                AttachOps.laj(prop, DirectCast(Owner, GTA.Ped), AttachOps.lai)
                            Else
                                missing.Add(BlipFactory.iei(HashLookup.iaj(92610, HashLookup.iag), DirectCast(prop.ModelName, String), BlipFactory.ieh))
                            End If
                        Next
                    Else
                        ' The refresh path removes any prop entity still alive, then respawns and
                        ' reattaches it from the Model stored by an earlier non-refresh call.
                        ' Calling with refresh before any such call leaves Model at its default.
                        For Each prop As AttachedProp In Properties
                            If EntityChecks.iio(DirectCast(prop.Entity, GTA.Entity), EntityChecks.iie) Then
                                EntityCleanup.jjg(prop.Entity, EntityCleanup.jjc)
                                prop.Entity = Nothing
                            End If
                            prop.Entity = PropFactory.kaj(prop.Model, Geometry.izv(15.0R, 15.0R, True, Geometry.izu), False, False, PropFactory.kai)
                            If EntityChecks.iio(DirectCast(prop.Entity, GTA.Entity), EntityChecks.iie) Then
                                AttachOps.laj(prop, DirectCast(Owner, GTA.Ped), AttachOps.lai)
                            End If
                        Next
                    End If
                    ' For Dirty presets the owner's AnimationControl state is turned off and a
                    ' native call is made with two zeros. DeleteProps later sets the same
                    ' AnimationControl state to False again.
                    If Dirty Then
                        AnimationControl.irf(Owner, False, AnimationControl.iqq)
                        NativeInvoker.jhd(CType(4945100874290747328UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.ivz(DirectCast(Owner, GTA.Ped), NativeArgs.ivy), ArgValues.jil(0, ArgValues.jik), ArgValues.jil(0, ArgValues.jik)}, NativeInvoker.jhc)
                        Holder06.lmo(Me, Holder06.Holder06Slot01)
                    End If
                    StatusFlags.lgy(Me, StatusFlags.lgw)
                    Holder06.lmo(Me, Holder06.Holder06Slot02)
                Catch ex As Exception
                    Notifications.itw(BlipFactory.iei(HashLookup.iaj(92646, HashLookup.iag), Converter.idx(ex, Converter.idi), BlipFactory.ieh), True, True, True, "", 0, Notifications.itv)
                End Try
                ' The waits run on both paths, including after a caught exception, before the
                ' method returns True.
                If waitAfter Then
                    Delays.ihm(200, Delays.ihd)
                    Delays.ihm(100, Delays.ihg)
                    Delays.ihm(200, Delays.ihd)
                End If
                Return True
            End Function

            ''' <summary>
            ''' Reverses AttachProps. If the owner is still the player's ped and Holder04 reports
            ''' Slot05, it streams CurrentPedModel for up to 1000 and switches the player back; if
            ''' streaming fails, it shows a notification and keeps the current model. It then clears
            ''' each live prop entity, each in its own Try so one failure does not stop the others,
            ''' and resets the owner's state. prop.Entity is not set to Nothing.
            ''' </summary>
            Public Sub DetachProps(Optional settle As Boolean = False, Optional waitAfter As Boolean = False)
                If settle Then
                    Delays.ihm(100, Delays.ihh)
                    Delays.ihm(200, Delays.ihd)
                End If
                If EntityComparer.imp(DirectCast(Owner, GTA.Entity), ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityComparer.iml) Then
                    If Holder04.llq(Me, Holder04.Holder04Slot05) Then
                        ' As in AttachProps, the two TimeSource values are captured before the
                        ' model switch and restored after it.
                        Dim animTime As Double = TimeSource.ixw(TimeSource.ixu)
                        Dim animSpeed As Double = TimeSource.ixw(TimeSource.ixv)
                        If ModelStreaming.ihs(ModManager.CurrentPedModel, 1000, ModelStreaming.ihr) Then
                            NativeInvoker.jhd(CType(45540521788082230UL, GTA.Native.Hash), New GTA.Native.InputArgument() {PlayerModels.jij(GameWorld.igv(GameWorld.igu), PlayerModels.jii), ArgValues.jil(ModelHandles.ivx(ModManager.CurrentPedModel, ModelHandles.ivw), ArgValues.jik)}, NativeInvoker.jhc)
                            HudMetrics.jhu(CSng(animSpeed), HudMetrics.jht)
                            HudMetrics.jhu(CSng(animTime), HudMetrics.jhr)
                            Delays.ihm(500, Delays.ihd)
                            ' PedPlacer gets two different modes from those AttachProps uses, each
                            ' with the handle of the model the player now has.
                            PedPlacer.iur(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelHandles.ivx(ModelLoader2.ivv(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelLoader2.ivt), ModelHandles.ivw), PedPlacer.iuq)
                            PedPlacer.iur(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelHandles.ivx(ModelLoader2.ivv(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelLoader2.ivt), ModelHandles.ivw), PedPlacer.iuo)
                        Else
                            Notifications.itw(HashLookup.iaj(92686, HashLookup.iag), True, True, True, "", 0, Notifications.itv)
                        End If
                    End If
                End If
                Try
                    For Each prop As AttachedProp In Properties
                        Try
                            If EntityChecks.iio(DirectCast(prop.Entity, GTA.Entity), EntityChecks.iie) Then
                                EntityCleanup.jjg(prop.Entity, EntityCleanup.jjc)
                                AnimationControl.irf(prop.Entity, False, AnimationControl.iqq)
                                MessageSender.icf(prop.Entity, MessageSender.ibv)
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                Catch ex As Exception
                    Delayer.jrs(BlipFactory.iei(HashLookup.iaj(92780, HashLookup.iag), Converter.idx(ex, Converter.idi), BlipFactory.ieh), 10000, Delayer.jrr)
                End Try
                ' Only an owner that still passes EntityChecks gets its AnimationControl state set
                ' back to True and is marked again, so a ped that no longer exists is skipped.
                If EntityChecks.iio(DirectCast(Owner, GTA.Entity), EntityChecks.iie) Then
                    AnimationControl.irf(Owner, True, AnimationControl.iqq)
                    EntityMarker.ipw(Owner, EntityMarker.ipu)
                End If
                If waitAfter Then
                    Delays.ihm(200, Delays.ihd)
                    Delays.ihm(100, Delays.ihg)
                    Delays.ihm(200, Delays.ihd)
                End If
            End Sub

            ''' <summary>
            ''' True for an empty title or the default-title string. Entries from LoadConfig carry
            ''' "" for the default file, and ImportDirectory blanks every title, so both count.
            ''' </summary>
            Friend Function IsDefaultTitle() As Boolean
                Return NativeInput.ibh(DirectCast(Title, String), "", False, NativeInput.ibg) = 0 OrElse NativeInput.ibh(Converter.idx(Title, Converter.idd), HashLookup.iaj(49352, HashLookup.iag), False, NativeInput.ibg) = 0
            End Function

            ''' <summary>
            ''' True when Holder04 reports Slot02, or when PathChecks, given the Title text, reports
            ''' true.
            ''' </summary>
            Friend Function HasTitleFile() As Boolean
                Return Holder04.llq(Me, Holder04.Holder04Slot02) OrElse PathChecks.iqg(DirectCast(Title, String), PathChecks.iqf)
            End Function

            ''' <summary>
            ''' Shared and loosely typed. A Nothing entry returns True straight away. Otherwise
            ''' entry must be a ModEntry and host, when given, a ScriptHost. The entry's model is
            ''' streamed for 500; if ObjectChecks then fails, a prompt naming the title and label is
            ''' shown. When the prompt's result is true the method returns False, otherwise True,
            ''' and host.CreatedAt is stamped with the current Clock time in both cases.
            ''' </summary>
            Public Shared Function Bind(entry As Object, label As Object, host As Object) As Object
                If entry IsNot Nothing Then
                    Dim entryModel As GTA.Model = Bones.itz(entry, 0, Bones.itx)
                    ModelStreaming.ihs(entryModel, 500, ModelStreaming.ihr)
                    If Not ObjectChecks.iov(entry, ObjectChecks.iof) Then
                        If BoolHelper.ijz(TextStyle.iuh(Logger.iue(MessageFormatter.ifs(HashLookup.iaj(19616, HashLookup.iag), DirectCast(DirectCast(entry, ModEntry).Title, String), HashLookup.iaj(19670, HashLookup.iag), MessageFormatter.ifr), DirectCast(label, String), True, HashLookup.iaj(19844, HashLookup.iag), True, 0.3, 0, 80, HashLookup.iaj(19852, HashLookup.iag), 0, Logger.iud), TextStyle.iuf), BoolHelper.ijy) Then
                            If host IsNot Nothing Then
                                DirectCast(host, Global.Menu.ScriptHost).CreatedAt = Clock.iat(Clock.ias)
                            End If
                            Return False
                        End If
                        If host IsNot Nothing Then
                            DirectCast(host, Global.Menu.ScriptHost).CreatedAt = Clock.iat(Clock.ias)
                        End If
                    End If
                End If
                Return True
            End Function

            ''' <summary>
            ''' Acts only when Holder04 does not report Slot02 and Holder07 reports PedModel against
            ''' an empty GTA.Model. With Slot04, Title is parsed as a number, that number becomes
            ''' the model, and streaming gets 1000. Otherwise a message is shown for 3000 and the
            ''' player's current model is used instead, with 200 for streaming.
            ''' </summary>
            Friend Sub RefreshModel()
                If Not Holder04.llq(Me, Holder04.Holder04Slot02) AndAlso Holder07.lmq(PedModel, New GTA.Model(), Holder07.Holder07Slot01) Then
                    If Holder04.llq(Me, Holder04.Holder04Slot04) Then
                        PedModel = New GTA.Model(IntParser.ihq(DirectCast(Title, String), IntParser.ihn))
                        ModelStreaming.ihs(PedModel, 1000, ModelStreaming.ihr)
                    Else
                        Logger.iue(HashLookup.iaj(92838, HashLookup.iag), "", False, HashLookup.iaj(19844, HashLookup.iag), True, 0.3, 0, 80, HashLookup.iaj(19852, HashLookup.iag), 3000, Logger.iud)
                        PedModel = ModelLoader2.ivv(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ModelLoader2.ivt)
                        ModelStreaming.ihs(PedModel, 200, ModelStreaming.ihr)
                    End If
                End If
            End Sub

            ''' <summary>
            ''' For Slot02 presets this returns the 1-based Index, not a model handle, so callers
            ''' have to tell the two cases apart. Otherwise it returns PedModel's handle, which is
            ''' the default model's handle until ResolveModel or RefreshModel has run.
            ''' </summary>
            Public Function GetModelHash() As Integer
                StatusFlags.lgy(Me, StatusFlags.lgv)
                If Holder04.llq(Me, Holder04.Holder04Slot02) Then
                    Return Index
                End If
                Return ModelHandles.ivx(PedModel, ModelHandles.ivw)
            End Function

            ''' <summary>
            ''' Returns True at once when Holder04 reports Slot02, or reports Slot03 while
            ''' ModelFilter accepts PedModel. The check runs a second time after the status flag is
            ''' set again. If still not ready, a preview ped is spawned at Geometry.izv with 50 and
            ''' 15, and the loop waits up to 10 seconds while showing the elapsed whole seconds.
            ''' Backspace ends the wait early.
            ''' </summary>
            Public Function PollInput() As Boolean
                StatusFlags.lgy(Me, StatusFlags.lgv)
                Dim ready As Boolean = Holder04.llq(Me, Holder04.Holder04Slot02) OrElse (Holder04.llq(Me, Holder04.Holder04Slot03) AndAlso ModelFilter.jgr(PedModel, ModelFilter.jgq))
                If Not ready Then
                    StatusFlags.lgy(Me, StatusFlags.lgv)
                    ready = Holder04.llq(Me, Holder04.Holder04Slot02) OrElse (Holder04.llq(Me, Holder04.Holder04Slot03) AndAlso ModelFilter.jgr(PedModel, ModelFilter.jgq))
                    If Not ready Then
                        HelpMessenger.inv(HashLookup.iaj(92982, HashLookup.iag), HelpMessenger.ino)
                        Dim previewModel As GTA.Model = Bones.itz(Me, 0, Bones.ity)
                        ModelUnloader.iuc(previewModel, ModelUnloader.iua)
                        Dim preview As GTA.Ped = Placement.iww(Bones.itz(Me, 0, Bones.ity), Geometry.izv(50.0R, 15.0R, True, Geometry.izu), Placement.iwv)
                        Dim started As DateTime = Clock.iat(Clock.ias)
                        ' The elapsed time is recomputed from Clock on every pass. Example: a
                        ' preview that appears after 3.4 seconds stops the loop on the next pass
                        ' after the message has shown the rounded seconds. With a preview still
                        ' missing at 10.0 seconds, the loop ends and ready stays False.
                        Do While Not EntityChecks.iio(preview, EntityChecks.iie) AndAlso TimeSpanMath.iay(TimeMath.iav(Clock.iat(Clock.ias), started, TimeMath.iau), TimeSpanMath.iax) < 10.0R
                            HelpMessenger.inv(MessageFormatter.ifs(HashLookup.iaj(93080, HashLookup.iag), MathNatives.jgc(Rounding.jwx(TimeSpanMath.iay(TimeMath.iav(Clock.iat(Clock.ias), started, TimeMath.iau), TimeSpanMath.iax), 0, Rounding.jww), MathNatives.jgb), HashLookup.iaj(93176, HashLookup.iag), MessageFormatter.ifr), HelpMessenger.ino)
                            If KeyStates.ioa(System.Windows.Forms.Keys.Back, KeyStates.iny) Then
                                Exit Do
                            End If
                            Delays.ihm(0, Delays.ihd)
                            Diagnostics2.iad(Diagnostics2.hzv)
                        Loop
                        ' The preview ped is used only to confirm the model can be spawned. It
                        ' goes to MessageSender as soon as it exists, and only its existence sets
                        ' ready.
                        If EntityChecks.iio(preview, EntityChecks.iie) Then
                            MessageSender.icf(preview, MessageSender.ibv)
                            ready = True
                        End If
                        HelpMessenger.inv("", HelpMessenger.ino)
                    End If
                End If
                Return ready
            End Function

            ''' <summary>
            ''' Simply the inverse of Holder04 reporting Slot02.
            ''' </summary>
            Public Function IsNotSeated() As Boolean
                Return Not Holder04.llq(Me, Holder04.Holder04Slot02)
            End Function

            ''' <summary>
            ''' For Dirty presets it first sets the owner's AnimationControl state to False and
            ''' calls HotkeyBinder with 0. Then, for each prop entity that still exists, it sets
            ''' AnimationControl to True and makes the same native call AttachToPed makes, this time
            ''' with False, each prop in its own Try. It does not set prop.Entity to Nothing.
            ''' </summary>
            Public Sub DeleteProps()
                If Dirty Then
                    AnimationControl.irf(Owner, False, AnimationControl.iqq)
                    HotkeyBinder.ifi(Owner, 0, HotkeyBinder.ifa)
                End If
                For Each prop As AttachedProp In Properties
                    Try
                        If EntityChecks.iio(DirectCast(prop.Entity, GTA.Entity), EntityChecks.iie) Then
                            AnimationControl.irf(prop.Entity, True, AnimationControl.iqq)
                            NativeInvoker.jhd(CType(2980682187891773776UL, GTA.Native.Hash), New GTA.Native.InputArgument() {PropAccess.kna(DirectCast(prop.Entity, GTA.Prop), PropAccess.kmz), AttachFlags.jkx(False, AttachFlags.jkw)}, NativeInvoker.jhc)
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End Sub

            ''' <summary>
            ''' Throws when FilePath is empty and reopens the INI on every call. The default text is
            ''' converted to the requested type, read with the True flag, and the result turned back
            ''' into text. Example: tpKey with default "112" parses 112 as a Keys value, reads the
            ''' stored key, and returns its integer value as text. tpString and any undefined value
            ''' fall through to a plain string read.
            ''' </summary>
            Public Function ReadConfigValue(section As String, key As String, defaultValue As String, configType As TConfigType) As String
                If NativeInput.ibh(DirectCast(FilePath, String), "", False, NativeInput.ibg) = 0 Then
                    Throw New Exception(HashLookup.iaj(93240, HashLookup.iag))
                End If
                Dim ini As New IniStorage.IniFile(DirectCast(FilePath, String), "")
                Select Case configType
                    Case TConfigType.tpInteger
                        Return HashLookup.iaj(iy.ijo(ini, section, key, IntParser.ihq(defaultValue, IntParser.iho), True, iy.ijn), HashLookup.iah)
                    Case TConfigType.tpFloat
                        Return MathNatives.jgc(iv.ijb(ini, section, key, AnimSpeedTable.jwb(defaultValue, AnimSpeedTable.jwa), True, iv.ija), MathNatives.jgb)
                    Case TConfigType.tpKey
                        Return HashLookup.iaj(CInt(IniReader.ifq(ini, section, key, CType(IntParser.ihq(defaultValue, IntParser.iho), System.Windows.Forms.Keys), True, IniReader.ifp)), HashLookup.iah)
                    Case Else
                        Return FileQuery.iba(ini, section, key, defaultValue, True, FileQuery.iaz)
                End Select
            End Function

            ''' <summary>
            ''' Throws when FilePath is empty. Otherwise it writes the top-level settings and each
            ''' prop group under the same names LoadConfig reads, so a saved entry loads back with
            ''' the same props. Group numbers come from IndexOf + 1. Because AttachedProp keeps
            ''' reference equality, each prop gets its own position, for example 1, 2, 3 for three
            ''' props.
            ''' </summary>
            Public Sub WriteConfig()
                If NativeInput.ibh(DirectCast(FilePath, String), "", False, NativeInput.ibg) = 0 Then
                    Throw New Exception(HashLookup.iaj(93340, HashLookup.iag))
                End If
                Dim ini As New IniStorage.IniFile(DirectCast(FilePath, String), "")
                IniWriter.ibk(ini, HashLookup.iaj(49338, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), DirectCast(Title, String), IniWriter.ibi)
                IniWriter.ibk(ini, HashLookup.iaj(49270, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), DirectCast(Description, String), IniWriter.ibi)
                ConfigWriter.lfv(ini, HashLookup.iaj(49574, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), Visible, ConfigWriter.lfu)
                ConfigWriter.lfv(ini, HashLookup.iaj(49368, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), Locked, ConfigWriter.lfu)
                IniWriter.ibk(ini, HashLookup.iaj(49616, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), DirectCast(Command, String), IniWriter.ibi)
                For Each prop As AttachedProp In Properties
                    IniWriter.ibk(ini, HashLookup.iaj(49270, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(Properties.IndexOf(prop) + 1, HashLookup.iah), BlipFactory.ieh), DirectCast(prop.Value, String), IniWriter.ibi)
                    IniWriter.ibk(ini, HashLookup.iaj(49338, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(Properties.IndexOf(prop) + 1, HashLookup.iah), BlipFactory.ieh), DirectCast(prop.ModelName, String), IniWriter.ibi)
                    IniWriter.ibk(ini, HashLookup.iaj(49668, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(Properties.IndexOf(prop) + 1, HashLookup.iah), BlipFactory.ieh), HashLookup.iaj(prop.BoneIndex, HashLookup.iah), IniWriter.ibi)
                    ConfigWriter.lfv(ini, HashLookup.iaj(49852, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(Properties.IndexOf(prop) + 1, HashLookup.iah), BlipFactory.ieh), prop.HasCollision, ConfigWriter.lfu)
                    IniWriter.ibk(ini, HashLookup.iaj(49684, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(Properties.IndexOf(prop) + 1, HashLookup.iah), BlipFactory.ieh), FloatText.jvx(prop.Offset.X, FloatText.jvw), IniWriter.ibi)
                    IniWriter.ibk(ini, HashLookup.iaj(49712, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(Properties.IndexOf(prop) + 1, HashLookup.iah), BlipFactory.ieh), FloatText.jvx(prop.Offset.Y, FloatText.jvw), IniWriter.ibi)
                    IniWriter.ibk(ini, HashLookup.iaj(49740, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(Properties.IndexOf(prop) + 1, HashLookup.iah), BlipFactory.ieh), FloatText.jvx(prop.Offset.Z, FloatText.jvw), IniWriter.ibi)
                    IniWriter.ibk(ini, HashLookup.iaj(49768, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(Properties.IndexOf(prop) + 1, HashLookup.iah), BlipFactory.ieh), FloatText.jvx(prop.Rotation.X, FloatText.jvw), IniWriter.ibi)
                    IniWriter.ibk(ini, HashLookup.iaj(49796, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(Properties.IndexOf(prop) + 1, HashLookup.iah), BlipFactory.ieh), FloatText.jvx(prop.Rotation.Y, FloatText.jvw), IniWriter.ibi)
                    IniWriter.ibk(ini, HashLookup.iaj(49824, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(49652, HashLookup.iag), HashLookup.iaj(Properties.IndexOf(prop) + 1, HashLookup.iah), BlipFactory.ieh), FloatText.jvx(prop.Rotation.Z, FloatText.jvw), IniWriter.ibi)
                Next
                ConfigWriter.lfv(ini, HashLookup.iaj(49892, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), Dirty, ConfigWriter.lfu)
            End Sub

            ''' <summary>
            ''' One tint read from a colour group. Each part defaults to 0 when missing and is
            ''' passed to the natives unchanged, with no clamping.
            ''' </summary>
            Public Class Rgb
                Public Red As Integer
                Public Green As Integer
                Public Blue As Integer

                Public Sub New(redValue As Integer, greenValue As Integer, blueValue As Integer)
                    Diagnostics2.iad(Diagnostics2.hzj)
                    Diagnostics2.iad(Diagnostics2.hzk)
                    Red = redValue
                    Green = greenValue
                    Blue = blueValue
                End Sub
            End Class

            ''' <summary>
            ''' One attached prop. Value, ModelName, BoneIndex, Offset, Rotation and HasCollision
            ''' come from the file. Model and Entity are filled by AttachProps, and AttachedPed by
            ''' AttachToPed.
            ''' </summary>
            Public Class AttachedProp
                Public Value As Object
                Public ModelName As Object
                Public Model As GTA.Model
                Public Entity As Object
                Public Offset As GTA.Math.Vector3
                Public Rotation As GTA.Math.Vector3
                Public BoneIndex As Integer
                Public AttachedPed As Object
                Public HasCollision As Boolean

                ''' <summary>
                ''' Requires Entity to hold a spawned GTA.Prop. It records the ped, links the prop
                ''' to the bone that BoneLookup2 resolves from BoneIndex, using new copies of Offset
                ''' and Rotation, and then makes a native call on the prop with False. HasCollision
                ''' is not read here.
                ''' </summary>
                Public Sub AttachToPed(ped As GTA.Ped)
                    AttachedPed = ped
                    EntityLinker.kir(DirectCast(Entity, GTA.Entity), DirectCast(AttachedPed, GTA.Entity), 0, BoneLookup2.kit(DirectCast(AttachedPed, GTA.Ped), BoneIndex, BoneLookup2.kis), New GTA.Math.Vector3(Offset.X, Offset.Y, Offset.Z), New GTA.Math.Vector3(Rotation.X, Rotation.Y, Rotation.Z), False, False, False, False, True, False, EntityLinker.kiq)
                    NativeInvoker.jhd(CType(2980682187891773776UL, GTA.Native.Hash), New GTA.Native.InputArgument() {PropAccess.kna(DirectCast(Entity, GTA.Prop), PropAccess.kmz), AttachFlags.jkx(False, AttachFlags.jkw)}, NativeInvoker.jhc)
                End Sub
            End Class

            ''' <summary>
            ''' Selects how ReadConfigValue parses its default and formats its result. tpString has
            ''' no case of its own and uses the string read in Case Else.
            ''' </summary>
            Public Enum TConfigType
                tpInteger = 1
                tpFloat = 2
                tpString = 3
                tpKey = 4
            End Enum
        End Class
    End Class
End Namespace
