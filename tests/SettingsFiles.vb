''' <summary>
''' Writes and reads settings files for the tests, each in a temp folder of its own.
''' </summary>
Module SettingsFiles

    Public Const FileName As String = "rigcontrolsettings.xml"

    Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Writes a full settings row as a DataSet without schema; each pair of changes sets a field,
    ''' or drops it when the value is Nothing.
    ''' </summary>
    Sub WriteSettings(ByVal folder As String, ByVal ParamArray changes As String())
        Dim fields As New Dictionary(Of String, String) From {
            {"comport", "COM1"}, {"baudrate", "9600"}, {"databits", "8"}, {"stopbits", "1"},
            {"parity", "None"}, {"setdtrhigh", "True"}, {"setrtshigh", "True"},
            {"setrtshand", "False"}, {"pollinginterval", "500"}, {"radiotype", "Yaesu"},
            {"icomaddress", "5e"}, {"ultranarrow", "1500"}, {"narrow", "1500"}, {"wide", "1500"},
            {"rtty", "2210"}, {"pttcat", "False"}, {"pttonrts", "False"}, {"pttondtr", "False"}}
        For i As Integer = 0 To changes.Length - 1 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        Dim row As New XElement("Table1", From f In fields Where f.Value IsNot Nothing
                                          Select New XElement(f.Key, f.Value))
        Directory.CreateDirectory(folder)
        Call New XElement("NewDataSet", row).Save(Path.Combine(folder, FileName))
    End Sub

    Function ReadField(ByVal folder As String, ByVal name As String) As String
        Return XElement.Load(Path.Combine(folder, FileName)).Element("Table1").Element(name).Value
    End Function

    Function HasSchema(ByVal folder As String) As Boolean
        Dim xs As XNamespace = "http://www.w3.org/2001/XMLSchema"
        Return XElement.Load(Path.Combine(folder, FileName)).Element(xs + "schema") IsNot Nothing
    End Function

End Module
