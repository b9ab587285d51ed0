'*** STAND-IN FOR ARCMAP (ArcObjects ArcMapUI), WHICH CAN'T BE HAD: A DOCUMENT IN LAYOUT VIEW, WHOSE PAGE
'*** LAYOUT IS ALSO ITS ACTIVE VIEW.
Imports ESRI.ArcGIS.Carto

Namespace ESRI.ArcGIS.ArcMapUI

    Public Interface IMxDocument
        ReadOnly Property PageLayout() As IGraphicsContainer
        ReadOnly Property Maps() As IMaps
        ReadOnly Property ActiveView() As IActiveView
    End Interface

    Public Class MxDocument
        Implements IMxDocument
        Private m_pPageLayout As New PageLayout
        Private m_pMaps As New Maps

        Public ReadOnly Property PageLayout() As IGraphicsContainer Implements IMxDocument.PageLayout
            Get
                Return m_pPageLayout
            End Get
        End Property

        Public ReadOnly Property Maps() As IMaps Implements IMxDocument.Maps
            Get
                Return m_pMaps
            End Get
        End Property

        Public ReadOnly Property ActiveView() As IActiveView Implements IMxDocument.ActiveView
            Get
                Return m_pPageLayout
            End Get
        End Property
    End Class

End Namespace
