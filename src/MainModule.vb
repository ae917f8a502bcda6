''' <summary>
''' Migrates the rig control settings file of each local user profile. Main derives every profile's
''' Airlink Express folder from the running user's local application data path and backs up other
''' profiles' settings into an Old subfolder. It then passes each folder to
''' ConvertRigControlSettings, which loads the file, takes any values from the Old copy and saves it
''' with every known column present.
''' </summary>
Module MainModule

    Sub Main(ByVal args() As String)
        ' Main needs at least one argument: the profile name that is converted without a backup.
        Dim userName As String = args(0)
        Dim userDir As String = Environment.GetFolderPath( _
                                    Environment.SpecialFolder.LocalApplicationData)
        ' Splits at the profile folder two levels up, whatever its name: C:\Users\<name>\AppData\Local
        ' gives C:\Users\ and \AppData\Local, the parts around each profile's folder name.
        Dim profile As IO.DirectoryInfo = New IO.DirectoryInfo(userDir).Parent.Parent

        Dim folder As String = profile.Parent.FullName & IO.Path.DirectorySeparatorChar
        Dim dirPostPart As String = userDir.Substring(profile.FullName.Length)

        Dim di As New IO.DirectoryInfo(folder)
        For Each subDir As IO.DirectoryInfo In di.GetDirectories
            Dim path As String = folder & subDir.Name & dirPostPart & "\Airlink Express"
            ' Failures, such as an unreadable profile or a missing settings file, are swallowed so
            ' the next profile is still tried.
            Try
                If subDir.Name = userName Then
                    ConvertRigControlSettings(path)
                Else
                    If IO.Directory.Exists(path) Then
                        If Not IO.Directory.Exists(path & "\Old") Then
                            IO.Directory.CreateDirectory(path & "\Old")
                        End If
                        If IO.File.Exists(path & "\rigcontrolsettings.xml") Then
                            ' Old is overwritten with the current file, so the conversion reads
                            ' back the same values and the save mainly adds missing columns.
                            IO.File.Copy(path & "\rigcontrolsettings.xml", path & "\Old\rigcontrolsettings.xml", True)
                        End If
                        ConvertRigControlSettings(path)
                    End If
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub

    Private Sub ConvertRigControlSettings(ByVal settingsDir As String)
        Dim rcxml As New RigControlSettingsXML(settingsDir)
        ' For the named user no backup is made first, so Old values apply only if a copy already
        ' exists.
        If IO.File.Exists(settingsDir & "\Old\rigcontrolsettings.xml") Then
            Dim rcxmlOld As New RigControlSettingsXML(settingsDir & "\Old")
            rcxml.BaudRate = rcxmlOld.BaudRate
            rcxml.ComPort = rcxmlOld.ComPort
            rcxml.DataBits = rcxmlOld.DataBits
            rcxml.IcomAddress = rcxmlOld.IcomAddress
            rcxml.Parity = rcxmlOld.Parity
            rcxml.PassBandNarrow = rcxmlOld.PassBandNarrow
            rcxml.PassBandRTTY = rcxmlOld.PassBandRTTY
            rcxml.PassBandUltraNarrow = rcxmlOld.PassBandUltraNarrow
            rcxml.PassBandWide = rcxmlOld.PassBandWide
            rcxml.PollingInterval = rcxmlOld.PollingInterval
            rcxml.RadioType = rcxmlOld.RadioType
            rcxml.SetDTRHigh = rcxmlOld.SetDTRHigh
            rcxml.SetRTSHigh = rcxmlOld.SetRTSHigh
            rcxml.SetRTSHand = rcxmlOld.SetRTSHand
            rcxml.StopBits = rcxmlOld.StopBits
            rcxml.PTTCat = rcxmlOld.PTTCat
            rcxml.PTTonRTS = rcxmlOld.PTTonRTS
            rcxml.PTTonDTR = rcxmlOld.PTTonDTR
        End If
        rcxml.Save()
    End Sub

End Module
