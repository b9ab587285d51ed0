'*** REPLACEMENT FOR THE MAP BOOK'S MLCSeriesIndex LIBRARY, WHICH CAN'T BE HAD. A GROUP ELEMENT IS A SERIES
'*** INDEX WHEN IT HOLDS "SeriesIndexProperties": ITS Listings (STREET NAMES, SAY), ListingsPerPage AND
'*** DefaultPage. THE LISTINGS ARE SORTED AND FILL THE PAGES IN TURN.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem

Namespace MLCSeriesIndex

    Public Class MLCSeriesIndexManager
        Private m_sListings As String() = {}
        Private m_lListingsPerPage As Integer
        Private m_lDefaultPage As Integer

        Public Function IsSeriesIndexElement(ByVal pGroupElement As IGroupElement) As Boolean
            Return Not GetSelriNexProperties(pGroupElement, "SeriesIndexProperties") Is Nothing
        End Function

        '*** FALSE WITH NO LISTINGS OR NO LISTINGS A PAGE
        Public Function CanDrawIndex(ByVal pGroupElement As IGroupElement) As Boolean
            Dim pProperties As IPropertySet = GetSelriNexProperties(pGroupElement, "SeriesIndexProperties")
            Return pProperties.GetProperty("Listings").Length > 0 And pProperties.GetProperty("ListingsPerPage") > 0
        End Function

        Public Sub SetIndexElement(ByVal pGroupElement As IGroupElement)
            Dim pProperties As IPropertySet = GetSelriNexProperties(pGroupElement, "SeriesIndexProperties")
            m_sListings = CType(pProperties.GetProperty("Listings"), String()).Clone()
            Array.Sort(m_sListings, StringComparer.CurrentCultureIgnoreCase)
            m_lListingsPerPage = pProperties.GetProperty("ListingsPerPage")
            m_lDefaultPage = pProperties.GetProperty("DefaultPage")
        End Sub

        Public ReadOnly Property PageCount() As Integer
            Get
                Return (m_sListings.Length + m_lListingsPerPage - 1) \ m_lListingsPerPage
            End Get
        End Property

        Public ReadOnly Property DefaultPage() As Integer
            Get
                Return m_lDefaultPage
            End Get
        End Property

        '*** "" FOR A PAGE OUTSIDE THE INDEX
        Public Function FirstListing(ByVal PageNumber As Integer) As String
            Return Listing(PageNumber, (PageNumber - 1) * m_lListingsPerPage)
        End Function

        Public Function LastListing(ByVal PageNumber As Integer) As String
            Return Listing(PageNumber, Math.Min(PageNumber * m_lListingsPerPage, m_sListings.Length) - 1)
        End Function

        Private Function Listing(ByVal PageNumber As Integer, ByVal Index As Integer) As String
            If PageNumber < 1 Or PageNumber > PageCount Then Return ""
            Return m_sListings(Index)
        End Function
    End Class

End Namespace
