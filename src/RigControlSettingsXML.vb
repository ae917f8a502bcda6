' Holds one rig control settings record, read from and written back to rigcontrolsettings.xml in a
' given folder through a DataSet. The constructor loads the file, keeps the first row of its first
' table and fills each private field from the matching column. When a column is missing or cannot
' be converted, that field takes a fixed fallback value instead. Properties expose the fields for
' reading and setting, and Save writes them all back into that same row before rewriting the whole
' file with its schema.
Imports System.Data

''' <summary>
''' Callers construct it with a folder, adjust properties, then call Save; the file must already
''' exist with at least one row, since both steps index Tables(0).Rows(0).
''' </summary>
Public Class RigControlSettingsXML

    ''' <summary>
    ''' The constructor always replaces this default path with rigcontrolsettings.xml in the folder
    ''' it is given.
    ''' </summary>
    Private RigControl_XMLPath As String = Environment.GetFolderPath( _
                                        Environment.SpecialFolder.LocalApplicationData) _
                                        & "\Airlink Express\rigcontrolsettings.xml"
    ''' <summary>
    ''' Replaced by a fresh DataSet in the constructor; that instance is later modified and written
    ''' by Save.
    ''' </summary>
    Private rigControl_ds As New DataSet
    ''' <summary>
    ''' First row of the loaded table, read only in the constructor; Save indexes Rows(0) again
    ''' rather than using it.
    ''' </summary>
    Private rigControl_dr As DataRow

#Region "Public Properties"
    ''' <summary>
    ''' Every field initializer here is overwritten in the constructor, either by the file value or
    ''' by its catch fallback, so these initial values, such as ICOM and 3a, never reach Save.
    ''' </summary>
    Private m_comport As String = ""
    Public Property ComPort() As String
        Get
            Return m_comport
        End Get
        Set(ByVal value As String)
            m_comport = value
        End Set
    End Property

    Private m_baudrate As String = ""
    Public Property BaudRate() As String
        Get
            Return m_baudrate
        End Get
        Set(ByVal value As String)
            m_baudrate = value
        End Set
    End Property

    Private m_databits As String = ""
    Public Property DataBits() As String
        Get
            Return m_databits
        End Get
        Set(ByVal value As String)
            m_databits = value
        End Set
    End Property

    Private m_stopbits As String = ""
    Public Property StopBits() As String
        Get
            Return m_stopbits
        End Get
        Set(ByVal value As String)
            m_stopbits = value
        End Set
    End Property

    Private m_parity As String = ""
    Public Property Parity() As String
        Get
            Return m_parity
        End Get
        Set(ByVal value As String)
            m_parity = value
        End Set
    End Property

    Private m_setDTRHigh As Boolean = True
    Public Property SetDTRHigh() As Boolean
        Get
            Return m_setDTRHigh
        End Get
        Set(ByVal value As Boolean)
            m_setDTRHigh = value
        End Set
    End Property

    Private m_setRTSHigh As Boolean = True
    Public Property SetRTSHigh() As Boolean
        Get
            Return m_setRTSHigh
        End Get
        Set(ByVal value As Boolean)
            m_setRTSHigh = value
        End Set
    End Property

    Private m_setRTSHand As Boolean = False
    Public Property SetRTSHand() As Boolean
        Get
            Return m_setRTSHand
        End Get
        Set(ByVal value As Boolean)
            m_setRTSHand = value
        End Set
    End Property

    Private m_pollingInterval As String = "500"
    Public Property PollingInterval() As String
        Get
            Return m_pollingInterval
        End Get
        Set(ByVal value As String)
            m_pollingInterval = value
        End Set
    End Property

    Private m_radioType As String = "ICOM"
    Public Property RadioType() As String
        Get
            Return m_radioType
        End Get
        Set(ByVal value As String)
            m_radioType = value
        End Set
    End Property
    Private m_icomAddress As String = "3a"
    Public Property IcomAddress() As String
        Get
            Return m_icomAddress
        End Get
        Set(ByVal value As String)
            m_icomAddress = value
        End Set
    End Property

    Private m_ultraNarrow As String = "1500"
    Public Property PassBandUltraNarrow() As String
        Get
            Return m_ultraNarrow
        End Get
        Set(ByVal value As String)
            m_ultraNarrow = value
        End Set
    End Property

    Private m_Narrow As String = "1500"
    Public Property PassBandNarrow() As String
        Get
            Return m_Narrow
        End Get
        Set(ByVal value As String)
            m_Narrow = value
        End Set
    End Property

    Private m_Wide As String = "1500"
    Public Property PassBandWide() As String
        Get
            Return m_Wide
        End Get
        Set(ByVal value As String)
            m_Wide = value
        End Set
    End Property

    Private m_RTTY As String = "2210"
    Public Property PassBandRTTY() As String
        Get
            Return m_RTTY
        End Get
        Set(ByVal value As String)
            m_RTTY = value
        End Set
    End Property

    ''' <summary>
    ''' The three PTT flags are held as text but exposed as Boolean, so each get and set converts
    ''' implicitly; setting True stores the string True, and the constructor normalises file values
    ''' the same way.
    ''' </summary>
    Private m_pttcat As String = "false"
    Public Property PTTCat() As Boolean
        Get
            Return m_pttcat
        End Get
        Set(ByVal value As Boolean)
            m_pttcat = value
        End Set
    End Property

    Private m_pttonrts As String = "false"
    Public Property PTTonRTS() As Boolean
        Get
            Return m_pttonrts
        End Get
        Set(ByVal value As Boolean)
            m_pttonrts = value
        End Set
    End Property

    Private m_pttondtr As String = "false"
    Public Property PTTonDTR() As Boolean
        Get
            Return m_pttondtr
        End Get
        Set(ByVal value As Boolean)
            m_pttondtr = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Writes every field into the first row by column name. A column that the loaded table lacks
    ''' is added first, so that field's default is written too.
    ''' </summary>
    Public Sub Save()
        ' Column names are the lowercase keys used by the constructor; checking all of them first
        ' means the assignments below never hit a missing column.
        For Each name As String In New String() {"comport", "baudrate", "databits", "stopbits", _
                "parity", "setdtrhigh", "setrtshigh", "setrtshand", "pollinginterval", "radiotype", _
                "icomaddress", "ultranarrow", "narrow", "wide", "rtty", "pttcat", "pttonrts", "pttondtr"}
            If Not rigControl_ds.Tables(0).Columns.Contains(name) Then
                rigControl_ds.Tables(0).Columns.Add(name)
            End If
        Next
        rigControl_ds.Tables(0).Rows(0)("comport") = m_comport
        rigControl_ds.Tables(0).Rows(0)("baudrate") = m_baudrate
        rigControl_ds.Tables(0).Rows(0)("databits") = m_databits
        rigControl_ds.Tables(0).Rows(0)("stopbits") = m_stopbits
        rigControl_ds.Tables(0).Rows(0)("parity") = m_parity
        ' Booleans are stored as the text True or False, which CBool in the constructor converts
        ' back.
        rigControl_ds.Tables(0).Rows(0)("setdtrhigh") = m_setDTRHigh.ToString
        rigControl_ds.Tables(0).Rows(0)("setrtshigh") = m_setRTSHigh.ToString
        rigControl_ds.Tables(0).Rows(0)("setrtshand") = m_setRTSHand.ToString
        rigControl_ds.Tables(0).Rows(0)("pollinginterval") = m_pollingInterval
        rigControl_ds.Tables(0).Rows(0)("radiotype") = m_radioType
        rigControl_ds.Tables(0).Rows(0)("icomaddress") = m_icomAddress
        rigControl_ds.Tables(0).Rows(0)("ultranarrow") = m_ultraNarrow
        rigControl_ds.Tables(0).Rows(0)("narrow") = m_Narrow
        rigControl_ds.Tables(0).Rows(0)("wide") = m_Wide
        rigControl_ds.Tables(0).Rows(0)("rtty") = m_RTTY
        rigControl_ds.Tables(0).Rows(0)("pttcat") = m_pttcat
        rigControl_ds.Tables(0).Rows(0)("pttonrts") = m_pttonrts
        rigControl_ds.Tables(0).Rows(0)("pttondtr") = m_pttondtr
        ' AcceptChanges marks the row unchanged before writing; WriteXml with WriteSchema embeds
        ' the table schema, so the next ReadXml restores the columns, including those added above,
        ' instead of inferring them.
        rigControl_ds.AcceptChanges()
        rigControl_ds.WriteXml(RigControl_XMLPath, XmlWriteMode.WriteSchema)
    End Sub
    ''' <summary>
    ''' Throws to the caller if the file cannot be read or holds no table or row; only the per-field
    ''' reads below are guarded.
    ''' </summary>
    Public Sub New(ByVal xmlpath As String)

        RigControl_XMLPath = xmlpath & "\rigcontrolsettings.xml"

        rigControl_ds = New DataSet
        rigControl_ds.ReadXml(RigControl_XMLPath)
        rigControl_dr = rigControl_ds.Tables(0).Rows(0)

        ' Each field is read in its own Try, so one missing column or a DBNull value that CStr
        ' cannot convert falls back to its default without affecting the others.
        Try
            m_comport = CStr(rigControl_dr("comport"))
        Catch ex As Exception
            m_comport = "None"
        End Try
        Try
            m_baudrate = CStr(rigControl_dr("baudrate"))
        Catch ex As Exception
            m_baudrate = "9600"
        End Try
        Try
            m_databits = CStr(rigControl_dr("databits"))
        Catch ex As Exception
            m_databits = "8"
        End Try
        Try
            m_stopbits = CStr(rigControl_dr("stopbits"))
        Catch ex As Exception
            m_stopbits = "1"
        End Try
        Try
            m_parity = CStr(rigControl_dr("parity"))
        Catch ex As Exception
            m_parity = "None"
        End Try
        Try
            ' CBool accepts text such as True or False, as written by Save; text that is neither
            ' Boolean nor numeric falls back to the default.
            m_setDTRHigh = CBool(rigControl_dr("setdtrhigh"))
        Catch ex As Exception
            m_setDTRHigh = True
        End Try
        Try
            m_setRTSHigh = CBool(rigControl_dr("setrtshigh"))
        Catch ex As Exception
            m_setRTSHigh = True
        End Try
        Try
            m_setRTSHand = CBool(rigControl_dr("setrtshand"))
        Catch ex As Exception
            m_setRTSHand = False
        End Try
        Try
            ' Passing through CInt keeps only numeric text in integer form: 0500 is saved as 500,
            ' while text that is not numeric falls back to 500.
            m_pollingInterval = CStr(CInt(rigControl_dr("pollinginterval")))
        Catch ex As Exception
            m_pollingInterval = "500"
        End Try
        Try
            m_radioType = CStr(rigControl_dr("radiotype"))
        Catch ex As Exception
            m_radioType = "Icom"
        End Try
        Try
            m_icomAddress = CStr(rigControl_dr("icomaddress"))
        Catch ex As Exception
            m_icomAddress = "6e"
        End Try
        Try
            m_ultraNarrow = CStr(rigControl_dr("ultranarrow"))
        Catch ex As Exception
            m_ultraNarrow = "1500"
        End Try
        Try
            m_Narrow = CStr(rigControl_dr("narrow"))
        Catch ex As Exception
            m_Narrow = "1500"
        End Try
        Try
            m_Wide = CStr(rigControl_dr("wide"))
        Catch ex As Exception
            m_Wide = "1500"
        End Try
        Try
            m_RTTY = CStr(rigControl_dr("rtty"))
        Catch ex As Exception
            m_RTTY = "2210"
        End Try
        Try
            ' Round-tripping through CBool stores a canonical True or False string, so Save writes
            ' the same form whatever the file held.
            m_pttcat = CStr(CBool(rigControl_dr("pttcat")))
        Catch ex As Exception
            m_pttcat = CStr(False)
        End Try
        Try
            m_pttonrts = CStr(CBool(rigControl_dr("pttonrts")))
        Catch ex As Exception
            m_pttonrts = CStr(False)
        End Try
        Try
            m_pttondtr = CStr(CBool(rigControl_dr("pttondtr")))
        Catch ex As Exception
            m_pttondtr = CStr(False)
        End Try

    End Sub

End Class
