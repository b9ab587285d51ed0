Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports Xunit
Imports ZalteViaExample

''' <summary>
''' TESTS OF THE SERIES TEXT PROPERTY PAGE AS THE HOST SHOWS IT: EACH OPENS THE SAMPLE DOCUMENT,
''' FINDS ELEMENTS BY NAME, OPENS THE ELEMENT PROPERTIES WINDOW FOR ONE ELEMENT AND DRIVES THE
''' PAGE'S CONTROLS AND THE WINDOW'S BUTTONS. SelriNex READS THE ELEMENT'S STORED SERIES TEXT
''' PROPERTIES BACK TO SEE WHAT APPLY, OK AND CANCEL LEFT ON IT. Element LOOPS UNTIL A NAME MATCHES,
''' SO EACH NAME USED HERE IS ONE THAT THE SAMPLE LAYOUT HOLDS.
''' </summary>
Public Class SeriesTextPropertyPageTests

    <Fact>
    Public Sub Register_PutsThePageInTheCategoryThatTheHostOffers()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        ' OpenWindow REGISTERS THE PAGE BEFORE BUILDING THE WINDOW, SO THE WINDOW OFFERS IT AS ITS
        ' FIRST TAB.
        Dim pWindow As Form = OpenWindow(Element(pDocument, "Grid Label"))
        ' THE REGISTRATION SHOWS AS A KEY UNDER THE PAGE'S CLASS ID IN THE CATEGORY THAT THE
        ' WINDOW READS, AND THE TAB CARRIES THE PAGE'S TITLE.
        Assert.Contains("HKEY_CLASSES_ROOT\CLSID\{84728876-ff22-45e8-bd02-1fd0d8f17ea9}", ElementPropertyPages.Keys)
        Assert.Equal("Series Text", CType(pWindow.Controls(0), TabControl).TabPages(0).Text)
        pWindow.Close()

        ' UNREGISTERING EMPTIES THE CATEGORY, AND A WINDOW BUILT AFTERWARDS FINDS NO PAGE TO SHOW.
        SeriesTextPropertyPage.UnregisterFunction(GetType(SeriesTextPropertyPage))
        Assert.Empty(ElementPropertyPages.Keys)
        Assert.Empty(New ElementPropertiesWindow(New SetClass).Controls.Find("SeriesTextPropertyPage", True))
    End Sub

    <Fact>
    Public Sub Applies_OnlyToASelectionHoldingASeriesTextElement()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pPage As New SeriesTextPropertyPage
        Dim pSelection As New SetClass
        ' Nothing AND AN EMPTY SELECTION ARE BOTH REFUSED WITHOUT RAISING.
        Assert.False(pPage.Applies(Nothing))
        Assert.False(pPage.Applies(pSelection))
        ' THE INDEX ELEMENT HAS NO SERIES TEXT PROPERTIES, AND A NEW TEXT ELEMENT HAS NO CUSTOM
        ' PROPERTY AT ALL, SO NEITHER QUALIFIES.
        pSelection.Add(Element(pDocument, "Street Index"))
        Assert.False(pPage.Applies(pSelection))
        pSelection.Add(New TextElement With {.Name = "Plain Text"})
        Assert.False(pPage.Applies(pSelection))
        ' ONE SERIES TEXT ELEMENT ANYWHERE IN THE SELECTION IS ENOUGH; THE TWO ELEMENTS BEFORE IT
        ' DO NOT STOP THE PAGE FROM APPLYING.
        pSelection.Add(Element(pDocument, "Theme Label"))
        Assert.True(pPage.Applies(pSelection))
    End Sub

    <Fact>
    Public Sub Open_FillsThePageFromTheElementAndTheLayout()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pWindow As Form = OpenWindow(Element(pDocument, "Grid Label"))
        Dim pPage As SeriesTextPropertyPage = Page(pWindow)
        ' EACH LIST STARTS WITH "<None>" AND THEN NAMES THE LAYOUT'S ELEMENTS OF ITS KIND: MAP
        ' SERIES FRAMES, THEMATIC SERIES FRAMES AND SERIES INDEX ELEMENTS.
        Assert.Equal({"<None>", "Grid Map"}, pPage.cmbMapSeriesFrame.Items.Cast(Of String)())
        Assert.Equal({"<None>", "Land Use Map"}, pPage.cmbThematicSeriesFrame.Items.Cast(Of String)())
        Assert.Equal({"<None>", "Street Index"}, pPage.cmbSeriesIndexElement.Items.Cast(Of String)())
        ' THE GRID LABEL'S STORED SOURCE PICKS THE MAP SERIES OPTION AND ITS FRAME; HIDE,
        ' EXPRESSION, WRAP AND LENGTH SHOW ITS STORED VALUES.
        Assert.True(pPage.OptTextSourceMapSeries.Checked)
        Assert.Equal("Grid Map", pPage.cmbMapSeriesFrame.Text)
        Assert.Equal(CheckState.Checked, pPage.chkHideText.CheckState)
        Assert.Equal("Grid [PAGE_NAME] ([DISTRICT]), page $$PAGE_NUMBER; next to $$ADJACENT_PAGE_ALL", pPage.txtExpression.Text)
        Assert.Equal(CheckState.Unchecked, pPage.chkWrapText.CheckState)
        Assert.Equal("30", pPage.txtWrapLength.Text)
        '*** THE LICENCE STAND-IN ALWAYS REFUSES
        Assert.False(pPage.frameSeriesTextProperties.Enabled)
        ' FILLING THE CONTROLS ON OPEN IS NOT AN EDIT, SO THE PAGE STARTS CLEAN AND THE WINDOW'S
        ' APPLY STAYS OFF.
        Assert.False(pPage.IsPageDirty)
        pWindow.Close()
    End Sub

    <Fact>
    Public Sub Open_ListsFramesOneLevelIntoGroupsAndGivesVersion1ItsDefaults()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pGridFrame As IMapFrame = Element(pDocument, "Grid Map")
        Dim pGroup As New GroupElement
        Dim pNestedGroup As New GroupElement
        ' THE LOOP BUILDS pGroup AS [INSET FRAME, pNestedGroup] AND pNestedGroup AS [INSET FRAME,
        ' NESTED FRAME], THE SAME INSET FRAME SITTING ONE AND TWO LEVELS DOWN. BOTH FRAMES SHARE
        ' THE GRID MAP'S LAYER AND CUSTOM PROPERTY, SO EACH CARRIES MAP SERIES PROPERTIES.
        For Each sMapName As String In {"Inset Map", "Nested Map"}
            Dim pMap As IMap = New Map With {.Name = sMapName}
            pMap.AddLayer(pGridFrame.Map.Layer(0))
            pNestedGroup.AddElement(New MapFrame(pMap) With {.CustomProperty = CType(pGridFrame, IElementProperties).CustomProperty})
            If pGroup.ElementCount = 0 Then pGroup.AddElement(pNestedGroup.Element(0))
        Next
        pGroup.AddElement(pNestedGroup)
        ' THE GROUP GOES INTO THE LAYOUT BEFORE THE PAGE OPENS, SO THE PAGE'S FRAME LIST HAS TO
        ' LOOK INSIDE IT.
        pDocument.PageLayout.AddElement(pGroup, 0)

        Dim pProperties As IPropertySet = SelriNex(Element(pDocument, "Theme Label"), "SeriesTextProperties")
        ' A VERSION 1 SET WITH WRAPPING TURNED ON AND A LENGTH OF 12, TO SEE WHETHER THE PAGE
        ' READS THOSE VALUES.
        pProperties.SetProperty("Version", 1)
        pProperties.SetProperty("WrapText", True)
        pProperties.SetProperty("WrapLength", 12)

        Dim pWindow As Form = OpenWindow(Element(pDocument, "Theme Label"))
        Dim pPage As SeriesTextPropertyPage = Page(pWindow)
        ' INSET MAP IS LISTED ONCE AND NESTED MAP, TWO LEVELS DOWN, NOT AT ALL: ONLY THE GROUP'S
        ' OWN MEMBERS ARE SEARCHED.
        Assert.Equal({"<None>", "Grid Map", "Inset Map"}, pPage.cmbMapSeriesFrame.Items.Cast(Of String)())
        ' FOR VERSION 1 THE PAGE SHOWS THE DEFAULTS THAT MakeSeriesTextProperties GIVES, "<None>",
        ' UNCHECKED AND 30, NOT THE THEME LABEL'S FRAME OR THE WRAP VALUES SET ABOVE.
        Assert.Equal("<None>", pPage.cmbThematicSeriesFrame.Text)
        Assert.Equal(CheckState.Unchecked, pPage.chkWrapText.CheckState)
        Assert.Equal("30", pPage.txtWrapLength.Text)
        pWindow.Close()
    End Sub

    <Fact>
    Public Sub Open_AnElementWhoseFrameIsGoneShowsTheMessageAndFallsBackToTheLayout()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pGridLabel As IElement = Element(pDocument, "Grid Label")
        ' THE STORED FRAME NAME NOW MATCHES NO ELEMENT IN THE LAYOUT.
        SelriNex(pGridLabel, "SeriesTextProperties").SetProperty("MapSeriesFrameName", "Removed Map")
        Dim sTitle As String = Nothing
        ' THE MESSAGE IS MODAL AND OPENS WHILE THE WINDOW IS BEING BUILT, SO THE WAIT IS ARMED
        ' FIRST; IT RECORDS THE TITLE AND CLICKS THE MESSAGE'S FIRST BUTTON TO CLOSE IT.
        WhenDialogOpens(Sub(pDialog)
                            sTitle = pDialog.Text
                            pDialog.Controls.OfType(Of Button)().First().PerformClick()
                        End Sub)
        Dim pWindow As Form = OpenWindow(pGridLabel)
        Dim pPage As SeriesTextPropertyPage = Page(pWindow)
        Assert.Equal("Map Series Not Found!", sTitle)
        ' AFTER THE MESSAGE THE PAGE SHOWS A LAYOUT SOURCE WITH NO FRAME CHOSEN, WHATEVER THE
        ' ELEMENT STORED.
        Assert.True(pPage.OptTextSourceLayout.Checked)
        Assert.Equal("<None>", pPage.cmbMapSeriesFrame.Text)
        pWindow.Close()
    End Sub

    <Fact>
    Public Sub Edit_WritesTheWorkingCopyMarksThePageDirtyAndTellsTheSite()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pGridLabel As IElement = Element(pDocument, "Grid Label")
        Dim pWindow As Form = OpenWindow(pGridLabel)
        Dim pPage As SeriesTextPropertyPage = Page(pWindow)
        ' APPLY STARTS DISABLED BECAUSE THE PAGE IS CLEAN.
        Assert.False(Button(pWindow, "cmdApply").Enabled)

        ' THE EDIT MARKS THE PAGE DIRTY AND THE SITE TURNS APPLY ON, BUT THE ELEMENT STILL HOLDS
        ' ITS OLD SOURCE: EDITS GO TO A WORKING COPY UNTIL APPLY.
        pPage.OptTextSourceSeriesIndex.Checked = True
        Assert.True(pPage.IsPageDirty)
        Assert.True(Button(pWindow, "cmdApply").Enabled)
        Assert.Equal("MapSeriesFrame", SelriNex(pGridLabel, "SeriesTextProperties").GetProperty("TextSourceType"))
        Button(pWindow, "cmdApply").PerformClick()
        '*** NO INDEX CHOSEN YET: NOT DRAWABLE
        Dim pProperties As IPropertySet = SelriNex(pGridLabel, "SeriesTextProperties")
        Assert.Equal("SeriesIndexElement|<None>|False|2", Joined(pProperties, "TextSourceType", "SeriesIndexElementName", "CanDrawText", "Version"))
        ' APPLYING CLEANS THE PAGE, AND THE SITE TURNS APPLY OFF AGAIN.
        Assert.False(Button(pWindow, "cmdApply").Enabled)

        ' ITEM 1 IS "Street Index", THE ONLY INDEX AFTER "<None>". THE CHECK BOXES ARE CLICKED
        ' THROUGH OnClick, WHICH TOGGLES THEM: HIDE GOES FROM CHECKED TO FALSE AND WRAP FROM
        ' UNCHECKED TO TRUE.
        pPage.cmbSeriesIndexElement.SelectedIndex = 1
        Raise(pPage.chkHideText, "OnClick", EventArgs.Empty)
        Raise(pPage.chkWrapText, "OnClick", EventArgs.Empty)
        pPage.txtWrapLength.Text = "12"
        Button(pWindow, "cmdApply").PerformClick()
        pProperties = SelriNex(pGridLabel, "SeriesTextProperties")
        ' A CHOSEN INDEX MAKES THE TEXT DRAWABLE, AND THE WRAP LENGTH IS STORED FROM THE TEXT BOX
        ' AS 12.
        Assert.Equal("Street Index|True|False|True|12", Joined(pProperties, "SeriesIndexElementName", "CanDrawText", "HideText", "WrapText", "WrapLength"))

        '*** A WRAP LENGTH PAST WHAT THE PAGE READS BACK IS STORED AS THE LARGEST IT READS, AND THE PAGE OPENS AGAIN
        pPage.txtWrapLength.Text = "40000"
        ' OK APPLIES AND CLOSES THE WINDOW; THE NEW WINDOW'S PAGE READS THE STORED LENGTH BACK AS
        ' 32767, THE LARGEST Int16.
        Button(pWindow, "cmdOK").PerformClick()
        pWindow = OpenWindow(pGridLabel)
        Assert.Equal("32767", Page(pWindow).txtWrapLength.Text)
        pWindow.Close()
    End Sub

    <Fact>
    Public Sub Edit_WrapLengthTakesDigitsAndBackspaceOnly()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pWindow As Form = OpenWindow(Element(pDocument, "Page Label"))
        ' ONLY DIGITS AND BACKSPACE (CHARACTER 8) PASS: "7" AND BACKSPACE ARE LEFT UNHANDLED,
        ' WHILE A LETTER, A SPACE AND A MINUS SIGN ARE MARKED HANDLED AND SO NEVER REACH THE BOX.
        ' TEXT SET IN CODE RAISES NO KEY EVENT AND SO IS NOT FILTERED.
        For Each cKey As Char In {"7"c, ChrW(8), "a"c, " "c, "-"c}
            Dim pKeyPress As New KeyPressEventArgs(cKey)
            Raise(Page(pWindow).txtWrapLength, "OnKeyPress", pKeyPress)
            Assert.Equal(Not (Char.IsDigit(cKey) Or cKey = ChrW(8)), pKeyPress.Handled)
        Next
        pWindow.Close()
    End Sub

    <Fact>
    Public Sub Expression_OkPutsTheNewExpressionInTheBoxAndCancelKeepsTheOldOne()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pWindow As Form = OpenWindow(Element(pDocument, "Grid Label"))
        Dim pPage As SeriesTextPropertyPage = Page(pWindow)
        Dim sTokens As String() = Nothing
        Dim sDescription As String = Nothing
        ' THE DIALOG IS TAKEN APART BY CONTROL NAME: ITS TOKEN LIST IS COPIED, $$FRAME_NAME IS
        ' SELECTED TO READ ITS DESCRIPTION, AND A NEW EXPRESSION IS TYPED BEFORE OK.
        WhenDialogOpens(Sub(pDialog)
                            Dim pTokens As ListBox = pDialog.Controls("lstTokens")
                            sTokens = pTokens.Items.Cast(Of String)().ToArray()
                            pTokens.SelectedItem = "$$FRAME_NAME"
                            sDescription = pDialog.Controls("lblDescription").Text
                            pDialog.Controls("txtExpression").Text = "[PAGE_NAME] of $$FRAME_NAME"
                            CType(pDialog.Controls("cmdOK"), Button).PerformClick()
                        End Sub)
        ' THE BUTTON'S GROUP IS DISABLED, AND PerformClick DOES NOTHING ON A CONTROL THAT CANNOT
        ' BE SELECTED, SO THE CLICK IS RAISED DIRECTLY.
        Raise(pPage.cmdExpression, "OnClick", EventArgs.Empty)
        ' A MAP SERIES SOURCE OFFERS ITS OWN TOKENS, THE BOOK'S, AND THE FIELDS OF THE JOINED
        ' TABLE SUCH AS [DISTRICT].
        Assert.Contains("$$ADJACENT_PAGE_ALL", sTokens)
        Assert.Contains("$$BOOK_PAGE_NUMBER", sTokens)
        Assert.Contains("[DISTRICT]", sTokens)
        Assert.Equal("Name of map series data frame", sDescription)
        ' OK COPIES THE DIALOG'S TEXT INTO THE BOX, AND THAT CHANGE MARKS THE PAGE DIRTY.
        Assert.Equal("[PAGE_NAME] of $$FRAME_NAME", pPage.txtExpression.Text)
        Assert.True(pPage.IsPageDirty)

        ' CANCEL THROWS AWAY THE TEXT TYPED IN THE DIALOG, SO THE BOX KEEPS THE EXPRESSION THAT OK
        ' PUT THERE.
        WhenDialogOpens(Sub(pDialog)
                            pDialog.Controls("txtExpression").Text = "changed"
                            CType(pDialog.Controls("cmdCancel"), Button).PerformClick()
                        End Sub)
        Raise(pPage.cmdExpression, "OnClick", EventArgs.Empty)
        Assert.Equal("[PAGE_NAME] of $$FRAME_NAME", pPage.txtExpression.Text)
        pWindow.Close()
    End Sub

    <Fact>
    Public Sub Expression_AClickInTheBoxOpensNothingWhileTheButtonIsDisabled()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pWindow As Form = OpenWindow(Element(pDocument, "Page Label"))
        Dim pPage As SeriesTextPropertyPage = Page(pWindow)
        ' AN EMPTY ARRAY, NOT Nothing, SO Assert.Empty CAN SHOW THAT NO DIALOG OPENED.
        Dim sTokens As String() = {}
        ' THIS ONE WAIT SERVES THE WHOLE TEST: IT KEEPS POLLING THROUGH THE MOUSE CLICK, WHICH
        ' OPENS NOTHING, AND CATCHES THE DIALOG THAT THE BUTTON OPENS BELOW.
        WhenDialogOpens(Sub(pDialog)
                            sTokens = CType(pDialog.Controls("lstTokens"), ListBox).Items.Cast(Of String)().ToArray()
                            CType(pDialog.Controls("cmdCancel"), Button).PerformClick()
                        End Sub)
        '*** THE REFUSING LICENCE DISABLES THE BUTTON'S GROUP
        Raise(pPage.txtExpression, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.Empty(sTokens)

        '*** THE BUTTON DRIVEN DIRECTLY: THE LAYOUT'S TOKENS, WITH THE BOOK'S IN A SECTION TEMPLATE, AND NO FIELDS
        Raise(pPage.cmdExpression, "OnClick", EventArgs.Empty)
        Assert.Contains("$$BOOK_PAGE_COUNT", sTokens)
        Assert.DoesNotContain(sTokens, Function(s) s.StartsWith("["))
        ' CANCEL LEAVES THE PAGE LABEL'S STORED EXPRESSION IN THE BOX.
        Assert.Equal("$$BOOK_NAME, page $$PAGE_NUMBER of $$BOOK_PAGE_COUNT", pPage.txtExpression.Text)
        pWindow.Close()
    End Sub

    <Fact>
    Public Sub Apply_WritesACopyAndSetsTheTextForTheSourcesDefaultPage()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        '*** LAYOUT: PAGE 1; MAP SERIES: DEFAULT PAGE 5 CLAMPED TO 3 PAGES, FROM PAGE 2; SERIES INDEX: 9 CLAMPED TO 3
        For Each vCase As String() In {({"Page Label", "Downtown Atlas, page 3 of 6"}),
                                       ({"Grid Label", "Grid B1 (Harbor), page 4; next to 4, 9, 10"}),
                                       ({"Index Label", "Oak Avenue to Oak Avenue"})}
            ' EACH ELEMENT IS OPENED, ITS HIDE BOX CLICKED ONCE AND OK PRESSED, SO THE PAGE IS
            ' DIRTY AND OK APPLIES.
            Dim pElement As IElement = Element(pDocument, vCase(0))
            Dim pOldProperties As IPropertySet = SelriNex(pElement, "SeriesTextProperties")
            Dim pWindow As Form = OpenWindow(pElement)
            Raise(Page(pWindow).chkHideText, "OnClick", EventArgs.Empty)
            Button(pWindow, "cmdOK").PerformClick()
            ' APPLY SETS THE ELEMENT'S TEXT FOR ITS SOURCE'S DEFAULT PAGE; FOR THE GRID LABEL THE
            ' SERIES' THIRD PAGE, FROM PAGE 2, IS PAGE 2 + 3 - 1 = 4.
            Assert.Equal(vCase(1), CType(pElement, ITextElement).Text)
            ' APPLY STORES A NEW SET RATHER THAN CHANGING THE ONE THE ELEMENT HELD, AND THE
            ' CLICKED HIDE BOX, TRUE BEFORE, IS STORED AS FALSE.
            Assert.NotSame(pOldProperties, SelriNex(pElement, "SeriesTextProperties"))
            Assert.False(SelriNex(pElement, "SeriesTextProperties").GetProperty("HideText"))
        Next

        '*** NOTHING EDITED: NOTHING APPLIED
        Dim pThemeLabel As IElement = Element(pDocument, "Theme Label")
        ' OK ON A CLEAN PAGE APPLIES NOTHING, SO THE THEME LABEL KEEPS ITS OWN NAME AS TEXT
        ' INSTEAD OF A DRAWN PAGE.
        Button(OpenWindow(pThemeLabel), "cmdOK").PerformClick()
        Assert.Equal("Theme Label", CType(pThemeLabel, ITextElement).Text)
    End Sub

    <Fact>
    Public Sub CancelAndDeactivate_LeaveTheElementAsItWasAndDisposeThePage()
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pGridLabel As IElement = Element(pDocument, "Grid Label")
        Dim pProperties As IPropertySet = SelriNex(pGridLabel, "SeriesTextProperties")
        Dim pWindow As Form = OpenWindow(pGridLabel)
        Dim pPage As SeriesTextPropertyPage = Page(pWindow)
        ' AN EDIT MAKES THE PAGE DIRTY, SO CANCEL HAS SOMETHING TO THROW AWAY.
        pPage.OptTextSourceLayout.Checked = True
        Assert.True(pPage.IsPageDirty)
        ' CANCEL CLEANS AND DISPOSES THE PAGE, AND THE ELEMENT KEEPS THE VERY SAME PROPERTY SET,
        ' ITS MAP SERIES SOURCE AND ITS TEXT.
        Button(pWindow, "cmdCancel").PerformClick()
        Assert.False(pPage.IsPageDirty)
        Assert.True(pPage.IsDisposed)
        Assert.Same(pProperties, SelriNex(pGridLabel, "SeriesTextProperties"))
        Assert.Equal("MapSeriesFrame", pProperties.GetProperty("TextSourceType"))
        Assert.Equal("Grid Label", CType(pGridLabel, ITextElement).Text)
    End Sub

End Class
