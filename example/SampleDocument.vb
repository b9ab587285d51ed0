'*** THE SAMPLE DOCUMENT, BUILT AS ARCMAP WOULD LOAD IT FROM ITS FILE: A MAP SERIES FRAME WHOSE INDEX LAYER IS
'*** JOINED TO A TABLE, A THEMATIC FRAME, A SERIES INDEX, A BOOK WHOSE ACTIVE LAYOUT IS A SECTION TEMPLATE, AND
'*** A SERIES TEXT ELEMENT FOR EACH SOURCE.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports MLCBookLayouts
Imports MLCTOCLayouts
Imports ZalteVia

Public Module SampleDocument
    ''' <summary>
    ''' Passed to AppRef.OpenDocument as the only template, so it is also the last, where the
    ''' document's own path goes.
    ''' </summary>
    Public Const DocumentPath As String = "C:\Atlas\Downtown Atlas.mxd"

    Public Function Open() As IMxDocument
        Dim pDocument As IMxDocument = New MxDocument

        '*** MAP SERIES: THE GRID LAYER'S PAGES, JOINED TO THE DISTRICTS TABLE; THE SERIES STARTS AT PAGE 2
        Dim pGrid As New FeatureClass("PAGE_NAME", "DISTRICT_ID")
        ' Features are numbered 1, 2, 3 as added; DISTRICT_ID is the field the join below matches
        ' on.
        pGrid.AddFeature("A1", 1)
        pGrid.AddFeature("A2", 2)
        pGrid.AddFeature("B1", 1)
        Dim pDistricts As New Table("DISTRICT_ID", "DISTRICT")
        pDistricts.AddRow(1, "Harbor")
        pDistricts.AddRow(2, "Old Town")
        Dim pGridLayer As New FeatureLayer With {.Name = "Grid", .FeatureClass = pGrid}
        ' Through the join, the layer's display table gives feature 3 as B1, 1, 1, Harbor: the
        ' grid values, then the matching district row.
        pGridLayer.Join(pDistricts, "DISTRICT_ID", "DISTRICT_ID")
        Dim pMapSeries As IPropertySet = New PropertySet
        pMapSeries.SetProperty("IndexLayerName", "Grid")
        pMapSeries.SetProperty("StartingPage", 2)
        pMapSeries.SetProperty("DefaultPage", 5)
        pMapSeries.SetProperty("HasAdjacentLabels", True)
        ' Every adjacent-page property is first set empty so each key exists; the two lines below
        ' then overwrite just AdjacentAll and AdjacentTopBest.
        For Each sSide As String In {"All", "TopAll", "TopBest", "BottomAll", "BottomBest", "LeftAll", "LeftBest", "RightAll", "RightBest", "TopLeft", "TopRight", "BottomLeft", "BottomRight"}
            pMapSeries.SetProperty("Adjacent" & sSide, "")
        Next
        pMapSeries.SetProperty("AdjacentAll", "10, 4, 9")
        pMapSeries.SetProperty("AdjacentTopBest", "4")
        AddFrame(pDocument, "Grid Map", pGridLayer, "MapSeriesProperties", pMapSeries)

        '*** THEMATIC SERIES: ONE THEME A PAGE
        Dim pThematicSeries As IPropertySet = New PropertySet
        ' Each theme is a property set with ID, Name and CustomText1 through CustomText4; the
        ' array order is the theme order.
        pThematicSeries.SetProperty("Themes", New IPropertySet() {Theme(7, "Zoning", "Adopted 2024"), Theme(9, "Flood Zones", "Revised 2025")})
        AddFrame(pDocument, "Land Use Map", Nothing, "ThematicSeriesProperties", pThematicSeries)

        '*** SERIES INDEX: STREET NAMES, TWO A PAGE
        Dim pSeriesIndex As IPropertySet = New PropertySet
        pSeriesIndex.SetProperty("Listings", New String() {"Oak Avenue", "Main Street", "Elm Road", "Birch Lane", "Cedar Court"})
        pSeriesIndex.SetProperty("ListingsPerPage", 2)
        pSeriesIndex.SetProperty("DefaultPage", 9)
        ' The listings hang two levels down: CustomProperty, then SelriNexProperties, then
        ' SeriesIndexProperties.
        Dim pStreetIndex As New GroupElement With {.Name = "Street Index", .CustomProperty = SelriNexProperties("SeriesIndexProperties", pSeriesIndex)}
        pStreetIndex.AddElement(New TextElement With {.Name = "Street Index Listing", .Text = "Birch Lane  C3"})
        ' The layout keeps elements in the order added, so Next returns the Grid Map frame, the
        ' Land Use Map frame, the street index and then the four series text elements.
        pDocument.PageLayout.AddElement(pStreetIndex, 0)

        '*** THE BOOK: TWO COVER PAGES, THEN FOUR GRID PAGES; THE GRID PAGES' TEMPLATE IS ACTIVE
        MLCBookLayoutManager.AddBook("B1", "Downtown Atlas")
        MLCBookLayoutManager.AddTemplate("T0", "Cover")
        MLCBookLayoutManager.AddTemplate("T1", "Grid Pages")
        MLCBookLayoutManager.AddSection("B1", "S0", "Front Matter")
        MLCBookLayoutManager.AddSection("B1", "S1", "Map Pages")
        ' Section S0 gets pages 1 and 2 on the cover template and S1 gets pages 1 to 4 on the grid
        ' template: lPage 3 adds only S1's third page.
        For lPage As Integer = 1 To 4
            If lPage <= 2 Then MLCBookLayoutManager.AddSectionPage("S0", "T0", lPage)
            MLCBookLayoutManager.AddSectionPage("S1", "T1", lPage)
        Next
        MLCTOCLayoutsManager.Activate("T1", "Grid Pages", "SectionTemplate")

        '*** ONE SERIES TEXT ELEMENT FOR EACH SOURCE
        AddSeriesText(pDocument, "Page Label", "Layout", "", "$$BOOK_NAME, page $$PAGE_NUMBER of $$BOOK_PAGE_COUNT")
        AddSeriesText(pDocument, "Grid Label", "MapSeriesFrame", "Grid Map", "Grid [PAGE_NAME] ([DISTRICT]), page $$PAGE_NUMBER; next to $$ADJACENT_PAGE_ALL")
        AddSeriesText(pDocument, "Theme Label", "ThematicSeriesFrame", "Land Use Map", "$$THEME_NAME: $$CUSTOM_TEXT_1")
        AddSeriesText(pDocument, "Index Label", "SeriesIndexElement", "Street Index", "$$FIRST_LISTING to $$LAST_LISTING")

        ' Comes after every element is in place; from here AppRef hands this document to any code
        ' that asks the application for it.
        AppRef.OpenDocument(pDocument, DocumentPath)
        Return pDocument
    End Function

    '*** THE MAP BOOK KEEPS ITS DATA IN AN ELEMENT'S CUSTOM PROPERTY, UNDER "SelriNexProperties"
    Private Function SelriNexProperties(ByVal sName As String, ByVal pProperties As IPropertySet) As IPropertySet
        ' Wraps the series properties in two sets, so GetProperty("SelriNexProperties") and then
        ' GetProperty(sName) on the result reaches pProperties.
        Dim pSelriNexProperties As IPropertySet = New PropertySet
        pSelriNexProperties.SetProperty(sName, pProperties)
        Dim pCustomProperty As IPropertySet = New PropertySet
        pCustomProperty.SetProperty("SelriNexProperties", pSelriNexProperties)
        Return pCustomProperty
    End Function

    Private Sub AddFrame(ByVal pDocument As IMxDocument, ByVal sMapName As String, ByVal pLayer As ILayer, ByVal sSeriesName As String, ByVal pSeriesProperties As IPropertySet)
        ' The map's name must be set before the frame is built, since MapFrame copies it once as
        ' the frame's name; the series text elements below refer to Grid Map and Land Use Map by
        ' that name.
        Dim pMap As IMap = New Map With {.Name = sMapName}
        ' The thematic frame passes Nothing and so gets a map with no layers.
        If Not pLayer Is Nothing Then pMap.AddLayer(pLayer)
        pDocument.Maps.Add(pMap)
        pDocument.PageLayout.AddElement(New MapFrame(pMap) With {.CustomProperty = SelriNexProperties(sSeriesName, pSeriesProperties)}, 0)
    End Sub

    Private Function Theme(ByVal lID As Integer, ByVal sName As String, ByVal sCustomText1 As String) As IPropertySet
        Dim pTheme As IPropertySet = New PropertySet
        pTheme.SetProperty("ID", lID)
        pTheme.SetProperty("Name", sName)
        pTheme.SetProperty("CustomText1", sCustomText1)
        ' Only CustomText1 carries text; 2 to 4 are set empty so every theme has all four keys.
        For i As Integer = 2 To 4
            pTheme.SetProperty("CustomText" & i, "")
        Next
        Return pTheme
    End Function

    '*** THE PROPERTIES ARE ATTACHED AS THE PAGE WOULD LEAVE THEM: SOURCE, PARENT, EXPRESSION, DRAWABLE
    Private Sub AddSeriesText(ByVal pDocument As IMxDocument, ByVal sName As String, ByVal sSource As String, ByVal sParentName As String, ByVal sExpression As String)
        ' The text starts as the element's own name.
        Dim pTextElement As ITextElement = New TextElement With {.Name = sName, .Text = sName}
        Dim pManager As New ZalteViaManager
        Dim pProperties As IPropertySet = pManager.MakeSeriesTextProperties()
        pProperties.SetProperty("TextSourceType", sSource)
        ' Only the parent-name key that fits the source is set; the Layout source sets none, so
        ' its empty parent name goes unused.
        If sSource = "MapSeriesFrame" Then pProperties.SetProperty("MapSeriesFrameName", sParentName)
        If sSource = "ThematicSeriesFrame" Then pProperties.SetProperty("ThematicSeriesFrameName", sParentName)
        If sSource = "SeriesIndexElement" Then pProperties.SetProperty("SeriesIndexElementName", sParentName)
        pProperties.SetProperty("SeriesText", sExpression)
        pProperties.SetProperty("CanDrawText", True)
        pManager.AddSeriesTextProperties(pTextElement, pProperties)
        ' Added to the layout after its properties are attached; the layout is where Program looks
        ' for series text elements.
        pDocument.PageLayout.AddElement(pTextElement, 0)
    End Sub

End Module
