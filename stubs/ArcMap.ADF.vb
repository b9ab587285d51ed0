'*** STAND-IN FOR ARCMAP (ArcObjects ADF component categories), WHICH CAN'T BE HAD: THE ELEMENT PROPERTY
'*** PAGES CATEGORY HOLDS THE REGISTERED KEYS IN MEMORY, AND THE HOST OFFERS THE PAGES WHOSE KEYS IT HOLDS.
Namespace ESRI.ArcGIS.ADF.CATIDs

    Public Class ElementPropertyPages
        Private Shared s_pKeys As New List(Of String)

        '*** KEYS OF THE FORM HKEY_CLASSES_ROOT\CLSID\{guid}
        Public Shared Sub Register(ByVal regKey As String)
            If Not s_pKeys.Contains(regKey) Then s_pKeys.Add(regKey)
        End Sub

        Public Shared Sub Unregister(ByVal regKey As String)
            s_pKeys.Remove(regKey)
        End Sub

        Public Shared ReadOnly Property Keys() As String()
            Get
                Return s_pKeys.ToArray()
            End Get
        End Property
    End Class

End Namespace
