'*** STAND-IN FOR ARCMAP (ArcObjects Carto), WHICH CAN'T BE HAD: LAYOUT ELEMENTS, MAP FRAMES, MAPS AND
'*** LAYERS HELD IN MEMORY; THE PAGE LAYOUT RECORDS WHAT IT WAS ASKED TO REDRAW.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    Public Interface IElement
    End Interface

    Public Interface IElementProperties
        Property Name() As String
        Property CustomProperty() As Object
    End Interface

    Public Interface ITextElement
        Property Text() As String
    End Interface

    Public Interface IGroupElement
        ReadOnly Property ElementCount() As Integer
        ReadOnly Property Element(ByVal Index As Integer) As IElement
        Sub AddElement(ByVal Element As IElement)
    End Interface

    Public Interface IEnumElement
        Sub Reset()
        Function [Next]() As IElement
    End Interface

    Public Interface IFrameElement
    End Interface

    Public Interface IMapFrame
        ReadOnly Property Map() As IMap
    End Interface

    Public Interface IGraphicsContainer
        Sub AddElement(ByVal Element As IElement, ByVal zorder As Integer)
        Sub Reset()
        Function [Next]() As IElement
        Function FindFrame(ByVal frameObject As Object) As IFrameElement
    End Interface

    Public Enum esriViewDrawPhase
        esriViewGraphics = 8
    End Enum

    Public Interface IActiveView
        Sub PartialRefresh(ByVal phase As esriViewDrawPhase, ByVal data As Object, ByVal envelope As IEnvelope)
    End Interface

    Public Interface ILayer
        Property Name() As String
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass() As IFeatureClass
    End Interface

    Public Interface IDisplayTable
        ReadOnly Property DisplayTable() As ITable
    End Interface

    Public Interface IMap
        Property Name() As String
        ReadOnly Property LayerCount() As Integer
        ReadOnly Property Layer(ByVal Index As Integer) As ILayer
        Sub AddLayer(ByVal Layer As ILayer)
    End Interface

    Public Interface IMaps
        ReadOnly Property Count() As Integer
        ReadOnly Property Item(ByVal Index As Integer) As IMap
        Sub Add(ByVal Map As IMap)
    End Interface

    Public Class Element
        Implements IElement, IElementProperties
        Public Property Name() As String Implements IElementProperties.Name
        Public Property CustomProperty() As Object Implements IElementProperties.CustomProperty
    End Class

    Public Class TextElement
        Inherits Element
        Implements ITextElement
        Public Property Text() As String Implements ITextElement.Text
    End Class

    '*** A GROUP ELEMENT IS NOT AN IEnumElement
    Public Class GroupElement
        Inherits Element
        Implements IGroupElement
        Private m_pElements As New List(Of IElement)

        Public ReadOnly Property ElementCount() As Integer Implements IGroupElement.ElementCount
            Get
                Return m_pElements.Count
            End Get
        End Property

        Public ReadOnly Property Element(ByVal Index As Integer) As IElement Implements IGroupElement.Element
            Get
                Return m_pElements(Index)
            End Get
        End Property

        Public Sub AddElement(ByVal pElement As IElement) Implements IGroupElement.AddElement
            m_pElements.Add(pElement)
        End Sub
    End Class

    '*** A MAP FRAME'S ELEMENT NAME IS ITS MAP'S NAME
    Public Class MapFrame
        Inherits Element
        Implements IMapFrame, IFrameElement
        Private m_pMap As IMap

        Public Sub New(ByVal pMap As IMap)
            m_pMap = pMap
            Name = pMap.Name
        End Sub

        Public ReadOnly Property Map() As IMap Implements IMapFrame.Map
            Get
                Return m_pMap
            End Get
        End Property
    End Class

    Public Class PageLayout
        Implements IGraphicsContainer, IActiveView
        Private m_pElements As New List(Of IElement)
        Private m_iPosition As Integer
        '*** EACH PARTIAL REFRESH: THE DRAW PHASE AND THE OBJECT TO REDRAW
        Public ReadOnly Refreshes As New List(Of Tuple(Of esriViewDrawPhase, Object))

        Public Sub AddElement(ByVal pElement As IElement, ByVal zorder As Integer) Implements IGraphicsContainer.AddElement
            m_pElements.Add(pElement)
        End Sub

        Public Sub Reset() Implements IGraphicsContainer.Reset
            m_iPosition = 0
        End Sub

        Public Function [Next]() As IElement Implements IGraphicsContainer.Next
            If m_iPosition >= m_pElements.Count Then Return Nothing
            m_iPosition += 1
            Return m_pElements(m_iPosition - 1)
        End Function

        '*** THE FRAME THAT HOLDS THE MAP; NOTHING FOR NO MAP
        Public Function FindFrame(ByVal frameObject As Object) As IFrameElement Implements IGraphicsContainer.FindFrame
            For Each pElement As IElement In m_pElements
                If TypeOf pElement Is IMapFrame AndAlso Not frameObject Is Nothing Then
                    If CType(pElement, IMapFrame).Map Is frameObject Then Return pElement
                End If
            Next
            Return Nothing
        End Function

        Public Sub PartialRefresh(ByVal phase As esriViewDrawPhase, ByVal data As Object, ByVal envelope As IEnvelope) Implements IActiveView.PartialRefresh
            ' Only records the phase and object; nothing is redrawn and the envelope is dropped,
            ' while ArcMap's PartialRefresh redraws that phase within the envelope.
            Refreshes.Add(Tuple.Create(phase, data))
        End Sub
    End Class

    Public Class Map
        Implements IMap
        Private m_pLayers As New List(Of ILayer)

        Public Property Name() As String Implements IMap.Name

        Public ReadOnly Property LayerCount() As Integer Implements IMap.LayerCount
            Get
                Return m_pLayers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal Index As Integer) As ILayer Implements IMap.Layer
            Get
                Return m_pLayers(Index)
            End Get
        End Property

        Public Sub AddLayer(ByVal pLayer As ILayer) Implements IMap.AddLayer
            m_pLayers.Add(pLayer)
        End Sub
    End Class

    Public Class Maps
        Implements IMaps
        Private m_pMaps As New List(Of IMap)

        Public ReadOnly Property Count() As Integer Implements IMaps.Count
            Get
                Return m_pMaps.Count
            End Get
        End Property

        Public ReadOnly Property Item(ByVal Index As Integer) As IMap Implements IMaps.Item
            Get
                Return m_pMaps(Index)
            End Get
        End Property

        Public Sub Add(ByVal pMap As IMap) Implements IMaps.Add
            m_pMaps.Add(pMap)
        End Sub
    End Class

    '*** ITS DISPLAY TABLE IS ITS FEATURE CLASS, OR THE JOINED TABLE ONCE A TABLE IS JOINED TO IT
    Public Class FeatureLayer
        Implements IFeatureLayer, IDisplayTable
        Private m_pJoinedTable As ITable

        Public Property Name() As String Implements ILayer.Name
        Public Property FeatureClass() As IFeatureClass Implements IFeatureLayer.FeatureClass

        Public Sub Join(ByVal pTable As Table, ByVal sLayerField As String, ByVal sTableField As String)
            m_pJoinedTable = New RelQueryTable(FeatureClass, pTable, sLayerField, sTableField)
        End Sub

        Public ReadOnly Property DisplayTable() As ITable Implements IDisplayTable.DisplayTable
            Get
                If m_pJoinedTable Is Nothing Then Return FeatureClass
                Return m_pJoinedTable
            End Get
        End Property
    End Class

End Namespace
