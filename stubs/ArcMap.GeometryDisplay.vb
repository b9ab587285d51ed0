'*** STAND-IN FOR ARCMAP (ArcObjects Geometry and Display), WHICH CAN'T BE HAD: ONLY WHAT ImageFromSymbol,
'*** CreateSymShape AND CreateTransFromDC NAME, PLAINLY. NOTHING DRAWS.
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geometry

    Public Interface IGeometry
    End Interface

    ''' <summary>
    ''' IPoint here has no members, unlike ArcObjects' IPoint, which exposes X, Y and PutCoords; to
    ''' read the coordinates of a point that LowerLeft, LowerRight or Centroid return, cast it to
    ''' this Point class and use its read-only X and Y fields.
    ''' </summary>
    Public Interface IPoint
        Inherits IGeometry
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        ReadOnly Property LowerLeft() As IPoint
        ReadOnly Property LowerRight() As IPoint
        Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double)
    End Interface

    Public Interface IArea
        ReadOnly Property Centroid() As IPoint
    End Interface

    Public Interface IPolyline
        Inherits IGeometry
        Property FromPoint() As IPoint
        Property ToPoint() As IPoint
    End Interface

    Public Class Point
        Implements IPoint
        Public ReadOnly X As Double
        Public ReadOnly Y As Double

        Public Sub New(ByVal dX As Double, ByVal dY As Double)
            X = dX
            Y = dY
        End Sub
    End Class

    Public Class EnvelopeClass
        Implements IEnvelope, IArea
        Private m_dXMin, m_dYMin, m_dXMax, m_dYMax As Double

        Public Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double) Implements IEnvelope.PutCoords
            m_dXMin = XMin
            m_dYMin = YMin
            m_dXMax = XMax
            m_dYMax = YMax
        End Sub

        Public ReadOnly Property LowerLeft() As IPoint Implements IEnvelope.LowerLeft
            Get
                Return New Point(m_dXMin, m_dYMin)
            End Get
        End Property

        Public ReadOnly Property LowerRight() As IPoint Implements IEnvelope.LowerRight
            Get
                Return New Point(m_dXMax, m_dYMin)
            End Get
        End Property

        Public ReadOnly Property Centroid() As IPoint Implements IArea.Centroid
            Get
                Return New Point((m_dXMin + m_dXMax) / 2, (m_dYMin + m_dYMax) / 2)
            End Get
        End Property
    End Class

    Public Class PolylineClass
        Implements IPolyline
        Public Property FromPoint() As IPoint Implements IPolyline.FromPoint
        Public Property ToPoint() As IPoint Implements IPolyline.ToPoint
    End Class

End Namespace

Namespace ESRI.ArcGIS.Display

    Public Interface ITransformation
    End Interface

    Public Structure tagRECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    Public Interface IDisplayTransformation
        Inherits ITransformation
        Property VisibleBounds() As IEnvelope
        Property DeviceFrame() As tagRECT
        Property Resolution() As Double
    End Interface

    Public Class DisplayTransformation
        Implements IDisplayTransformation
        Public Property VisibleBounds() As IEnvelope Implements IDisplayTransformation.VisibleBounds
        Public Property DeviceFrame() As tagRECT Implements IDisplayTransformation.DeviceFrame
        Public Property Resolution() As Double Implements IDisplayTransformation.Resolution
    End Class

    Public Interface ISymbol
        Sub SetupDC(ByVal hDC As Integer, ByVal Transformation As ITransformation)
        Sub Draw(ByVal Geometry As IGeometry)
        Sub ResetDC()
    End Interface

    Public Interface IMarkerSymbol
    End Interface

    Public Interface ILineSymbol
    End Interface

    Public Interface ITextSymbol
    End Interface

End Namespace
