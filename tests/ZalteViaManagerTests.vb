Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports MLCTOCLayouts
Imports Xunit
Imports ZalteViaExample

''' <summary>
''' TESTS OF ZalteViaManager ON ITS OWN: MAKING, ADDING AND REMOVING SERIES TEXT PROPERTIES,
''' RESOLVING A TEXT ELEMENT'S SOURCE AND PARENT WITH SetTextElement, AND DRAWING A PAGE'S TEXT WITH
''' SetTextToPageNumber. THE MANAGER REPORTS FAILURES ON Console.Error, WHICH Errors CAPTURES;
''' Errors HAS NO Catch, SO AN EXCEPTION ESCAPING THE MANAGER WOULD FAIL THE TEST RATHER THAN BE
''' READ AS TEXT.
''' </summary>
Public Class ZalteViaManagerTests

    <Fact>
    Public Sub Properties_AreMadeWithDefaultsAddedAndRemoved()
        Dim pManager As New ZalteViaManager
        ' A NEW SET GIVES THESE DEFAULTS FOR ITS TEN NAMED PROPERTIES: A LAYOUT SOURCE, NO
        ' PARENTS, TEXT HIDDEN, NO WRAPPING AT LENGTH 30, NOT DRAWABLE, VERSION 2.
        Dim pProperties As IPropertySet = pManager.MakeSeriesTextProperties()
        Assert.Equal("Layout|Page $$PAGE_NUMBER|<None>|<None>|<None>|True|False|30|False|2", Joined(pProperties, "TextSourceType", "SeriesText", "MapSeriesFrameName", "ThematicSeriesFrameName", "SeriesIndexElementName", "HideText", "WrapText", "WrapLength", "CanDrawText", "Version"))

        '*** A CUSTOM PROPERTY THAT IS NOT A PROPERTY SET IS REPLACED
        Dim pTextElement As ITextElement = New TextElement With {.CustomProperty = "note"}
        Assert.False(pManager.IsSeriesTextElement(pTextElement))
        ' ADDING REPLACES THE STRING CUSTOM PROPERTY WITH A SET, AND REMOVING MAKES THE ELEMENT
        ' PLAIN AGAIN.
        pManager.AddSeriesTextProperties(pTextElement, pProperties)
        Assert.True(pManager.IsSeriesTextElement(pTextElement))
        pManager.RemoveSeriesTextProperties(pTextElement)
        Assert.False(pManager.IsSeriesTextElement(pTextElement))

        '*** A STORED VALUE THAT IS NOT A PROPERTY SET IS NOT SERIES TEXT
        CType(CType(pTextElement, IElementProperties).CustomProperty, IPropertySet).GetProperty("SelriNexProperties").SetProperty("SeriesTextProperties", "text")
        Assert.False(pManager.IsSeriesTextElement(pTextElement))
    End Sub

    <Fact>
    Public Sub SetTextElement_SetsEachSourceAndItsParent()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pManager As New ZalteViaManager
        ' AN EMPTY STRING MEANS NONE OF THE FOUR ELEMENTS REPORTED ANYTHING WHILE BEING SET. EACH
        ' CALL REPLACES WHAT THE LAST ONE RESOLVED.
        Assert.Equal("", Errors(Sub()
                                    pManager.SetTextElement(Element(pDocument, "Grid Label"))
                                    Assert.Equal("MapSeriesFrame", pManager.TextSourceType)
                                    ' THE PARENT IS THE LAYOUT'S OWN FRAME ELEMENT, THE SAME
                                    ' OBJECT THAT Element FINDS BY NAME.
                                    Assert.Same(Element(pDocument, "Grid Map"), pManager.ParentMapSeriesFrame)
                                    Assert.Equal("Grid Map", pManager.ParentMapSeriesFrameName)
                                    pManager.SetTextElement(Element(pDocument, "Index Label"))
                                    Assert.Same(Element(pDocument, "Street Index"), pManager.ParentSeriesIndexElement)
                                    Assert.Equal("Street Index", pManager.ParentSeriesIndexElementName)
                                    pManager.SetTextElement(Element(pDocument, "Theme Label"))
                                    Assert.Equal("ThematicSeriesFrame", pManager.TextSourceType)
                                    pManager.SetTextElement(Element(pDocument, "Page Label"))
                                    Assert.Equal("Layout", pManager.TextSourceType)
                                    Assert.True(pManager.HideText)
                                End Sub))
        '*** THE READ-ONLY PROPERTIES RAISE FOR ANOTHER SOURCE, AND WHILE THE ELEMENT IS NOT SET
        Assert.ThrowsAny(Of Exception)(Function() pManager.ParentMapSeriesFrame)
        Assert.ThrowsAny(Of Exception)(Function() pManager.ParentSeriesIndexElementName)
        Assert.ThrowsAny(Of Exception)(Function() New ZalteViaManager().HideText)
    End Sub

    <Fact>
    Public Sub SetTextElement_LinkedToNoneIsSetButNotDrawable()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pGridLabel As IElement = Element(pDocument, "Grid Label")
        Dim pManager As New ZalteViaManager
        pManager.SetTextElement(pGridLabel)
        ' "<None>" IS A LINK TO NO FRAME, NOT A MISSING ONE: SETTING THE ELEMENT AGAIN REPORTS
        ' NOTHING.
        SelriNex(pGridLabel, "SeriesTextProperties").SetProperty("MapSeriesFrameName", "<None>")
        Assert.Equal("", Errors(Sub() pManager.SetTextElement(pGridLabel)))
        ' YET THE ELEMENT IS NOT DRAWABLE AND THE MANAGER NO LONGER COUNTS IT AS SET, SO
        ' TextSourceType RAISES.
        Assert.False(pManager.CanDrawText(pGridLabel))
        Assert.ThrowsAny(Of Exception)(Function() pManager.TextSourceType)
        '*** NO PAGE IS DRAWN, NOT EVEN FROM THE FRAME THAT THE MANAGER WAS SET TO BEFORE
        Assert.Equal("", Errors(Sub() pManager.SetTextToPageNumber(3)))
        Assert.Equal("Grid Label", CType(pGridLabel, ITextElement).Text)
    End Sub

    <Fact>
    Public Sub SetTextElement_ShowsAMissingOrUnsuitableParentAndNeverRethrows()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pManager As New ZalteViaManager
        Dim pGridLabel As IElement = Element(pDocument, "Grid Label")
        '*** SET ONCE, THEN FAILING: THE ELEMENT IS NO LONGER SET
        pManager.SetTextElement(pGridLabel)
        SelriNex(pGridLabel, "SeriesTextProperties").SetProperty("MapSeriesFrameName", "Removed Map")
        ' A NAME THAT NO LAYOUT ELEMENT CARRIES IS REPORTED AND THE CALL RETURNS NORMALLY; THE
        ' ELEMENT SET BEFORE IS DROPPED, SO DRAWING REPORTS THAT NO ELEMENT IS SET AND LEAVES THE
        ' TEXT AS IT WAS.
        Assert.Contains("Parent Map Series Frame no longer exists in Layout.", Errors(Sub() pManager.SetTextElement(pGridLabel)))
        Assert.ThrowsAny(Of Exception)(Function() pManager.TextSourceType)
        Assert.Contains("TextElement has not been set.", Errors(Sub() pManager.SetTextToPageNumber(3)))
        Assert.Equal("Grid Label", CType(pGridLabel, ITextElement).Text)
        Assert.False(pManager.CanDrawText(pGridLabel))

        Dim pIndexLabel As IElement = Element(pDocument, "Index Label")
        SelriNex(pIndexLabel, "SeriesTextProperties").SetProperty("SeriesIndexElementName", "Removed Index")
        Assert.Contains("Parent Series Index Element no longer exists in Layout.", Errors(Sub() pManager.SetTextElement(pIndexLabel)))
        Assert.False(pManager.CanDrawText(pIndexLabel))
        ' "Page Label" EXISTS BUT IS A TEXT ELEMENT WITH NO SERIES INDEX PROPERTIES, WHICH GIVES A
        ' DIFFERENT MESSAGE FROM A MISSING ONE.
        SelriNex(pIndexLabel, "SeriesTextProperties").SetProperty("SeriesIndexElementName", "Page Label")
        Assert.Contains("Parent Series Index Element has no series properties.", Errors(Sub() pManager.SetTextElement(pIndexLabel)))

        ' AN EMPTY THEMES ARRAY LEAVES THE THEMATIC FRAME WITH NOTHING TO DRAW, WHICH THE MANAGER
        ' REPORTS WHEN THE THEME LABEL IS SET.
        SelriNex(Element(pDocument, "Land Use Map"), "ThematicSeriesProperties").SetProperty("Themes", New IPropertySet() {})
        Assert.Contains("Parent Data Frame can't be drawn.", Errors(Sub() pManager.SetTextElement(Element(pDocument, "Theme Label"))))
    End Sub

    <Fact>
    Public Sub LayoutText_FillsPageDocumentAndBookKeys()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pPageLabel As IElement = Element(pDocument, "Page Label")
        '*** IN A SECTION TEMPLATE, PAGE_NUMBER IS THE BOOK'S: THE SECTION STARTS AT 3
        Assert.Equal("Downtown Atlas, page 4 of 6", Draw(pPageLabel, 2))

        ' PROJECT KEYS COME FROM THE DOCUMENT'S FILE: ITS NAME, FOLDER WITH A TRAILING BACKSLASH,
        ' DRIVE AND FULL PATH. TEMPLATE AND SECTION KEYS COME FROM THE ACTIVE SECTION, AND
        ' $$DATE_SHORT IS TODAY IN THE CURRENT CULTURE'S SHORT FORMAT. WITH THIS LABEL'S STORED
        ' SETTINGS $$NEWLINE STAYS AS TEXT; THE WRAP TEST, WHICH TURNS WrapText ON, GETS A LINE
        ' BREAK FROM IT.
        SelriNex(pPageLabel, "SeriesTextProperties").SetProperty("SeriesText", "$$PROJECT_NAME|$$PROJECT_PATH|$$PROJECT_DRIVE|$$PROJECT_FULLNAME|$$TEMPLATE_NAME|$$SECTION_NAME|$$TEMPLATE_PAGE_COUNT|$$SECTION_PAGE_COUNT|$$DATE_SHORT|$$NEWLINE")
        Assert.Equal("Downtown Atlas.mxd|C:\Atlas\|C:\|C:\Atlas\Downtown Atlas.mxd|Grid Pages|Map Pages|4|4|" & Today.ToString("d") & "|$$NEWLINE", Draw(pPageLabel, 2))

        '*** ANY OTHER LAYOUT: THE PAGE NUMBER AS GIVEN, AND NO BOOK KEYS
        MLCTOCLayoutsManager.Activate("T9", "Overview", "SeriesLayout")
        SelriNex(pPageLabel, "SeriesTextProperties").SetProperty("SeriesText", "$$PAGE_NUMBER $$TEMPLATE_NAME $$BOOK_NAME")
        Assert.Equal("2 Overview $$BOOK_NAME", Draw(pPageLabel, 2))
    End Sub

    <Fact>
    Public Sub MapSeriesText_ComesFromThePagesFeatureAndItsJoinedRow()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pGridLabel As IElement = Element(pDocument, "Grid Label")
        '*** THE SERIES STARTS AT PAGE 2; ADJACENT PAGES ARE SORTED AS NUMBERS
        Assert.Equal("Grid A2 (Old Town), page 3; next to 4, 9, 10", Draw(pGridLabel, 3))
        '*** A NUMBER PAST THE INTEGER RANGE, OR IN SCIENTIFIC NOTATION: SORTED AS STRINGS
        SelriNex(Element(pDocument, "Grid Map"), "MapSeriesProperties").SetProperty("AdjacentAll", "4, 99999999999, 1E3")
        ' ONE VALUE THAT WILL NOT PARSE AS AN INTEGER SENDS THE WHOLE LIST TO STRING ORDER: "1E3"
        ' BEFORE "4" BEFORE "99999999999".
        Assert.Equal("Grid A2 (Old Town), page 3; next to 1E3, 4, 99999999999", Draw(pGridLabel, 3))

        SelriNex(pGridLabel, "SeriesTextProperties").SetProperty("SeriesText", "$$FRAME_NAME $$BOOK_PAGE_NUMBER $$ADJACENT_PAGE_TOP")
        ' IN THE SECTION STARTING AT 3, PAGE 3 IS BOOK PAGE 3 + 3 - 1 = 5, AND THE TOP NEIGHBOUR
        ' OF A2 IS PAGE 4.
        Assert.Equal("Grid Map 5 4", Draw(pGridLabel, 3))

        '*** A PAGE OUTSIDE THE SERIES: HIDDEN, OR THE ELEMENT'S NAME
        Assert.Equal("", Draw(pGridLabel, 1))
        SelriNex(pGridLabel, "SeriesTextProperties").SetProperty("HideText", False)
        Assert.Equal("Grid Label", Draw(pGridLabel, 5))
    End Sub

    <Fact>
    Public Sub MapSeriesText_FromALayerWithNoJoinHasOnlyTheLayersFields()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pGridMap As IMap = CType(Element(pDocument, "Grid Map"), IMapFrame).Map
        ' A SECOND LAYER OVER THE SAME FEATURE CLASS BUT WITH NO JOIN BECOMES THE SERIES' INDEX
        ' LAYER.
        pGridMap.AddLayer(New FeatureLayer With {.Name = "Grid Pages", .FeatureClass = CType(pGridMap.Layer(0), IFeatureLayer).FeatureClass})
        SelriNex(Element(pDocument, "Grid Map"), "MapSeriesProperties").SetProperty("IndexLayerName", "Grid Pages")
        Dim pGridLabel As IElement = Element(pDocument, "Grid Label")
        SelriNex(pGridLabel, "SeriesTextProperties").SetProperty("SeriesText", "[PAGE_NAME]")
        ' PAGE 2 IS THE SERIES' FIRST PAGE, WHOSE PAGE_NAME IS A1.
        Assert.Equal("A1", Draw(pGridLabel, 2))
        '*** AN EXPRESSION NAMING A FIELD THE TABLE LACKS GIVES NO TEXT
        SelriNex(pGridLabel, "SeriesTextProperties").SetProperty("SeriesText", "[PAGE_NAME] [DISTRICT]")
        ' [DISTRICT] CAME FROM THE JOIN, SO HERE THE WHOLE TEXT IS EMPTY, NOT JUST THAT FIELD.
        Assert.Equal("", Draw(pGridLabel, 2))
    End Sub

    <Fact>
    Public Sub ThematicText_ComesFromThePagesTheme()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pThemeLabel As IElement = Element(pDocument, "Theme Label")
        ' THE THEME LABEL'S STORED EXPRESSION DRAWS THE THEME OF PAGE 2.
        Assert.Equal("Flood Zones: Revised 2025", Draw(pThemeLabel, 2))
        SelriNex(pThemeLabel, "SeriesTextProperties").SetProperty("SeriesText", "$$FRAME_NAME $$PAGE_NUMBER $$SECTION_NAME")
        ' PAGE 1 DRAWS $$PAGE_NUMBER AS 3, THE BOOK'S NUMBER IN THE SECTION THAT STARTS AT 3, AND
        ' THE FRAME AND SECTION NAMES FROM THE LAYOUT.
        Assert.Equal("Land Use Map 3 Map Pages", Draw(pThemeLabel, 1))
    End Sub

    <Fact>
    Public Sub SeriesIndexText_ComesFromThePagesListings()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pIndexLabel As IElement = Element(pDocument, "Index Label")
        ' PAGE 1'S TEXT RUNS FROM ITS FIRST LISTING TO ITS LAST.
        Assert.Equal("Birch Lane to Cedar Court", Draw(pIndexLabel, 1))
        SelriNex(pIndexLabel, "SeriesTextProperties").SetProperty("SeriesText", "$$FIRST_WORD $$LAST_WORD $$FIRST_CHAR $$LAST_3CHAR $$PAGE_NUMBER $$BOOK_PAGE_NUMBER $$TEMPLATE_NAME")
        ' HERE $$PAGE_NUMBER IS THE INDEX PAGE AS GIVEN, 2, WHILE $$BOOK_PAGE_NUMBER ADDS THE
        ' SECTION'S START: 3 + 2 - 1 = 4.
        Assert.Equal("Elm Main E Mai 2 4 Grid Pages", Draw(pIndexLabel, 2))

        '*** A PAGE PAST THE INDEX: HIDDEN, OR THE ELEMENT'S NAME
        Assert.Equal("", Draw(pIndexLabel, 4))
        SelriNex(pIndexLabel, "SeriesTextProperties").SetProperty("HideText", False)
        Assert.Equal("Index Label", Draw(pIndexLabel, 4))
    End Sub

    <Fact>
    Public Sub WrapText_BreaksLinesAtTheWrapLength()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pPageLabel As IElement = Element(pDocument, "Page Label")
        Dim pProperties As IPropertySet = SelriNex(pPageLabel, "SeriesTextProperties")
        pProperties.SetProperty("WrapText", True)
        ' IN EACH CASE NO LINE PASSES THE WRAP LENGTH: AT 10 A LONG WORD IS CUT INTO 9 LETTERS
        ' PLUS "-", AND "docious word" (12) SPLITS; AT 12 "Main Street" (11) CANNOT TAKE "
        ' Library" (19), BUT "Branch Annex" FITS AT EXACTLY 12; $$NEWLINE FORCES A BREAK AFTER
        ' "Page 3 of 12" (12).
        For Each vCase As String() In {({"Supercalifragilisticexpialidocious word", "10", "Supercali-|fragilist-|icexpiali-|docious|word"}),
                                       ({"Main Street Library Branch Annex", "12", "Main Street|Library|Branch Annex"}),
                                       ({"Page 3 of 12$$NEWLINEMain Street North", "12", "Page 3 of 12|Main Street|North"})}
            pProperties.SetProperty("SeriesText", vCase(0))
            pProperties.SetProperty("WrapLength", CShort(vCase(1)))
            ' LINES ARE JOINED WITH vbCrLf, TURNED INTO "|" SO EACH CASE READS ON ONE LINE.
            Assert.Equal(vCase(2), Draw(pPageLabel, 1).Replace(vbCrLf, "|"))
        Next
    End Sub

    <Fact>
    Public Sub SetTextToPageNumber_RefreshesOnlyTheTextElement()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pThemeLabel As IElement = Element(pDocument, "Theme Label")
        Draw(pThemeLabel, 1)
        ' Assert.Single FAILS ON A SECOND REFRESH, SO DRAWING A PAGE REFRESHES ONCE, IN THE
        ' GRAPHICS PHASE, AND ONLY FOR THE TEXT ELEMENT ITSELF, NOT THE WHOLE VIEW.
        Dim pRefresh As Tuple(Of esriViewDrawPhase, Object) = Assert.Single(CType(pDocument.ActiveView, PageLayout).Refreshes)
        Assert.Equal(esriViewDrawPhase.esriViewGraphics, pRefresh.Item1)
        Assert.Same(pThemeLabel, pRefresh.Item2)
    End Sub

    <Fact>
    Public Sub SetTextToPageNumber_BeforeTheElementIsSetShowsTheErrorAndDrawsNothing()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pManager As New ZalteViaManager
        ' WITH NO ELEMENT SET THE MANAGER REPORTS THE ERROR AND ASKS THE VIEW FOR NO REFRESH.
        Assert.Contains("TextElement has not been set.", Errors(Sub() pManager.SetTextToPageNumber(1)))
        Assert.Empty(CType(pDocument.ActiveView, PageLayout).Refreshes)
    End Sub

End Class
