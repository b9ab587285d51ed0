'*** STAND-IN FOR ARCMAP (ArcObjects Geodatabase), WHICH CAN'T BE HAD: TABLES, ROWS AND FEATURES HELD IN
'*** MEMORY, AND A JOINED TABLE WHOSE ROWS CARRY THE FIELDS OF BOTH TABLES.
Namespace ESRI.ArcGIS.Geodatabase

    Public Interface IField
        ReadOnly Property Name() As String
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount() As Integer
        ReadOnly Property Field(ByVal Index As Integer) As IField
        Function FindField(ByVal Name As String) As Integer
    End Interface

    Public Interface IRow
        ReadOnly Property OID() As Integer
        ReadOnly Property Value(ByVal Index As Integer) As Object
    End Interface

    Public Interface IFeature
        Inherits IRow
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
    End Interface

    Public Interface ITable
        ReadOnly Property Fields() As IFields
        Function GetRow(ByVal OID As Integer) As IRow
    End Interface

    Public Interface IFeatureClass
        Inherits ITable
        Function Search(ByVal filter As Object, ByVal Recycling As Boolean) As IFeatureCursor
    End Interface

    Public Interface IRelQueryTable
        Inherits ITable
    End Interface

    Public Class Field
        Implements IField
        Private m_sName As String

        Public Sub New(ByVal sName As String)
            m_sName = sName
        End Sub

        Public ReadOnly Property Name() As String Implements IField.Name
            Get
                Return m_sName
            End Get
        End Property
    End Class

    Public Class Fields
        Implements IFields
        Friend ReadOnly Names As String()

        Public Sub New(ByVal ParamArray sNames() As String)
            Names = sNames
        End Sub

        Public ReadOnly Property FieldCount() As Integer Implements IFields.FieldCount
            Get
                Return Names.Length
            End Get
        End Property

        Public ReadOnly Property Field(ByVal Index As Integer) As IField Implements IFields.Field
            Get
                Return New Field(Names(Index))
            End Get
        End Property

        '*** THE FIELD'S INDEX, NOT CASE SENSITIVE; -1 WHEN THERE IS NO SUCH FIELD
        Public Function FindField(ByVal Name As String) As Integer Implements IFields.FindField
            Return Array.FindIndex(Names, Function(s) String.Equals(s, Name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class Row
        Implements IRow
        Private m_lOID As Integer
        Friend ReadOnly Values As Object()

        Public Sub New(ByVal lOID As Integer, ByVal vValues() As Object)
            m_lOID = lOID
            Values = vValues
        End Sub

        Public ReadOnly Property OID() As Integer Implements IRow.OID
            Get
                Return m_lOID
            End Get
        End Property

        Public ReadOnly Property Value(ByVal Index As Integer) As Object Implements IRow.Value
            Get
                Return Values(Index)
            End Get
        End Property
    End Class

    Public Class Feature
        Inherits Row
        Implements IFeature

        Public Sub New(ByVal lOID As Integer, ByVal vValues() As Object)
            MyBase.New(lOID, vValues)
        End Sub
    End Class

    '*** ROWS ARE NUMBERED FROM 1 IN THE ORDER THEY ARE ADDED
    Public Class Table
        Implements ITable
        Private m_pFields As Fields
        Friend ReadOnly Rows As New List(Of IRow)

        Public Sub New(ByVal ParamArray sFieldNames() As String)
            m_pFields = New Fields(sFieldNames)
        End Sub

        Public Function AddRow(ByVal ParamArray vValues() As Object) As IRow
            Rows.Add(New Row(Rows.Count + 1, vValues))
            Return Rows(Rows.Count - 1)
        End Function

        Public ReadOnly Property Fields() As IFields Implements ITable.Fields
            Get
                Return m_pFields
            End Get
        End Property

        Public Overridable Function GetRow(ByVal OID As Integer) As IRow Implements ITable.GetRow
            Return Rows.First(Function(pRow) pRow.OID = OID)
        End Function
    End Class

    Public Class FeatureClass
        Inherits Table
        Implements IFeatureClass

        Public Sub New(ByVal ParamArray sFieldNames() As String)
            MyBase.New(sFieldNames)
        End Sub

        Public Function AddFeature(ByVal ParamArray vValues() As Object) As IFeature
            Rows.Add(New Feature(Rows.Count + 1, vValues))
            Return Rows(Rows.Count - 1)
        End Function

        '*** THE FEATURES IN ORDER; NO FILTER IS APPLIED
        Public Function Search(ByVal filter As Object, ByVal Recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            ' Filter and Recycling are ignored: every feature comes back in order, each its own
            ' object, whereas the library applies the query filter and, when recycling, reuses one
            ' feature object.
            Return New FeatureCursor(Rows.GetEnumerator())
        End Function

        Private Class FeatureCursor
            Implements IFeatureCursor
            Private m_pRows As IEnumerator(Of IRow)

            Public Sub New(ByVal pRows As IEnumerator(Of IRow))
                m_pRows = pRows
            End Sub

            Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
                If Not m_pRows.MoveNext() Then Return Nothing
                Return m_pRows.Current
            End Function
        End Class
    End Class

    '*** A SOURCE TABLE JOINED TO A DESTINATION TABLE ON A FIELD OF EACH: A ROW HAS THE SOURCE ROW'S OID AND
    '*** VALUES, THEN THE MATCHING DESTINATION ROW'S VALUES (NULL WHERE NO DESTINATION ROW MATCHES)
    Public Class RelQueryTable
        Inherits Table
        Implements IRelQueryTable
        Private m_pSource As Table
        Private m_pDestination As Table
        Private m_iSourceField As Integer
        Private m_iDestinationField As Integer

        Public Sub New(ByVal pSource As Table, ByVal pDestination As Table, ByVal sSourceField As String, ByVal sDestinationField As String)
            ' The joined table's field names are both tables' bare names in order, such as
            ' PAGE_NAME, DISTRICT_ID, DISTRICT_ID, DISTRICT, whereas the library's joined table
            ' qualifies each name with its table's name.
            MyBase.New(CType(pSource.Fields, Fields).Names.Concat(CType(pDestination.Fields, Fields).Names).ToArray())
            m_pSource = pSource
            m_pDestination = pDestination
            m_iSourceField = pSource.Fields.FindField(sSourceField)
            m_iDestinationField = pDestination.Fields.FindField(sDestinationField)
        End Sub

        Public Overrides Function GetRow(ByVal OID As Integer) As IRow
            Dim pSourceRow As Row = m_pSource.GetRow(OID)
            Dim pMatch As Row = m_pDestination.Rows.FirstOrDefault(Function(pRow) Object.Equals(pRow.Value(m_iDestinationField), pSourceRow.Value(m_iSourceField)))
            Dim vJoined As Object() = Enumerable.Repeat(Of Object)(DBNull.Value, m_pDestination.Fields.FieldCount).ToArray()
            If Not pMatch Is Nothing Then vJoined = pMatch.Values
            Return New Row(OID, pSourceRow.Values.Concat(vJoined).ToArray())
        End Function
    End Class

End Namespace
