'*** STAND-IN FOR ARCMAP (ArcObjects esriSystem), WHICH CAN'T BE HAD: A PLAIN IN-MEMORY PROPERTY SET,
'*** OBJECT COPY AND SET.
Namespace ESRI.ArcGIS.esriSystem

    Public Interface IPropertySet
        ReadOnly Property Count() As Integer
        Function GetProperty(ByVal Name As String) As Object
        Sub SetProperty(ByVal Name As String, ByVal Value As Object)
        Sub RemoveProperty(ByVal Name As String)
        Sub GetAllProperties(ByRef Names As Object, ByRef Values As Object)
    End Interface

    '*** NAMES ARE NOT CASE SENSITIVE; READING A NAME THAT IS NOT IN THE SET RAISES
    Public Class PropertySet
        Implements IPropertySet
        Private m_pProperties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property Count() As Integer Implements IPropertySet.Count
            Get
                Return m_pProperties.Count
            End Get
        End Property

        Public Function GetProperty(ByVal Name As String) As Object Implements IPropertySet.GetProperty
            If Not m_pProperties.ContainsKey(Name) Then
                Throw New ArgumentException("The property set has no property " & Name & ".")
            End If
            Return m_pProperties(Name)
        End Function

        Public Sub SetProperty(ByVal Name As String, ByVal Value As Object) Implements IPropertySet.SetProperty
            m_pProperties(Name) = Value
        End Sub

        Public Sub RemoveProperty(ByVal Name As String) Implements IPropertySet.RemoveProperty
            m_pProperties.Remove(Name)
        End Sub

        Public Sub GetAllProperties(ByRef Names As Object, ByRef Values As Object) Implements IPropertySet.GetAllProperties
            Names = m_pProperties.Keys.ToArray()
            Values = m_pProperties.Values.ToArray()
        End Sub
    End Class

    Public Interface IObjectCopy
        Function Copy(ByVal pInObject As Object) As Object
    End Interface

    '*** A PROPERTY SET IS COPIED WITH THE PROPERTY SETS NESTED IN IT; ANY OTHER VALUE IS RETURNED AS IT IS
    Public Class ObjectCopy
        Implements IObjectCopy

        Public Function Copy(ByVal pInObject As Object) As Object Implements IObjectCopy.Copy
            ' ArcObjects' ObjectCopy copies any object that supports IPersistStream. Here any
            ' value that is not a property set comes back as the same reference, so changing such
            ' a value through the copy also changes it in the source.
            If Not TypeOf pInObject Is IPropertySet Then Return pInObject
            Dim pSource As IPropertySet = pInObject
            Dim pCopy As IPropertySet = New PropertySet
            Dim vNames As Object = Nothing
            Dim vValues As Object = Nothing
            pSource.GetAllProperties(vNames, vValues)
            For i As Integer = 0 To pSource.Count - 1
                pCopy.SetProperty(vNames(i), Copy(vValues(i)))
            Next
            Return pCopy
        End Function
    End Class

    Public Interface ISet
        ReadOnly Property Count() As Integer
        Sub Reset()
        Function [Next]() As Object
    End Interface

    '*** THE HOST FILLS THIS SET WITH THE SELECTED ELEMENTS
    Public Class SetClass
        Implements ISet
        Private m_pItems As New List(Of Object)
        Private m_iPosition As Integer

        Public Sub Add(ByVal pItem As Object)
            m_pItems.Add(pItem)
        End Sub

        Public ReadOnly Property Count() As Integer Implements ISet.Count
            Get
                Return m_pItems.Count
            End Get
        End Property

        Public Sub Reset() Implements ISet.Reset
            m_iPosition = 0
        End Sub

        '*** NOTHING AFTER THE LAST ITEM
        Public Function [Next]() As Object Implements ISet.Next
            If m_iPosition >= m_pItems.Count Then Return Nothing
            m_iPosition += 1
            Return m_pItems(m_iPosition - 1)
        End Function
    End Class

End Namespace
