''' <summary>
''' Runs the built program under mono as its own process, naming alice, over a fake Users tree in a
''' temp folder, then checks every sibling profile's settings. Alice has a current file and an Old
''' copy with missing columns. The test expects the Old values to be moved into the current file,
''' with defaults for missing columns and the Old copy left unchanged. Bob has only a current file,
''' which is expected to be kept in Old and rewritten in normalized form with a schema. Carol has no
''' settings folder and dave has an empty one, and both are expected to stay without a file.
''' </summary>
Public Class MainModuleTests

    ''' <summary>The settings folder that MainModule.vb names.</summary>
    Private Const SettingsFolder As String = "Airlink Express"

    <Fact>
    Public Sub MainMigratesEveryProfileBesideTheNamedUser()
        Dim users As String = Path.Combine(NewFolder(), "Users")
        ' Each user's AppData\Local sits under one shared Users folder, so bob, carol and dave are
        ' siblings of alice's profile.
        Dim local = Function(name As String) Path.Combine(users, name, "AppData", "Local")
        Dim alice As String = Path.Combine(local("alice"), SettingsFolder)
        WriteSettings(alice, "comport", "COM1")
        ' Alice's Old copy drops radiotype and icomaddress and pads the interval, which the
        ' asserts below turn into "Icom", "6e" and "750".
        WriteSettings(Path.Combine(alice, "Old"), "comport", "COM3", "pollinginterval", "0750",
                      "radiotype", Nothing, "icomaddress", Nothing)
        Dim aliceOld As Byte() = File.ReadAllBytes(Path.Combine(alice, "Old", FileName))
        Dim bob As String = Path.Combine(local("bob"), SettingsFolder)
        WriteSettings(bob, "pollinginterval", "12.6", "pttonrts", "1")
        Dim bobOriginal As Byte() = File.ReadAllBytes(Path.Combine(bob, FileName))
        Directory.CreateDirectory(local("carol"))
        Dim dave As String = Path.Combine(local("dave"), SettingsFolder)
        Directory.CreateDirectory(dave)

        ' UseShellExecute must be False, or .NET rejects the EnvironmentVariables changes below.
        Dim start As New ProcessStartInfo("mono", """" & GetType(RigControlSettingsXML).Assembly.Location & """ alice") With {
            .UseShellExecute = False}
        ' The running account's name differs from its profile folder's.
        start.EnvironmentVariables("USER") = "asmith"
        ' Under Mono this sends the local application data folder into alice's profile.
        start.EnvironmentVariables("XDG_DATA_HOME") = local("alice")
        ' Lets Mono match the paths regardless of case and backslashes.
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(start)
            program.WaitForExit()
            Assert.Equal(0, program.ExitCode)
        End Using

        Assert.Equal("COM3", ReadField(alice, "comport"))
        Assert.Equal("750", ReadField(alice, "pollinginterval"))
        Assert.Equal("Icom", ReadField(alice, "radiotype"))
        Assert.Equal("6e", ReadField(alice, "icomaddress"))
        Assert.True(HasSchema(alice))
        Assert.Equal(aliceOld, File.ReadAllBytes(Path.Combine(alice, "Old", FileName)))

        ' Bob's untouched original ends up in Old, while his current file has 12.6 rounded to 13
        ' and "1" saved as "True".
        Assert.Equal(bobOriginal, File.ReadAllBytes(Path.Combine(bob, "Old", FileName)))
        Assert.Equal("13", ReadField(bob, "pollinginterval"))
        Assert.Equal("True", ReadField(bob, "pttonrts"))
        Assert.True(HasSchema(bob))

        ' Without a settings folder a profile is skipped, and an empty folder gets no file created
        ' in it.
        Assert.Empty(Directory.GetFileSystemEntries(local("carol")))
        Assert.False(File.Exists(Path.Combine(dave, FileName)))
    End Sub

End Class
