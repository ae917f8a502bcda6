''' <summary>
''' Checks RigControlSettingsXML, which loads rigcontrolsettings.xml from the folder passed to New,
''' exposes each column as a property and writes the file back with Save. Each test writes a fresh
''' file in its own temp folder, so no state carries between tests.
''' </summary>
Public Class RigControlSettingsXMLTests

    <Fact>
    Public Sub MissingColumnsTakeTheCatchDefaultsWhileOthersKeepTheFile()
        Dim folder As String = NewFolder()
        ' Dropped columns take "None", "Icom" and "6e", while baudrate and parity move off the
        ' helper's defaults to show that present values come from the file.
        WriteSettings(folder, "comport", Nothing, "radiotype", Nothing, "icomaddress", Nothing,
                      "baudrate", "4800", "parity", "Even")
        Dim rc As New RigControlSettingsXML(folder)
        Assert.Equal("None", rc.ComPort)
        Assert.Equal("Icom", rc.RadioType)
        Assert.Equal("6e", rc.IcomAddress)
        Assert.Equal("4800", rc.BaudRate)
        Assert.Equal("Even", rc.Parity)
    End Sub

    ''' <summary>
    ''' Padding is stripped, 12.6 rounds up to 13 and text that is not a number falls back to 500.
    ''' </summary>
    <Theory>
    <InlineData("0500", "500")>
    <InlineData("12.6", "13")>
    <InlineData("fast", "500")>
    Public Sub PollingIntervalIsNormalizedToAWholeNumber(ByVal stored As String, ByVal expected As String)
        Dim folder As String = NewFolder()
        WriteSettings(folder, "pollinginterval", stored)
        Assert.Equal(expected, New RigControlSettingsXML(folder).PollingInterval)
    End Sub

    <Fact>
    Public Sub PttFlagsReadAsBooleanAndSaveAsTrueOrFalse()
        Dim folder As String = NewFolder()
        ' "1" reads as True and "false" as False, and Save writes both back capitalized.
        WriteSettings(folder, "pttcat", "1", "pttonrts", "false")
        Dim rc As New RigControlSettingsXML(folder)
        Assert.True(rc.PTTCat)
        Assert.False(rc.PTTonRTS)
        rc.Save()
        Assert.Equal("True", ReadField(folder, "pttcat"))
        Assert.Equal("False", ReadField(folder, "pttonrts"))
    End Sub

    <Fact>
    Public Sub SaveWritesTheSchemaAndTheValuesReadBack()
        Dim folder As String = NewFolder()
        WriteSettings(folder)
        Dim rc As New RigControlSettingsXML(folder)
        rc.ComPort = "COM9"
        rc.PollingInterval = "250"
        rc.SetRTSHand = True
        rc.PTTonDTR = True
        rc.Save()
        ' Save writes an inline xs:schema element as a child of the root, and a second instance
        ' reads the changed values back.
        Assert.True(HasSchema(folder))
        Dim again As New RigControlSettingsXML(folder)
        Assert.Equal("COM9", again.ComPort)
        Assert.Equal("250", again.PollingInterval)
        Assert.True(again.SetRTSHand)
        Assert.True(again.PTTonDTR)
    End Sub

    <Fact>
    Public Sub NewThrowsWithoutAFileAndSaveWritesAMissingColumnsDefault()
        Dim folder As String = NewFolder()
        ' ThrowsAny also accepts subclasses such as FileNotFoundException.
        Assert.ThrowsAny(Of IOException)(Function() New RigControlSettingsXML(folder))
        WriteSettings(folder, "rtty", Nothing)
        Dim rc As New RigControlSettingsXML(folder)
        rc.Save()
        ' 2210 is also the helper's own default, so this shows that Save writes the dropped column
        ' again.
        Assert.Equal("2210", ReadField(folder, "rtty"))
    End Sub

End Class
