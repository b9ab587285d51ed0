'*** REPLACEMENT FOR THE MAP BOOK'S MLCMapSeries LIBRARY, WHICH CAN'T BE HAD. A MAP FRAME IS A MAP SERIES
'*** FRAME WHEN IT HOLDS "MapSeriesProperties": IndexLayerName (A FEATURE LAYER OF THE FRAME'S MAP),
'*** StartingPage, DefaultPage AND THE ADJACENT-PAGE KEYS. ITS PAGES ARE THE INDEX LAYER'S FEATURES IN ORDER.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace MLCMapSeries

    Public Class MLCMapSeriesManager
        Private m_pProperties As IPropertySet
        Private m_pIndexLayer As IFeatureLayer
        Private m_pPages As New List(Of IFeature)

        Public Sub Reset()
            m_pProperties = Nothing
            m_pIndexLayer = Nothing
            m_pPages = New List(Of IFeature)
        End Sub

        Public Function IsMapSeriesFrame(ByVal pMapFrame As IMapFrame) As Boolean
            Return Not GetSelriNexProperties(pMapFrame, "MapSeriesProperties") Is Nothing
        End Function

        '*** FALSE WHEN THE INDEX LAYER IS MISSING OR HAS NO FEATURES
        Public Function CanDrawPages(ByVal pMapFrame As IMapFrame) As Boolean
            Dim pIndexLayer As IFeatureLayer = FindIndexLayer(pMapFrame)
            Return Not pIndexLayer Is Nothing AndAlso Pages(pIndexLayer).Count > 0
        End Function

        Public Sub SetMapFrame(ByVal pMapFrame As IMapFrame)
            m_pProperties = GetSelriNexProperties(pMapFrame, "MapSeriesProperties")
            m_pIndexLayer = FindIndexLayer(pMapFrame)
            m_pPages = Pages(m_pIndexLayer)
        End Sub

        Public ReadOnly Property IndexLayer() As IFeatureLayer
            Get
                Return m_pIndexLayer
            End Get
        End Property

        Public ReadOnly Property PageCount() As Integer
            Get
                Return m_pPages.Count
            End Get
        End Property

        Public ReadOnly Property StartingPage() As Integer
            Get
                Return m_pProperties.GetProperty("StartingPage")
            End Get
        End Property

        Public ReadOnly Property DefaultPage() As Integer
            Get
                Return m_pProperties.GetProperty("DefaultPage")
            End Get
        End Property

        '*** Index IS THE PAGE'S POSITION IN THE SERIES, FROM 1
        Public Function GetPageFeature(ByVal Index As Integer) As IFeature
            Return m_pPages(Index - 1)
        End Function

        '*** THE FEATURE'S PAGE NUMBER: ITS POSITION OFFSET BY THE STARTING PAGE
        Public Function GetPageNumber(ByVal pFeature As IFeature) As Integer
            Return m_pPages.FindIndex(Function(pPage) pPage.OID = pFeature.OID) + StartingPage
        End Function

        Private Function FindIndexLayer(ByVal pMapFrame As IMapFrame) As IFeatureLayer
            Dim pProperties As IPropertySet = GetSelriNexProperties(pMapFrame, "MapSeriesProperties")
            If pProperties Is Nothing Then Return Nothing
            Dim sName As String = pProperties.GetProperty("IndexLayerName")
            For i As Integer = 0 To pMapFrame.Map.LayerCount - 1
                If TypeOf pMapFrame.Map.Layer(i) Is IFeatureLayer And pMapFrame.Map.Layer(i).Name = sName Then
                    Return pMapFrame.Map.Layer(i)
                End If
            Next
            Return Nothing
        End Function

        Private Function Pages(ByVal pIndexLayer As IFeatureLayer) As List(Of IFeature)
            Dim pPages As New List(Of IFeature)
            Dim pCursor As IFeatureCursor = pIndexLayer.FeatureClass.Search(Nothing, False)
            Dim pFeature As IFeature = pCursor.NextFeature
            While Not pFeature Is Nothing
                pPages.Add(pFeature)
                pFeature = pCursor.NextFeature
            End While
            Return pPages
        End Function
    End Class

End Namespace
