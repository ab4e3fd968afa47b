''' <summary>
''' The contents of Settings.xml: one table Settings of Name and Value pairs.
''' </summary>
Public Class SettingsStore
    Inherits DataSet

    Public Sub New()
        ' ReadXml puts rows into the table whose name matches the XML element, and the Settings
        ' property also looks the table up by name, so the name must stay Settings.
        Tables.Add(New SettingsDataTable())
    End Sub

    Public ReadOnly Property Settings As SettingsDataTable
        Get
            Return CType(Tables("Settings"), SettingsDataTable)
        End Get
    End Property

    Public Class SettingsDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Settings")
            Columns.Add("Name", GetType(String))
            Columns.Add("Value", GetType(String))
        End Sub

        Protected Overrides Function GetRowType() As Type
            ' Together with NewRowFromBuilder, this makes the table create SettingsRow objects, so
            ' that rows loaded by ReadXml can be cast to SettingsRow in For Each loops.
            Return GetType(SettingsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New SettingsRow(builder)
        End Function
    End Class

    Public Class SettingsRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property Name As String
            Get
                ' CStr of an empty (DBNull) cell throws InvalidCastException, so every setting
                ' needs both a Name and a Value.
                Return CStr(Me("Name"))
            End Get
        End Property

        Public ReadOnly Property Value As String
            Get
                Return CStr(Me("Value"))
            End Get
        End Property
    End Class
End Class
