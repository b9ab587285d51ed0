Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports MLCThemes
Imports MLCExceptionHandler
Imports MLCExceptionHandler.HandledExceptionManager
Imports MLCMapSeries
Imports MLCSeriesIndex
Imports MLCExpressions
Imports MLCTOCLayouts
Imports MLCBookLayouts

''' <summary>
''' This class is exposed to COM under the ProgID below. Each instance tracks one text element at a
''' time.
''' </summary>
<ComClass(ZalteViaManager.ClassId, ZalteViaManager.InterfaceId, ZalteViaManager.EventsId), _
 ProgId("ZalteVia.ZalteViaManager")> _
Public Class ZalteViaManager
  '************************************************************************************************************************
  '*** SERIES TEXT PROPERTIES EXIST IN TEXT ELEMENT ***************************************************************************
  '*** SERIES TEXT PROPERTIES BOX GETS ITS OWN TAB ON TEXT ELEMENT PROPERTIES DIALOG ******************************************
  '*** TEXT SOURCE TYPES:
  '***   1) LAYOUT:      LAYOUT VIEW LEVEL INFORMATION
  '***   2) SERIES FRAME:      SERIES INDEX INFO BASED ON CURRENT PAGE NUMBER IN SERIES
  '***   3) SERIES INDEX ELEMENT:  SERIES INDEX INFO BASED ON CURRENT PAGE NUMBER IN ASSOCIATED SERIES INDEX'S SERIES
  '*** SERIES TEXT PROPERTIES BOX CONTAINS:
  '***   1) LIST OF CONDITIONS TO SEE IF SERIES TEXT PROPERTIES CAN BE USED**********************************************
  '***   2) ADVANCED BUTTON TAKES USER TO SERIES TEXT DEFINITION FORM TO PHYSICALLY SET SERIES TEXT PROPERTIES ETC.... **

  '*** REQUIRES MODIFICATION OF GENERIC BEGIN DRAWING AND END DRAWING ... WHEN STARTING LAYOUT DRAW, QUERY EACH FRAME TO FIND
  '** OUT IF IT IS A GENERIC SERIES FRAME ... IF SO, QUERY ASSOCIATED SERIES INDEX NAME AND SERIES INDEX ELEMENT NAME AND COLLECT
  '** INFO (ON START DRAWING ... GATHER ALL GENERIC FRAMES AND PLACE IN SELRINEX START DRAW QUEUE ... UPDATE EVERY END DRAW FOR THAT GENERIC FRAME

  Public Const ClassId As String = "884CEE38-CDB6-41CE-9704-06B8C177BCD2"
  ''' <summary>
  ''' These GUIDs make up the registered COM identity. Changing one breaks clients registered
  ''' against the old value.
  ''' </summary>
  Public Const InterfaceId As String = "591BF581-BDA7-4B8C-A985-EEC6A82075E0"
  Public Const EventsId As String = "D19B0F34-3BB1-4248-B4E5-9AEE70BAC4A5"

  ''' <summary>
  ''' True once the source resolved, and also for elements linked to "&lt;None&gt;". In the
  ''' "&lt;None&gt;" case m_bCanDrawText stays False.
  ''' </summary>
  Private m_bTextElementSet As Boolean = False
  Private m_pTextElement As ITextElement
  Private m_lPageCount As Integer
  Private m_pSeriesTextProperties As IPropertySet
  Private m_pFeatureLayer As IFeatureLayer
  Private m_pFeature As IFeature
  '*** ONE OF THE THINGS THAT COULD HAPPEN ON ANY GIVEN TIME IS THAT THE OBJECTS
  '*** THIS TEXT ELEMENT WAS ASSOCIATED WITH BECOMES OBSOLETE ... SO THE PROPERTIES
  '*** MAY STILL EXIST, BUT HAVE AN INVALID REFERENCE SOMEWHERE
  Private m_sMapSeriesFrameName As String
  Private m_sThematicSeriesFrameName As String
  Private m_sTextSourceType As String
  Private m_sSeriesIndexElementName As String
  Private m_sSeriesText As String
  Private m_bHideText As Boolean
  Private m_bWrapText As Boolean
  ''' <summary>
  ''' Read from the properties from version 2 onward. Version 1 elements get 30.
  ''' </summary>
  Private m_iWrapLength As Short
  Private m_bCanDrawText As Boolean
  '*** MAP SERIES OBECTS ***************************************************
  Private m_pMapSeriesManager As MLCMapSeriesManager
  ''' <summary>
  ''' This is shared by map series and thematic series sources. The thematic label reads its
  ''' FRAME_NAME from here.
  ''' </summary>
  Private m_pSeriesMapFrame As IMapFrame
  '*** THEMATIC SERIES OBJECTS *********************************************
  Private m_pThematicSeriesManager As MLCThematicSeriesManager
  '*** SERIES INDEX OBECTS *************************************************
  Private m_pSeriesIndexManager As MLCSeriesIndexManager
  Private m_pSeriesIndexElement As IGroupElement
  '*** EXPRESSION EVALUATOR ************************************************
  Private m_pExpressionEvaluator As MLCExpressionEvaluator = New MLCExpressionEvaluator

  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub RegisterFunction(ByVal registerType As Type)
  End Sub

  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub UnregisterFunction(ByVal registerType As Type)
  End Sub

  '***************************************************************************************************************************
  '***************************************************************************************************************************
  '******* RESET ( CLOSE OUT ANY THINGS THAT NEED TO BE CLOSED ... )  ********************************************************
  '***************************************************************************************************************************
  Public Sub Reset()
    '*** INITIALIZE OBECTS ***********************************************************************************************
    m_pSeriesTextProperties = Nothing
    m_pTextElement = Nothing
    m_pFeature = Nothing
    m_pFeatureLayer = Nothing
    m_bTextElementSet = False
    m_bCanDrawText = False
    '*** MAP SERIES OBECTS ***********************************************************************************************
    m_pMapSeriesManager = Nothing
    m_pSeriesMapFrame = Nothing
    '*** THEMATIC SERIES OBJECTS *****************************************************************************************
    m_pThematicSeriesManager = Nothing
    '*** SERIES INDEX OBECTS *********************************************************************************************
    m_pSeriesIndexManager = Nothing
    m_pSeriesIndexElement = Nothing

  End Sub

  ''' <summary>
  ''' This reads the element's series properties and resolves their parent frame or index element,
  ''' keeping its manager for drawing. Failures are shown as a dialog and never rethrown, and leave
  ''' the element not set.
  ''' </summary>
  Public Sub SetTextElement(ByRef TextElement As ITextElement)
    Try

      Dim lVersion As Integer
      '***************************************************************************************************
      Dim pApplication As IApplication
      Dim pMxDoc As IMxDocument
      ' AppRef resolves to the running application, so this code works only inside the host
      ' application's process.
      pApplication = CreateObject("esriFramework.AppRef")
      pMxDoc = pApplication.Document
      '***************************************************************************************************
      If Not HasSeriesTextProperties(TextElement) Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextElement", "Text element no longer has series properties.")
      End If
      m_pTextElement = TextElement
      '*** GET FEATURE FROM SERIES TEXT PROPERTIES IF MAP SERIES TEXT ELEMENT
      Dim pElement As IElement = TextElement
      Dim pElementProperties As IElementProperties = pElement
      Dim pPropertySet As IPropertySet = pElementProperties.CustomProperty
      Dim pSelriNexProperties As IPropertySet = pPropertySet.GetProperty("SelriNexProperties")
      m_pSeriesTextProperties = pSelriNexProperties.GetProperty("SeriesTextProperties")
      m_sTextSourceType = m_pSeriesTextProperties.GetProperty("TextSourceType")
      m_sMapSeriesFrameName = m_pSeriesTextProperties.GetProperty("MapSeriesFrameName")
      m_sSeriesIndexElementName = m_pSeriesTextProperties.GetProperty("SeriesIndexElementName")
      m_sSeriesText = m_pSeriesTextProperties.GetProperty("SeriesText")
      m_bHideText = m_pSeriesTextProperties.GetProperty("HideText")

      lVersion = m_pSeriesTextProperties.GetProperty("Version")
      ' Version 1 properties predate thematic frames and wrapping, so defaults apply: no thematic
      ' frame, no wrap, and a wrap length of 30. A version below 1 leaves these three fields
      ' holding their values from an earlier call.
      If lVersion = 1 Then
        m_sThematicSeriesFrameName = "<None>"
        m_bWrapText = False
        m_iWrapLength = 30
      ElseIf lVersion >= 2 Then
        m_sThematicSeriesFrameName = CStr(m_pSeriesTextProperties.GetProperty("ThematicSeriesFrameName"))
        m_bWrapText = CBool(m_pSeriesTextProperties.GetProperty("WrapText"))
        m_iWrapLength = CShort(m_pSeriesTextProperties.GetProperty("WrapLength"))
      End If

      '** DETERMINE IF THE PARENT "SOURCE" OF THE TEXT ELEMENTs PROPERTIES EXISTS AND
      '** ABLE TO FIND THE CURRENT PAGE NUMBER BASED UPON THIS TEXT ELEMENT'S PROPERTIES
      If m_sTextSourceType = "Layout" Then
        m_bTextElementSet = True
      ElseIf m_sTextSourceType = "MapSeriesFrame" Then
        ' "<None>" means the element is not linked to a frame. It counts as set but not drawable,
        ' and Exit Sub skips the final CanDrawText recheck so m_bCanDrawText stays False.
        If m_sMapSeriesFrameName = "<None>" Then
          m_bTextElementSet = True
          m_bCanDrawText = False
          Exit Sub
        End If

        m_pSeriesMapFrame = FindDataFrame(pMxDoc, m_sMapSeriesFrameName)
        If m_pSeriesMapFrame Is Nothing Then
          Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextElement", "Parent Map Series Frame no longer exists in Layout.")
          m_bTextElementSet = False
          Exit Sub
        Else
          m_pMapSeriesManager = New MLCMapSeriesManager
          m_pMapSeriesManager.Reset()
          If Not m_pMapSeriesManager.IsMapSeriesFrame(m_pSeriesMapFrame) Then
            Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextElement", "Parent Data Frame has no series properties.")
            m_bTextElementSet = False
            Exit Sub
          End If
          If Not m_pMapSeriesManager.CanDrawPages(m_pSeriesMapFrame) Then
            Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextElement", "Parent Data Frame can't be drawn.")
            m_bTextElementSet = False
            Exit Sub
          Else
            '*** READY TO GO ... CAN DRAW TEXT FROM THIS MAP SERIES FRAME ******************
            m_pMapSeriesManager.SetMapFrame(m_pSeriesMapFrame)
            '*** HERE WE HAVE THE GUARANTEE THAT WE HAVE A VALID SERIES FRAME AND WE
            '** HAVE CHECKED OUT AND COLLECTED AN UP TO DATE VERSION OF THE PAGE INDEX TABLE
            '** BASED UPON THE NAME OF THE INDEX LAYER
            m_pFeatureLayer = m_pMapSeriesManager.IndexLayer
            m_bTextElementSet = True

          End If 'IF CANDRAW MAP SERIES PAGES

        End If 'IF SERIES FRAME EXISTS

      ElseIf m_sTextSourceType = "ThematicSeriesFrame" Then
        If m_sThematicSeriesFrameName = "<None>" Then
          m_bTextElementSet = True
          m_bCanDrawText = False
          Exit Sub
        End If
        m_pSeriesMapFrame = FindDataFrame(pMxDoc, m_sThematicSeriesFrameName)

        If m_pSeriesMapFrame Is Nothing Then
          Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextElement", "Parent Thematic Series Frame no longer exists in Layout.")
          m_bTextElementSet = False
          Exit Sub
        Else
          m_pThematicSeriesManager = New MLCThematicSeriesManager
          m_pThematicSeriesManager.Reset()
          If Not m_pThematicSeriesManager.IsThematicSeriesFrame(m_pSeriesMapFrame) Then
            Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextElement", "Parent Data Frame has no series properties.")
            m_bTextElementSet = False
            Exit Sub
          End If
          If Not m_pThematicSeriesManager.CanDrawThemes(m_pSeriesMapFrame) Then
            Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextElement", "Parent Data Frame can't be drawn.")
            m_bTextElementSet = False
            Exit Sub

          Else

            m_pThematicSeriesManager.SetMapFrame(m_pSeriesMapFrame)
            m_bTextElementSet = True

          End If 'IF SERIES IS SETUP ENOUGH TO BE DRAWN

        End If 'IF THEMATIC SERIES FRAME OBJECT EXISTS

      ElseIf m_sTextSourceType = "SeriesIndexElement" Then
        If m_sSeriesIndexElementName = "<None>" Then
          m_bTextElementSet = True
          m_bCanDrawText = False
          Exit Sub
        End If

        Dim pPossibleSeriesIndexElement As IElement = FindElementByName(pMxDoc, m_sSeriesIndexElementName)
        If pPossibleSeriesIndexElement Is Nothing Then
          Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextElement", "Parent Series Index Element no longer exists in Layout.")
          m_bTextElementSet = False
          Exit Sub
        Else
          ' Only a group element can carry series index properties, so any other element type is
          ' rejected before the index manager sees it.
          If Not TypeOf pPossibleSeriesIndexElement Is IGroupElement Then
            Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextElement", "Parent Series Index Element has no series properties.")
            m_bTextElementSet = False
            Exit Sub
          Else
            m_pSeriesIndexElement = pPossibleSeriesIndexElement
            '*** IF WE GOT THIS FAR ... WE KNOW WE HAVE A VALID INDEX ELEMENT
            m_pSeriesIndexManager = New MLCSeriesIndexManager
            If Not m_pSeriesIndexManager.IsSeriesIndexElement(m_pSeriesIndexElement) Then
              Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextElement", "Parent Series Index has no series properties.")
              m_bTextElementSet = False
              Exit Sub
            End If

            If Not m_pSeriesIndexManager.CanDrawIndex(m_pSeriesIndexElement) Then
              Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextElement", "Parent Series Index Element can't be drawn.")
              m_bTextElementSet = False
              Exit Sub
            Else
              m_pSeriesIndexManager.SetIndexElement(m_pSeriesIndexElement)
              m_bTextElementSet = True

            End If 'IF INDEX IS READY TO BE DRAWN
          End If 'IF PARENT SERIES INDEX ELEMENT HAS SERIES PROPERTIES
        End If 'IF PARENT SERIES INDEX ELEMENT EXISTS
      End If 'IF TEXT SOURCE TYPE TO SET THINGS UP ACCORDING TO SERIES TYPE
      ' The drawable state is recomputed from the element's stored properties. This includes the
      ' stored CanDrawText flag, which the branches above do not read.
      m_bCanDrawText = CanDrawText(m_pTextElement)
    Catch ex As Exception
      m_bTextElementSet = False
      ShowDialog("An error has occured while attempting read series text element properties." & vbCrLf, "", "", ex, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, UserErrorDefaultButton.Default)
    End Try
  End Sub

  Public Function IsSeriesTextElement(ByRef TextElement As ITextElement) As Boolean
    Return HasSeriesTextProperties(TextElement)
  End Function

  ''' <summary>
  ''' This recomputes drawability from the element's stored properties alone and leaves every class
  ''' field untouched.
  ''' </summary>
  Public Function CanDrawText(ByRef TextElement As ITextElement) As Boolean
    Dim bCanDrawText As Boolean = False
    '*** MAKE SURE THE TEXT ELEMENT'S PROPERTIES STILL EXIST ********************
    If Not HasSeriesTextProperties(TextElement) Then
      bCanDrawText = False
    Else
      Dim lVersion As Integer
      Dim pElement As IElement = TextElement
      Dim pElementProperties As IElementProperties = pElement
      Dim pPropertySet As IPropertySet = pElementProperties.CustomProperty
      Dim pSelriNexProperties As IPropertySet = pPropertySet.GetProperty("SelriNexProperties")
      Dim sTextSourceType, sMapSeriesFrameName, sThematicSeriesFrameName, sIndexElementName, sSeriesText As String
      Dim bStoredCanDrawText As Boolean
      Dim pSeriesTextProperties As IPropertySet = pSelriNexProperties.GetProperty("SeriesTextProperties")
      '*** GET ALL NEEDED INFO FROM TEXT ELEMENT ***************************************************
      sTextSourceType = pSeriesTextProperties.GetProperty("TextSourceType")
      sMapSeriesFrameName = pSeriesTextProperties.GetProperty("MapSeriesFrameName")
      sIndexElementName = pSeriesTextProperties.GetProperty("SeriesIndexElementName")
      sSeriesText = pSeriesTextProperties.GetProperty("SeriesText")
      bStoredCanDrawText = pSeriesTextProperties.GetProperty("CanDrawText")
      lVersion = pSeriesTextProperties.GetProperty("Version")
      ' A version below 1 leaves the thematic frame name unassigned. It is only read again on the
      ' thematic branch, which rereads it from the properties.
      If lVersion = 1 Then
        sThematicSeriesFrameName = "<None>"
      ElseIf lVersion >= 2 Then
        sThematicSeriesFrameName = CStr(pSeriesTextProperties.GetProperty("ThematicSeriesFrameName"))
      End If
      '***************************************************************************************************
      Dim pApplication As IApplication
      Dim pMxDoc As IMxDocument
      pApplication = CreateObject("esriFramework.AppRef")
      pMxDoc = pApplication.Document
      '***************************************************************************************************
      Dim pSeriesMapFrame As IMapFrame
      '*** DETERMINE IF THE PARENT "SOURCE" OF THE TEXT ELEMENTs PROPERTIES EXISTS AND
      '** ABLE TO FIND THE CURRENT PAGE NUMBER BASED UPON THIS TEXT ELEMENT'S PROPERTIES
      If sTextSourceType = "Layout" Then
          bCanDrawText = True
        ElseIf sTextSourceType = "MapSeriesFrame" Then
          ' When the stored CanDrawText flag is False, a series source is never drawable, whatever
          ' the state of its frame or index.
          If bStoredCanDrawText = True Then
            sMapSeriesFrameName = CStr(pSeriesTextProperties.GetProperty("MapSeriesFrameName"))
            If sMapSeriesFrameName = "<None>" Then
              bCanDrawText = False
            Else
              pSeriesMapFrame = FindDataFrame(pMxDoc, sMapSeriesFrameName)
              If pSeriesMapFrame Is Nothing Then
                bCanDrawText = False
              Else
                Dim pMapSeriesManager As New MLCMapSeriesManager
                pMapSeriesManager.Reset()
                If Not pMapSeriesManager.IsMapSeriesFrame(pSeriesMapFrame) Then
                  bCanDrawText = False
                Else
                  If Not pMapSeriesManager.CanDrawPages(pSeriesMapFrame) Then
                    bCanDrawText = False
                  Else
                    '*** READY TO GO ... CAN DRAW TEXT FROM THIS MAP SERIES FRAME ******************
                    bCanDrawText = True
                  End If 'IF CANDRAW MAP SERIES PAGES
                End If 'IF SERIES FRAME EXISTS
              End If 'IF SERIES FRAME FOUND
            End If 'IF SERIES FRAME NAME IS NOT INVALID "<NONE>" STRING

          End If 'IF CANDRAWTEXT FLAG IS TRUE
        ElseIf sTextSourceType = "ThematicSeriesFrame" Then
          If bStoredCanDrawText = True Then
            sThematicSeriesFrameName = CStr(pSeriesTextProperties.GetProperty("ThematicSeriesFrameName"))
            If sThematicSeriesFrameName = "<None>" Then
              bCanDrawText = False
            Else
              pSeriesMapFrame = FindDataFrame(pMxDoc, sThematicSeriesFrameName)
              If pSeriesMapFrame Is Nothing Then
                bCanDrawText = False
              Else
                Dim pThematicSeriesManager As New MLCThematicSeriesManager
                pThematicSeriesManager.Reset()

                If Not pThematicSeriesManager.IsThematicSeriesFrame(pSeriesMapFrame) Then
                  bCanDrawText = False
                Else
                  If Not pThematicSeriesManager.CanDrawThemes(pSeriesMapFrame) Then
                    bCanDrawText = False
                  Else
                    '*** READY TO GO ... CAN DRAW TEXT FROM THIS THEMATIC SERIES FRAME ******************
                    bCanDrawText = True

                  End If 'IF CANDRAW THEMES
                End If 'IF IS THEMATIC SERIES FRAME
              End If 'IF THEMATIC SERIES FRAME FOUND
            End If 'IF VALID THEMATIC SERIES FRAME IS SPECIFIED IN SERIES PROPERTIES
          End If 'IF CANDRAW TEXT FLAG IS TRUE
        ElseIf sTextSourceType = "SeriesIndexElement" Then
          If bStoredCanDrawText = True Then
            If sIndexElementName = "<None>" Then
              bCanDrawText = False
            Else
              Dim pPossibleSeriesIndexElement As IElement = FindElementByName(pMxDoc, sIndexElementName)
              If pPossibleSeriesIndexElement Is Nothing Then
                bCanDrawText = False
              Else
                '*** CHECK TO SEE IF THE ELEMENT IS A GROUP ELEMENT
                If Not TypeOf pPossibleSeriesIndexElement Is IGroupElement Then
                  bCanDrawText = False
                Else
                  '*** CHECK TO SEE IF VALID SERIES INDEX ELEMENT
                  Dim pPossibleSeriesIndexGroupElement As IGroupElement = pPossibleSeriesIndexElement
                  Dim pSeriesIndexManager As New MLCSeriesIndexManager
                  If Not pSeriesIndexManager.IsSeriesIndexElement(pPossibleSeriesIndexGroupElement) Then
                    bCanDrawText = False
                  Else
                    If Not pSeriesIndexManager.CanDrawIndex(pPossibleSeriesIndexGroupElement) Then
                      bCanDrawText = False

                    Else
                      bCanDrawText = True

                    End If 'IF SERIES INDEX CAN BE DRAWN
                  End If 'IF IS SERIES INDEX ELEMENT
                End If 'IF ELEMENT IS A GROUP ELEMENT
              End If 'IF SERIES ELEMENT IS FOUND
            End If 'IF INDEX ELEMENT NAME IS VALID

          End If 'IF CANDRAW FLAG IS TRUE
        End If 'CAN WE DRAW THE SERIES TEXT ELEMENT
    End If 'IF TEXT ELEMENT HAS VALID SERIES PROPERTIES
    Return bCanDrawText
  End Function

  ''' <summary>
  ''' PageNumber is copied to a local, so the caller's variable is not changed even though it is
  ''' passed ByRef.
  ''' </summary>
  Public Sub SetTextToPageNumber(ByRef PageNumber As Integer)
    Dim numPages As Integer
    Dim StartingPage As Integer
    Dim lMapSeriesPageNumber As Integer
    Try
      '*** SET THE LOCAL VARIABLE ***************************************************************************
      lMapSeriesPageNumber = PageNumber

      ' Called before SetTextElement succeeded, this raises and the Catch shows a dialog. No text
      ' is drawn.
      If Not m_bTextElementSet Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.SetTextToPageNumber", "TextElement has not been set.")
      End If
      ' An element that is set but not drawable (linked to "<None>") has no manager of its own, so
      ' no page is drawn for it.
      If Not m_bCanDrawText Then Exit Sub

      '*** IF THIS IS A SERIES MAP FRAME TEXT ELEMENT ***
      '*** CHECK TO MAKE SURE PAGE EXISTS WITHIN CURRENT RANGE OF PAGES
      If m_sTextSourceType = "MapSeriesFrame" Then

        '** THE CURRENT PAGE POINTER COULD START AT A NUMBER OTHER THAN 1 ... THIS WOULD
        '** BE THE CASE IF THERE ARE PAGES PRE-PENDED TO THE STACK
        numPages = m_pMapSeriesManager.PageCount
        StartingPage = m_pMapSeriesManager.StartingPage

        '*** VERIFY THAT THE PAGE NUMBER IS WITHIN THE RANGE OF VALID PAGES **********************
        If numPages + StartingPage - 1 >= lMapSeriesPageNumber And StartingPage <= lMapSeriesPageNumber Then
          '*** GIVEN PAGE NUMBER ---> GET PAGE FEATURE FROM MANAGER BASED ON THE STARTING PAGE
          m_pFeature = m_pMapSeriesManager.GetPageFeature(lMapSeriesPageNumber - StartingPage + 1)
          '*** GET PAGE NUMBER OF THE FEATURE FROM THE MANAGER
          lMapSeriesPageNumber = m_pMapSeriesManager.GetPageNumber(m_pFeature)
        Else
          ' With no feature, GetMapSeriesLabelText shows either empty text or the text element's
          ' own name, depending on HideText.
          m_pFeature = Nothing
        End If
      ElseIf m_sTextSourceType = "SeriesIndexElement" Then
        '*** IF THE PAGE NUMBER IS OUT OF RANGE WE WON'T TREAT IT LIKE AN ERROR ... WE'LL JUST DRAW THE EMPTY PAGE TEXT
        If lMapSeriesPageNumber < 0 Or lMapSeriesPageNumber > m_pSeriesIndexManager.PageCount Then
        End If
      End If
      ' For a series index source, out-of-range pages are not rejected here.
      ' GetSeriesIndexLabelText handles any page above the index's PageCount.
      DrawPage(lMapSeriesPageNumber)

    Catch ex As Exception
      ShowDialog("An error has occured while attempting to update series text element." & vbCrLf, "", "", ex, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, UserErrorDefaultButton.Default)
    End Try
  End Sub

  Public Function MakeSeriesTextProperties() As IPropertySet
    MakeSeriesTextProperties = NewSeriesTextProperties()
  End Function

  ''' <summary>
  ''' This is not wrapped in Try, so a False result reaches the caller as an error instead of a
  ''' dialog.
  ''' </summary>
  Public Sub AddSeriesTextProperties(ByRef TextElement As ITextElement, ByRef SeriesProperties As IPropertySet)
    If Not SetSeriesTextProperties(TextElement, SeriesProperties) Then
      Err.Raise(vbObjectError + 513, "ZalteViaManager.AddSeriesTextProperties", "Error attempting to set series text properties.")
    End If
  End Sub

  Public Sub RemoveSeriesTextProperties(ByRef TextElement As ITextElement)
    DeleteSeriesTextProperties(TextElement)
  End Sub

  '***************************************************************************
  '***************************************************************************
  '***************************************************************************
  Private Sub DrawPage(ByRef PageNumber As Integer)
    Dim dDate As Date
    Dim sExpression As String
    ' DATE receives this Date value itself, while the DATE_* and TIME_* keys receive preformatted
    ' strings.
    dDate = Today

    '*** GET THE LABEL TEXT FOR THE CURRENT PAGE BASED UPON THE TEXT SOURCE TYPE
    '**********************************************************************
    If m_sTextSourceType = "Layout" Then
      sExpression = GetLayoutLabelText(PageNumber, dDate)
      '**********************************************************************

    ElseIf m_sTextSourceType = "MapSeriesFrame" Then
      sExpression = GetMapSeriesLabelText(m_pFeature, PageNumber, dDate)
      '**********************************************************************

    ElseIf m_sTextSourceType = "ThematicSeriesFrame" Then
      sExpression = GetThematicSeriesLabelText(PageNumber, dDate)
      '**********************************************************************

    ElseIf m_sTextSourceType = "SeriesIndexElement" Then
      sExpression = GetSeriesIndexLabelText(PageNumber, dDate)

    End If

    ' Wrapping happens before the text is assigned. The $$NEWLINE token is turned into a line
    ' break only when wrapping is on with a positive width.
    If m_bWrapText Then
      sExpression = WrapText(sExpression, m_iWrapLength)
    End If
    m_pTextElement.Text = sExpression

    '*** NOW THAT WE'VE MODIFIED THE TEXT CONTENTS OF THE ELEMENT
    '*** DO A PARTIAL REFRESH ON THE TEXT ELEMENT ONLY
    Dim pApplication As IApplication
    Dim pMxDoc As IMxDocument
    Dim pActiveView As IActiveView
    pApplication = CreateObject("esriFramework.AppRef")
    pMxDoc = pApplication.Document
    pActiveView = pMxDoc.ActiveView
    ' Only the graphics phase for this one element is invalidated, so the maps in the layout are
    ' not redrawn.
    pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, m_pTextElement, Nothing)
  End Sub
  '*****************************************************************************
  '*****************************************************************************
  '*****************************************************************************

  Public ReadOnly Property ParentMapSeriesFrame() As IMapFrame
    Get
      ' These property getters raise straight to the caller. They require a set element and a
      ' drawable state, and some also require a particular source type.
      If Not m_bTextElementSet Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentMapSeriesFrame", "Text Element has not been set.")
      End If
      '*** AT THIS POINT ALL TEXT DATA HAS BEEN SET
      If Not m_bCanDrawText Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentMapSeriesFrame", "Text Element properties have not been set.")
      End If

      ' The map frame is exposed only for map series text. Thematic text also stores
      ' m_pSeriesMapFrame, but it cannot be read through this property.
      If m_sTextSourceType <> "MapSeriesFrame" Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentMapSeriesFrame", "Text Element is not tied to a map series frame.")
      End If

      ParentMapSeriesFrame = m_pSeriesMapFrame
    End Get
  End Property
  Public ReadOnly Property ParentMapSeriesFrameName() As String
    Get
      If Not m_bTextElementSet Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentMapSeriesFrameName", "Text Element has not been set.")
      End If
      '*** AT THIS POINT ALL TEXT DATA HAS BEEN SET
      If Not m_bCanDrawText Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentMapSeriesFrameName", "Text Element properties have not been set.")
      End If

      If m_sTextSourceType <> "MapSeriesFrame" Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentMapSeriesFrameName", "Text Element is not tied to a map series frame.")
      End If

      ParentMapSeriesFrameName = m_sMapSeriesFrameName
    End Get
  End Property

  Public ReadOnly Property ParentSeriesIndexElement() As IGroupElement
    Get
      If Not m_bTextElementSet Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentSeriesIndexElement", "Text Element has not been set.")
      End If
      '*** AT THIS POINT ALL TEXT DATA HAS BEEN SET
      If Not m_bCanDrawText Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentSeriesIndexElement", "Text Element properties have not been set.")
      End If

      If m_sTextSourceType <> "SeriesIndexElement" Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentSeriesIndexElement", "Text Element is not tied to a series index element.")
      End If

      ParentSeriesIndexElement = m_pSeriesIndexElement
    End Get
  End Property

  Public ReadOnly Property ParentSeriesIndexElementName() As String
    Get
      If Not m_bTextElementSet Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentSeriesIndexElement", "Text Element has not been set.")
      End If
      '*** AT THIS POINT ALL TEXT DATA HAS BEEN SET
      If Not m_bCanDrawText Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentSeriesIndexElement", "Text Element properties have not been set.")
      End If

      If m_sTextSourceType <> "SeriesIndexElement" Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.ParentSeriesIndexElement", "Text Element is not tied to a series index element.")
      End If

      ParentSeriesIndexElementName = m_sSeriesIndexElementName
    End Get
  End Property

  ''' <summary>
  ''' The source type is readable only while the text is drawable, so "&lt;None&gt;"-linked elements
  ''' raise here.
  ''' </summary>
  Public ReadOnly Property TextSourceType() As String
    Get
      If Not m_bTextElementSet Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.TextSourceType", "Text Element has not been set.")
      End If
      '*** AT THIS POINT ALL TEXT DATA HAS BEEN SET
      If Not m_bCanDrawText Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.TextSourceType", "Text Element properties have not been set.")
      End If
      TextSourceType = m_sTextSourceType
    End Get
  End Property
  Public ReadOnly Property HideText() As Boolean
    Get
      If Not m_bTextElementSet Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.HideText", "Text Element has not been set.")
      End If
      '*** AT THIS POINT ALL TEXT DATA HAS BEEN SET
      If Not m_bCanDrawText Then
        Err.Raise(vbObjectError + 513, "ZalteViaManager.HideText", "Text Element properties have not been set.")
      End If

      HideText = m_bHideText
    End Get
  End Property

  Private Function GetMapSeriesLabelText(ByRef pFeature As IFeature, ByRef PageNumber As Integer, ByVal dDate As Date) As String
    '*** CREATE UNIQUE COLLECTION OF FIELDS AND VALUES
    '*** OTHER VALUES MAY BE APPENDED ... FOR EXAMPLE SERIES FRAME INFO
    Dim pCollection As Collection
    Dim lPageNumber As Integer
    Dim bHasExpression As Boolean
    ' DATE_MEDIUM and DATE_LONG both use the "D" pattern, and TIME_MEDIUM and TIME_LONG both use
    ' "T", so each pair yields the same text.
    Dim dShortDate As String = Today.ToString("d")
    Dim dMediumDate As String = Today.ToString("D")
    Dim dLongDate As String = Today.ToString("D")
    Dim tShortTime As String = TimeOfDay.ToString("t")
    Dim tMediumTime As String = TimeOfDay.ToString("T")
    Dim tLongTime As String = TimeOfDay.ToString("T")

    Dim sTemplate As String
    Dim sTemplateProjectName As String
    Dim sTemplateProjectPath As String
    Dim sTemplateProjectDrive As String

    '***************************************************************************************************
    Dim pApplication As IApplication

    pApplication = CreateObject("esriFramework.AppRef")
    '*** GET TOC PROJECT LEVEL PROPERTIES!
    sTemplate = pApplication.Templates.Item(pApplication.Templates.Count - 1)
    sTemplateProjectName = ParsePath(sTemplate, "FILE_ONLY")
    sTemplateProjectPath = ParsePath(sTemplate, "PATH_ONLY")
    sTemplateProjectDrive = ParsePath(sTemplate, "DRIVE_ONLY")

    '***************************************************************************************************
    '** USE PAGE NUMBER TO COLLECT DATA FIELDS, VALUES AND EXPRESSION STRING
    lPageNumber = PageNumber
    pCollection = New Collection
    '*** SET PAGE NUMBER
    pCollection.Add(PageNumber, "PAGE_NUMBER")

    Dim pElement As IElement
    Dim pElementProperties As IElementProperties
    pElement = m_pSeriesMapFrame
    pElementProperties = pElement
    Dim pPropertySet As IPropertySet
    pPropertySet = pElementProperties.CustomProperty
    Dim pSelriNexProperties As IPropertySet
    pSelriNexProperties = pPropertySet.GetProperty("SelriNexProperties")
    Dim pMapSeriesProperties As IPropertySet
    pMapSeriesProperties = pSelriNexProperties.GetProperty("MapSeriesProperties")
    Dim sAdjacentAll As String
    Dim sAdjacentTopAll As String
    Dim sAdjacentTopBest As String
    Dim sAdjacentBottomAll As String
    Dim sAdjacentBottomBest As String
    Dim sAdjacentLeftAll As String
    Dim sAdjacentLeftBest As String
    Dim sAdjacentRightAll As String
    Dim sAdjacentRightBest As String
    Dim sAdjacentTopLeft As String
    Dim sAdjacentTopRight As String
    Dim sAdjacentBottomLeft As String
    Dim sAdjacentBottomRight As String
    sAdjacentAll = ""
    sAdjacentTopAll = ""
    sAdjacentTopBest = ""
    sAdjacentBottomAll = ""
    sAdjacentBottomBest = ""
    sAdjacentLeftAll = ""
    sAdjacentLeftBest = ""
    sAdjacentRightAll = ""
    sAdjacentRightBest = ""
    sAdjacentTopLeft = ""
    sAdjacentTopRight = ""
    sAdjacentBottomLeft = ""
    sAdjacentBottomRight = ""

    ' The adjacent-page strings stay empty unless this property check passes. Each list is then
    ' sorted with ", " as its delimiter.
    If ExistsInProperties(pMapSeriesProperties, "HasAdjacentLabels", True) Then
      sAdjacentAll = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentAll"), ", ")
      sAdjacentTopAll = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentTopAll"), ", ")
      sAdjacentTopBest = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentTopBest"), ", ")
      sAdjacentBottomAll = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentBottomAll"), ", ")
      sAdjacentBottomBest = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentBottomBest"), ", ")
      sAdjacentLeftAll = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentLeftAll"), ", ")
      sAdjacentLeftBest = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentLeftBest"), ", ")
      sAdjacentRightAll = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentRightAll"), ", ")
      sAdjacentRightBest = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentRightBest"), ", ")
      sAdjacentTopLeft = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentTopLeft"), ", ")
      sAdjacentTopRight = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentTopRight"), ", ")
      sAdjacentBottomLeft = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentBottomLeft"), ", ")
      sAdjacentBottomRight = SortDelimitedString(pMapSeriesProperties.GetProperty("AdjacentBottomRight"), ", ")
    End If

    ' The unsuffixed side keys take the "Best" lists, while the _ALL keys below take the full
    ' lists.
    pCollection.Add(sAdjacentTopBest, "ADJACENT_PAGE_TOP")
    pCollection.Add(sAdjacentBottomBest, "ADJACENT_PAGE_BOTTOM")
    pCollection.Add(sAdjacentLeftBest, "ADJACENT_PAGE_LEFT")
    pCollection.Add(sAdjacentRightBest, "ADJACENT_PAGE_RIGHT")
    pCollection.Add(sAdjacentTopLeft, "ADJACENT_PAGE_TOP_LEFT")
    pCollection.Add(sAdjacentTopRight, "ADJACENT_PAGE_TOP_RIGHT")
    pCollection.Add(sAdjacentBottomLeft, "ADJACENT_PAGE_BOTTOM_LEFT")
    pCollection.Add(sAdjacentBottomRight, "ADJACENT_PAGE_BOTTOM_RIGHT")

    pCollection.Add(sAdjacentTopAll, "ADJACENT_PAGE_TOP_ALL")
    pCollection.Add(sAdjacentBottomAll, "ADJACENT_PAGE_BOTTOM_ALL")
    pCollection.Add(sAdjacentLeftAll, "ADJACENT_PAGE_LEFT_ALL")
    pCollection.Add(sAdjacentRightAll, "ADJACENT_PAGE_RIGHT_ALL")
    pCollection.Add(sAdjacentAll, "ADJACENT_PAGE_ALL")

    pCollection.Add(dDate, "DATE")
    pCollection.Add(dShortDate, "DATE_SHORT")
    pCollection.Add(dMediumDate, "DATE_MEDIUM")
    pCollection.Add(dLongDate, "DATE_LONG")

    pCollection.Add(tShortTime, "TIME_SHORT")
    pCollection.Add(tMediumTime, "TIME_MEDIUM")
    pCollection.Add(tLongTime, "TIME_LONG")

    '*** ADD IN TOC PROJECT LEVEL PROPERTIES AS
    '*** FIXED EXPRESSION STRINGS
    pCollection.Add(sTemplateProjectName, "PROJECT_NAME")
    pCollection.Add(sTemplate, "PROJECT_FULLNAME")
    pCollection.Add(sTemplateProjectPath, "PROJECT_PATH")
    pCollection.Add(sTemplateProjectDrive, "PROJECT_DRIVE")

    '*** ADD IN PARENT FRAME PROPERTIES AS
    '*** FIXED EXPRESSION STRINGS
    pElement = m_pSeriesMapFrame
    pElementProperties = pElement
    ' FRAME_NAME is the element name of the series data frame, not of the text element.
    pCollection.Add(pElementProperties.Name, "FRAME_NAME")

    '*** ADD IN LAYOUT AND TEMPLATE LEVEL PROPERTIES AS
    '*** FIXED EXPRESSION STRINGS
    Dim sParentSectionKey As String
    Dim sParentBookKey As String
    Dim sSectionName As String
    Dim sBookName As String

    Dim lBookPageNumber As Integer
    Dim lTemplatePageNumber As Integer
    Dim lTemplatePageCount As Object
    Dim lSectionPageCount As Object
    Dim lBookPageCount As Object
    Dim lPageBias As Integer

    Dim v As Object
    Dim sPageTemplateKeys As String
    Dim sKeyAndPageNumber() As String

    Dim pBookLayoutManager As MLCBookLayoutManager
    Dim oColSectionPageTemplateKeys As Collection

    Dim pTocLayoutManager As New MLCTOCLayoutsManager
    Dim sFocusLayoutKey As String
    Dim sFocusLayoutName As String
    sFocusLayoutName = pTocLayoutManager.ActiveName
    ' Book and section keys are added only for a section template. A series layout gets
    ' TEMPLATE_NAME alone, and any other type adds neither.
    If pTocLayoutManager.ActiveType = "SectionTemplate" Then
      '*** WITHIN SECTION PROPERTY CAN SHOW UP WITHIN DATA ... TREATED AS A "REGULAR" LAYOUT VIEW
      pBookLayoutManager = New MLCBookLayoutManager()
      sFocusLayoutKey = pTocLayoutManager.ActiveKey
      sParentSectionKey = pBookLayoutManager.ParentSectionKey(sFocusLayoutKey)
      sParentBookKey = pBookLayoutManager.ParentBookKey(sParentSectionKey)
      sSectionName = pBookLayoutManager.SectionName(sParentSectionKey)
      sBookName = pBookLayoutManager.BookName(sParentBookKey)

      lPageBias = 0
      oColSectionPageTemplateKeys = pBookLayoutManager.SectionPageTemplateKeys(sParentSectionKey)

      For v = 1 To oColSectionPageTemplateKeys.Count
        sPageTemplateKeys = oColSectionPageTemplateKeys.Item(v)
        '*** KEY AND PAGE NUMBER ARE SEPARATED BY "$"
        sKeyAndPageNumber = Split(sPageTemplateKeys, "$")
        sPageTemplateKeys = sKeyAndPageNumber(0)
        lTemplatePageNumber = sKeyAndPageNumber(1)
        ' A key matches only when both the layout key and the page number match. The first match
        ' wins, and its 1-based position in the list becomes the bias.
        If sPageTemplateKeys = sFocusLayoutKey And lTemplatePageNumber = lPageNumber Then
          lPageBias = v
          Exit For
        End If
      Next

      lTemplatePageCount = pBookLayoutManager.TemplatePageCount(sFocusLayoutKey)
      lSectionPageCount = pBookLayoutManager.SectionPageCount(sParentSectionKey)
      lBookPageCount = pBookLayoutManager.BookPageCount(sParentBookKey)
      pCollection.Add(sFocusLayoutName, "TEMPLATE_NAME")
      pCollection.Add(sSectionName, "SECTION_NAME")
      pCollection.Add(sBookName, "BOOK_NAME")
      pCollection.Add(lTemplatePageCount, "TEMPLATE_PAGE_COUNT")
      pCollection.Add(lSectionPageCount, "SECTION_PAGE_COUNT")
      pCollection.Add(lBookPageCount, "BOOK_PAGE_COUNT")

      lBookPageNumber = pBookLayoutManager.SectionStartingPageNumber(sParentSectionKey)
      ' BOOK_PAGE_NUMBER is the section's starting page plus the 1-based position of the matching
      ' key, minus one. A section starting at 20 with a match at the 3rd key gives 22. With no
      ' match the bias stays 0 and the result is 19.
      pCollection.Add(lBookPageNumber + lPageBias - 1, "BOOK_PAGE_NUMBER")

    ElseIf pTocLayoutManager.ActiveType = "SeriesLayout" Then
      '*** TREATED DIFFERENTLY THAN SECTION TEMPLATE LAYOUT PAGE
      pCollection.Add(sFocusLayoutName, "TEMPLATE_NAME")
    End If

    Dim sExpressionToVerify As String
    Dim sLabelExpression As String
    ' Both variables start as the same stored series text. One is passed to VerifyExpression and
    ' the other to MakeLabel.
    sExpressionToVerify = m_sSeriesText
    sLabelExpression = m_sSeriesText

    Dim sLabel As String
    Dim pTable As ITable
    Dim pRow As IRow
    Dim pFeatureClass As IFeatureClass
    pFeatureClass = m_pFeatureLayer.FeatureClass
    Dim pDisplayTable As IDisplayTable = m_pFeatureLayer
    ' When the index layer is joined, the row must come from the joined display table by the
    ' feature's OID, so that joined fields can resolve. Otherwise the feature itself serves as the
    ' row.
    If TypeOf pDisplayTable.DisplayTable Is IRelQueryTable Then
      '*** THE MAP SERIES INDEX LAYER IS JOINED TO ANOTHER TABLE
      '*** YOU MUST FIND THE RELATED RECORD FROM THE JOINED TABLE
      pTable = pDisplayTable.DisplayTable
      ' A missing feature leaves pRow unset. The label branch below never evaluates the expression
      ' in that case.
      If Not pFeature Is Nothing Then
        pRow = pTable.GetRow(pFeature.OID)
      End If
    Else
      pTable = pFeatureClass
      pRow = pFeature
    End If

    ' No page feature means the page was out of range. HideText chooses between empty text and the
    ' element name as a visible placeholder.
    If pFeature Is Nothing Then
      If m_bHideText = True Then
        sLabel = ""
      Else
        pElement = m_pTextElement
        pElementProperties = pElement
        sLabel = pElementProperties.Name
      End If
    Else
      ' The expression is checked against the page table. An expression that fails the check gives
      ' an empty label rather than an error.
      bHasExpression = m_pExpressionEvaluator.VerifyExpression(pTable, sExpressionToVerify)
      If bHasExpression Then
        sLabel = m_pExpressionEvaluator.MakeLabel(pTable, pRow, sLabelExpression, pCollection)
      Else
        sLabel = ""
      End If
    End If
    GetMapSeriesLabelText = sLabel
  End Function
  '**************************************************************************
  Private Function GetLayoutLabelText(ByRef PageNumber As Integer, ByVal dDate As Date) As String
    '*** CREATE UNIQUE COLLECTION OF FIELDS AND VALUES
    Dim pCollection As Collection
    Dim lPageNumber As Integer
    Dim bHasExpression As Boolean
    Dim dShortDate As String = Today.ToString("d")
    Dim dMediumDate As String = Today.ToString("D")
    Dim dLongDate As String = Today.ToString("D")
    Dim tShortTime As String = TimeOfDay.ToString("t")
    Dim tMediumTime As String = TimeOfDay.ToString("T")
    Dim tLongTime As String = TimeOfDay.ToString("T")

    Dim sTemplate As String
    Dim sTemplateProjectName As String
    Dim sTemplateProjectPath As String
    Dim sTemplateProjectDrive As String

    '***************************************************************************************************
    Dim pApplication As IApplication

    pApplication = CreateObject("esriFramework.AppRef")
    '*** GET TOC PROJECT LEVEL PROPERTIES!
    sTemplate = pApplication.Templates.Item(pApplication.Templates.Count - 1)
    sTemplateProjectName = ParsePath(sTemplate, "FILE_ONLY")
    sTemplateProjectPath = ParsePath(sTemplate, "PATH_ONLY")
    sTemplateProjectDrive = ParsePath(sTemplate, "DRIVE_ONLY")

    '***************************************************************************************************
    lPageNumber = PageNumber

    Dim sParentSectionKey As String
    Dim sParentBookKey As String
    Dim sSectionName As String
    Dim sBookName As String

    Dim lBookPageNumber As Integer
    Dim lTemplatePageNumber As Integer
    Dim lTemplatePageCount As Object
    Dim lSectionPageCount As Object
    Dim lBookPageCount As Object
    Dim lPageBias As Integer

    Dim v As Object
    Dim sPageTemplateKeys As String
    Dim sKeyAndPageNumber() As String

    Dim pBookLayoutManager As MLCBookLayoutManager
    Dim oColSectionPageTemplateKeys As Collection

    Dim sExpressionToVerify As String
    Dim sLabelExpression As String
    sExpressionToVerify = m_sSeriesText
    sLabelExpression = m_sSeriesText

    ' This check runs with no table, so the expression has no layer fields to resolve against. A
    ' failed check returns empty text before any page value is gathered.
    bHasExpression = m_pExpressionEvaluator.VerifyExpression(Nothing, sExpressionToVerify)
    If Not bHasExpression Then
      GetLayoutLabelText = ""
    Else
      pCollection = New Collection

      Dim pTocLayoutManager As New MLCTOCLayoutsManager
      Dim sFocusLayoutKey As String
      Dim sFocusLayoutName As String
      sFocusLayoutName = pTocLayoutManager.ActiveName
      '*** ADD IN LAYOUT AND TEMPLATE LEVEL PROPERTIES AS
      '*** FIXED EXPRESSION STRINGS
      If pTocLayoutManager.ActiveType = "SectionTemplate" Then
        '*** WITHIN SECTION PROPERTY CAN SHOW UP WITHIN DATA ... TREATED AS A "REGULAR" LAYOUT VIEW
        pBookLayoutManager = New MLCBookLayoutManager()
        sFocusLayoutKey = pTocLayoutManager.ActiveKey
        sParentSectionKey = pBookLayoutManager.ParentSectionKey(sFocusLayoutKey)
        sParentBookKey = pBookLayoutManager.ParentBookKey(sParentSectionKey)
        sSectionName = pBookLayoutManager.SectionName(sParentSectionKey)
        sBookName = pBookLayoutManager.BookName(sParentBookKey)

        lPageBias = 0
        oColSectionPageTemplateKeys = pBookLayoutManager.SectionPageTemplateKeys(sParentSectionKey)

        For v = 1 To oColSectionPageTemplateKeys.Count
          sPageTemplateKeys = oColSectionPageTemplateKeys.Item(v)
          '*** KEY AND PAGE NUMBER ARE SEPARATED BY "$"
          sKeyAndPageNumber = Split(sPageTemplateKeys, "$")
          sPageTemplateKeys = sKeyAndPageNumber(0)
          lTemplatePageNumber = sKeyAndPageNumber(1)
          If sPageTemplateKeys = sFocusLayoutKey And lTemplatePageNumber = lPageNumber Then
            lPageBias = v
            Exit For
          End If
        Next

        lTemplatePageCount = pBookLayoutManager.TemplatePageCount(sFocusLayoutKey)
        lSectionPageCount = pBookLayoutManager.SectionPageCount(sParentSectionKey)
        lBookPageCount = pBookLayoutManager.BookPageCount(sParentBookKey)
        pCollection.Add(sFocusLayoutName, "TEMPLATE_NAME")
        pCollection.Add(sSectionName, "SECTION_NAME")
        pCollection.Add(sBookName, "BOOK_NAME")
        pCollection.Add(lTemplatePageCount, "TEMPLATE_PAGE_COUNT")
        pCollection.Add(lSectionPageCount, "SECTION_PAGE_COUNT")
        pCollection.Add(lBookPageCount, "BOOK_PAGE_COUNT")

        lBookPageNumber = pBookLayoutManager.SectionStartingPageNumber(sParentSectionKey)
        ' In a section template, PAGE_NUMBER carries the book page number computed this way. In
        ' every other layout type it carries the raw page number.
        pCollection.Add(lBookPageNumber + lPageBias - 1, "PAGE_NUMBER")

        pCollection.Add(dDate, "DATE")
        pCollection.Add(dShortDate, "DATE_SHORT")
        pCollection.Add(dMediumDate, "DATE_MEDIUM")
        pCollection.Add(dLongDate, "DATE_LONG")

        pCollection.Add(tShortTime, "TIME_SHORT")
        pCollection.Add(tMediumTime, "TIME_MEDIUM")
        pCollection.Add(tLongTime, "TIME_LONG")

        '*** ADD IN TOC PROJECT LEVEL PROPERTIES AS
        '*** FIXED EXPRESSION STRINGS
        pCollection.Add(sTemplateProjectName, "PROJECT_NAME")
        pCollection.Add(sTemplate, "PROJECT_FULLNAME")
        pCollection.Add(sTemplateProjectPath, "PROJECT_PATH")
        pCollection.Add(sTemplateProjectDrive, "PROJECT_DRIVE")
      Else
        ' Outside a section template, PAGE_NUMBER is the page number exactly as passed in.
        pCollection.Add(lPageNumber, "PAGE_NUMBER")
        pCollection.Add(sFocusLayoutName, "TEMPLATE_NAME")
        pCollection.Add(dDate, "DATE")

        pCollection.Add(dShortDate, "DATE_SHORT")
        pCollection.Add(dMediumDate, "DATE_MEDIUM")
        pCollection.Add(dLongDate, "DATE_LONG")

        pCollection.Add(tShortTime, "TIME_SHORT")
        pCollection.Add(tMediumTime, "TIME_MEDIUM")
        pCollection.Add(tLongTime, "TIME_LONG")

        '*** ADD IN TOC PROJECT LEVEL PROPERTIES AS
        '*** FIXED EXPRESSION STRINGS
        pCollection.Add(sTemplateProjectName, "PROJECT_NAME")
        pCollection.Add(sTemplate, "PROJECT_FULLNAME")
        pCollection.Add(sTemplateProjectPath, "PROJECT_PATH")
        pCollection.Add(sTemplateProjectDrive, "PROJECT_DRIVE")
      End If
      '*** MAKE LAYOUT LABEL
      Dim sLabel As String
      sLabel = m_pExpressionEvaluator.MakeLabel(Nothing, Nothing, sLabelExpression, pCollection)
      GetLayoutLabelText = sLabel
    End If
  End Function
  Private Function GetSeriesIndexLabelText(ByRef PageNumber As Integer, ByVal dDate As Date) As String
    '*** CREATE UNIQUE COLLECTION OF FIELDS AND VALUES
    Dim pCollection As Collection
    Dim lPageNumber As Integer
    Dim bHasExpression As Boolean

    Dim dShortDate As String = Today.ToString("d")
    Dim dMediumDate As String = Today.ToString("D")
    Dim dLongDate As String = Today.ToString("D")
    Dim tShortTime As String = TimeOfDay.ToString("t")
    Dim tMediumTime As String = TimeOfDay.ToString("T")
    Dim tLongTime As String = TimeOfDay.ToString("T")

    Dim sTemplate As String
    Dim sTemplateProjectName As String
    Dim sTemplateProjectPath As String
    Dim sTemplateProjectDrive As String

    '***************************************************************************************************
    Dim pApplication As IApplication

    pApplication = CreateObject("esriFramework.AppRef")
    '*** GET TOC PROJECT LEVEL PROPERTIES!
    sTemplate = pApplication.Templates.Item(pApplication.Templates.Count - 1)
    sTemplateProjectName = ParsePath(sTemplate, "FILE_ONLY")
    sTemplateProjectPath = ParsePath(sTemplate, "PATH_ONLY")
    sTemplateProjectDrive = ParsePath(sTemplate, "DRIVE_ONLY")

    '***************************************************************************************************
    lPageNumber = PageNumber

    Dim sTemplateKey As String
    Dim sParentSectionKey As String
    Dim sParentBookKey As String
    Dim sSectionName As String
    Dim sBookName As String

    Dim lBookPageNumber As Integer
    Dim lTemplatePageNumber As Integer
    Dim lTemplatePageCount As Object
    Dim lSectionPageCount As Object
    Dim lBookPageCount As Object
    Dim lPageBias As Integer

    Dim v As Object
    Dim sPageTemplateKeys As String
    Dim sKeyAndPageNumber() As String

    Dim pBookLayoutManager As MLCBookLayoutManager
    Dim oColSectionPageTemplateKeys As Collection

    Dim sExpressionToVerify As String
    Dim sLabelExpression As String
    sExpressionToVerify = m_sSeriesText
    sLabelExpression = m_sSeriesText

    bHasExpression = m_pExpressionEvaluator.VerifyExpression(Nothing, sExpressionToVerify)
    If Not bHasExpression Then
      GetSeriesIndexLabelText = ""
    Else

      '*** CHECK FOR GREATER THAN INDEX ELEMENT'S PAGE COUNT *****************************************
      '*** IF TRUE THE TEXT IS EITHER HIDDEN OR SHOWS THE ELEMENT NAME
      If PageNumber > m_pSeriesIndexManager.PageCount Then
        If m_bHideText Then
          GetSeriesIndexLabelText = ""
        Else
          Dim pElement As IElement
          Dim pElementProperties As IElementProperties
          pElement = m_pTextElement
          pElementProperties = pElement
          GetSeriesIndexLabelText = pElementProperties.Name
        End If
      Else
        '*** GET ALL THE INFO THAT'S NEEDED FOR THIS INDEX LISTING FOR THIS PAGE NUMBER
        pCollection = New Collection
        Dim sFirstListing As String
        Dim sLastListing As String
        Dim sFirstWord As String
        Dim sLastWord As String
        Dim sFirstChar As String
        Dim sLastChar As String
        Dim sFirst3Char As String
        Dim sLast3Char As String

        '*** INDEX VALUES MAY CARRY A LEADING OR TRAILING BLANK ... TRIM THEM
        sFirstListing = Trim(m_pSeriesIndexManager.FirstListing(PageNumber))
        sLastListing = Trim(m_pSeriesIndexManager.LastListing(PageNumber))

        ' FIRST_WORD runs up to the first space. For "Main Street" it is "Main", FIRST_CHAR is "M"
        ' and FIRST_3CHAR is "Mai". A listing with no space, such as "Oak", is used whole.
        If InStr(1, sFirstListing, " ", vbTextCompare) > 0 Then
          sFirstWord = Left(sFirstListing, InStr(1, sFirstListing, " ", vbTextCompare) - 1)
        Else
          sFirstWord = sFirstListing
        End If

        If InStr(1, sLastListing, " ", vbTextCompare) > 0 Then
          sLastWord = Left(sLastListing, InStr(1, sLastListing, " ", vbTextCompare) - 1)
        Else
          sLastWord = sLastListing
        End If

        sFirstChar = Left(sFirstListing, 1)
        sLastChar = Left(sLastListing, 1)

        ' Left returns the whole string when it is shorter than 3 characters, so "Oa" stays "Oa".
        sFirst3Char = Left(sFirstListing, 3)
        sLast3Char = Left(sLastListing, 3)
        pCollection.Add(sFirstListing, "FIRST_LISTING")
        pCollection.Add(sLastListing, "LAST_LISTING")

        pCollection.Add(sFirstWord, "FIRST_WORD")
        pCollection.Add(sLastWord, "LAST_WORD")

        pCollection.Add(sFirstChar, "FIRST_CHAR")
        pCollection.Add(sLastChar, "LAST_CHAR")
        pCollection.Add(sFirst3Char, "FIRST_3CHAR")
        pCollection.Add(sLast3Char, "LAST_3CHAR")

        pCollection.Add(PageNumber, "PAGE_NUMBER")
        pCollection.Add(dDate, "DATE")
        pCollection.Add(dShortDate, "DATE_SHORT")
        pCollection.Add(dMediumDate, "DATE_MEDIUM")
        pCollection.Add(dLongDate, "DATE_LONG")

        pCollection.Add(tShortTime, "TIME_SHORT")
        pCollection.Add(tMediumTime, "TIME_MEDIUM")
        pCollection.Add(tLongTime, "TIME_LONG")

        '*** ADD IN TOC PROJECT LEVEL PROPERTIES AS
        '*** FIXED EXPRESSION STRINGS
        pCollection.Add(sTemplateProjectName, "PROJECT_NAME")
        pCollection.Add(sTemplate, "PROJECT_FULLNAME")
        pCollection.Add(sTemplateProjectPath, "PROJECT_PATH")
        pCollection.Add(sTemplateProjectDrive, "PROJECT_DRIVE")

        '*** ADD IN TEMPLATE SECTION BOOK LEVEL & PAGE NUMBER ADJUSTED SECTION LEVEL PROPERTIES
        Dim pTOCLayoutManager As New MLCTOCLayoutsManager
        pBookLayoutManager = New MLCBookLayoutManager()
        sTemplateKey = pTOCLayoutManager.ActiveKey
        sParentSectionKey = pBookLayoutManager.ParentSectionKey(sTemplateKey)
        sParentBookKey = pBookLayoutManager.ParentBookKey(sParentSectionKey)
        ' Unlike the other label builders, TEMPLATE_NAME here comes from the book manager's
        ' TemplateName for the active key, not from ActiveName. The section and book lookups run
        ' without checking ActiveType.
        Dim sTemplateName As String = pBookLayoutManager.TemplateName(sTemplateKey)

        sSectionName = pBookLayoutManager.SectionName(sParentSectionKey)
        sBookName = pBookLayoutManager.BookName(sParentBookKey)

        lPageBias = 0
        oColSectionPageTemplateKeys = pBookLayoutManager.SectionPageTemplateKeys(sParentSectionKey)

        For v = 1 To oColSectionPageTemplateKeys.Count
          sPageTemplateKeys = oColSectionPageTemplateKeys.Item(v)
          '*** KEY AND PAGE NUMBER ARE SEPARATED BY "$"
          sKeyAndPageNumber = Split(sPageTemplateKeys, "$")
          sPageTemplateKeys = sKeyAndPageNumber(0)
          lTemplatePageNumber = sKeyAndPageNumber(1)
          If sPageTemplateKeys = sTemplateKey And lTemplatePageNumber = lPageNumber Then
            lPageBias = v
            Exit For
          End If
        Next

        lTemplatePageCount = pBookLayoutManager.TemplatePageCount(sTemplateKey)
        lSectionPageCount = pBookLayoutManager.SectionPageCount(sParentSectionKey)
        lBookPageCount = pBookLayoutManager.BookPageCount(sParentBookKey)
        pCollection.Add(sTemplateName, "TEMPLATE_NAME")
        pCollection.Add(sSectionName, "SECTION_NAME")
        pCollection.Add(sBookName, "BOOK_NAME")

        pCollection.Add(lTemplatePageCount, "TEMPLATE_PAGE_COUNT")
        pCollection.Add(lSectionPageCount, "SECTION_PAGE_COUNT")
        pCollection.Add(lBookPageCount, "BOOK_PAGE_COUNT")
        lBookPageNumber = pBookLayoutManager.SectionStartingPageNumber(sParentSectionKey)
        pCollection.Add(lBookPageNumber + lPageBias - 1, "BOOK_PAGE_NUMBER")

        '*** MAKE INDEX LABEL
        Dim sLabel As String
        sLabel = m_pExpressionEvaluator.MakeLabel(Nothing, Nothing, sLabelExpression, pCollection)
        GetSeriesIndexLabelText = sLabel
      End If
    End If
  End Function
  Private Function GetThematicSeriesLabelText(ByRef PageNumber As Integer, ByVal dDate As Date) As String
    '*** CREATE UNIQUE COLLECTION OF FIELDS AND VALUES
    Dim pCollection As Collection
    Dim lPageNumber As Integer
    Dim bHasExpression As Boolean
    Dim dShortDate As String = Today.ToString("d")
    Dim dMediumDate As String = Today.ToString("D")
    Dim dLongDate As String = Today.ToString("D")
    Dim tShortTime As String = TimeOfDay.ToString("t")
    Dim tMediumTime As String = TimeOfDay.ToString("T")
    Dim tLongTime As String = TimeOfDay.ToString("T")

    Dim sTemplate As String
    Dim sTemplateProjectName As String
    Dim sTemplateProjectPath As String
    Dim sTemplateProjectDrive As String

    '***************************************************************************************************
    Dim pApplication As IApplication

    pApplication = CreateObject("esriFramework.AppRef")
    '*** GET TOC PROJECT LEVEL PROPERTIES!
    sTemplate = pApplication.Templates.Item(pApplication.Templates.Count - 1)
    sTemplateProjectName = ParsePath(sTemplate, "FILE_ONLY")
    sTemplateProjectPath = ParsePath(sTemplate, "PATH_ONLY")
    sTemplateProjectDrive = ParsePath(sTemplate, "DRIVE_ONLY")

    '***************************************************************************************************
    lPageNumber = PageNumber

    Dim sParentSectionKey As String
    Dim sParentBookKey As String
    Dim sSectionName As String
    Dim sBookName As String

    Dim lBookPageNumber As Integer
    Dim lTemplatePageNumber As Integer
    Dim lTemplatePageCount As Object
    Dim lSectionPageCount As Object
    Dim lBookPageCount As Object
    Dim lPageBias As Integer

    Dim v As Object
    Dim sPageTemplateKeys As String
    Dim sKeyAndPageNumber() As String

    Dim pBookLayoutManager As MLCBookLayoutManager
    Dim oColSectionPageTemplateKeys As Collection

    Dim sExpressionToVerify As String
    Dim sLabelExpression As String
    sExpressionToVerify = m_sSeriesText
    sLabelExpression = m_sSeriesText

    bHasExpression = m_pExpressionEvaluator.VerifyExpression(Nothing, sExpressionToVerify)
    If Not bHasExpression Then
      GetThematicSeriesLabelText = ""
    Else

      pCollection = New Collection

      Dim pElement As IElement
      Dim pElementProperties As IElementProperties
      pElement = m_pSeriesMapFrame
      pElementProperties = pElement
      pCollection.Add(pElementProperties.Name, "FRAME_NAME")

      ' ThemeID maps the page number to a theme ID. Name and custom texts are all looked up by
      ' that ID.
      pCollection.Add(m_pThematicSeriesManager.ThemeName(m_pThematicSeriesManager.ThemeID(PageNumber)), "THEME_NAME")
      pCollection.Add(m_pThematicSeriesManager.CustomTextByID("CustomText1", m_pThematicSeriesManager.ThemeID(PageNumber)), "CUSTOM_TEXT_1")
      pCollection.Add(m_pThematicSeriesManager.CustomTextByID("CustomText2", m_pThematicSeriesManager.ThemeID(PageNumber)), "CUSTOM_TEXT_2")
      pCollection.Add(m_pThematicSeriesManager.CustomTextByID("CustomText3", m_pThematicSeriesManager.ThemeID(PageNumber)), "CUSTOM_TEXT_3")
      pCollection.Add(m_pThematicSeriesManager.CustomTextByID("CustomText4", m_pThematicSeriesManager.ThemeID(PageNumber)), "CUSTOM_TEXT_4")

      Dim pTocLayoutManager As New MLCTOCLayoutsManager
      Dim sFocusLayoutKey As String
      Dim sFocusLayoutName As String
      sFocusLayoutName = pTocLayoutManager.ActiveName
      '*** ADD IN LAYOUT AND TEMPLATE LEVEL PROPERTIES AS
      '*** FIXED EXPRESSION STRINGS
      If pTocLayoutManager.ActiveType = "SectionTemplate" Then
        '*** WITHIN SECTION PROPERTY CAN SHOW UP WITHIN DATA ... TREATED AS A "REGULAR" LAYOUT VIEW
        pBookLayoutManager = New MLCBookLayoutManager()
        sFocusLayoutKey = pTocLayoutManager.ActiveKey
        sParentSectionKey = pBookLayoutManager.ParentSectionKey(sFocusLayoutKey)
        sParentBookKey = pBookLayoutManager.ParentBookKey(sParentSectionKey)
        sSectionName = pBookLayoutManager.SectionName(sParentSectionKey)
        sBookName = pBookLayoutManager.BookName(sParentBookKey)

        lPageBias = 0
        oColSectionPageTemplateKeys = pBookLayoutManager.SectionPageTemplateKeys(sParentSectionKey)

        For v = 1 To oColSectionPageTemplateKeys.Count
          sPageTemplateKeys = oColSectionPageTemplateKeys.Item(v)
          '*** KEY AND PAGE NUMBER ARE SEPARATED BY "$"
          sKeyAndPageNumber = Split(sPageTemplateKeys, "$")
          sPageTemplateKeys = sKeyAndPageNumber(0)
          lTemplatePageNumber = sKeyAndPageNumber(1)
          If sPageTemplateKeys = sFocusLayoutKey And lTemplatePageNumber = lPageNumber Then
            lPageBias = v
            Exit For
          End If
        Next

        lTemplatePageCount = pBookLayoutManager.TemplatePageCount(sFocusLayoutKey)
        lSectionPageCount = pBookLayoutManager.SectionPageCount(sParentSectionKey)
        lBookPageCount = pBookLayoutManager.BookPageCount(sParentBookKey)
        pCollection.Add(sFocusLayoutName, "TEMPLATE_NAME")
        pCollection.Add(sSectionName, "SECTION_NAME")
        pCollection.Add(sBookName, "BOOK_NAME")
        pCollection.Add(lTemplatePageCount, "TEMPLATE_PAGE_COUNT")
        pCollection.Add(lSectionPageCount, "SECTION_PAGE_COUNT")
        pCollection.Add(lBookPageCount, "BOOK_PAGE_COUNT")

        lBookPageNumber = pBookLayoutManager.SectionStartingPageNumber(sParentSectionKey)
        pCollection.Add(lBookPageNumber + lPageBias - 1, "PAGE_NUMBER")
        pCollection.Add(dDate, "DATE")
        pCollection.Add(dShortDate, "DATE_SHORT")
        pCollection.Add(dMediumDate, "DATE_MEDIUM")
        pCollection.Add(dLongDate, "DATE_LONG")

        pCollection.Add(tShortTime, "TIME_SHORT")
        pCollection.Add(tMediumTime, "TIME_MEDIUM")
        pCollection.Add(tLongTime, "TIME_LONG")

        pCollection.Add(sTemplateProjectName, "PROJECT_NAME")
        pCollection.Add(sTemplate, "PROJECT_FULLNAME")
        pCollection.Add(sTemplateProjectPath, "PROJECT_PATH")
        pCollection.Add(sTemplateProjectDrive, "PROJECT_DRIVE")
      Else

        ' The thematic label follows the same rule as the layout label: a raw page number unless
        ' the active layout is a section template.
        pCollection.Add(lPageNumber, "PAGE_NUMBER")

        pCollection.Add(sFocusLayoutName, "TEMPLATE_NAME")
        pCollection.Add(dDate, "DATE")
        pCollection.Add(dShortDate, "DATE_SHORT")
        pCollection.Add(dMediumDate, "DATE_MEDIUM")
        pCollection.Add(dLongDate, "DATE_LONG")

        pCollection.Add(tShortTime, "TIME_SHORT")
        pCollection.Add(tMediumTime, "TIME_MEDIUM")
        pCollection.Add(tLongTime, "TIME_LONG")

        pCollection.Add(sTemplateProjectName, "PROJECT_NAME")
        pCollection.Add(sTemplate, "PROJECT_FULLNAME")
        pCollection.Add(sTemplateProjectPath, "PROJECT_PATH")
        pCollection.Add(sTemplateProjectDrive, "PROJECT_DRIVE")
      End If
      '*** MAKE THEMATIC SERIES LABEL
      Dim sLabel As String
      sLabel = m_pExpressionEvaluator.MakeLabel(Nothing, Nothing, sLabelExpression, pCollection)
      GetThematicSeriesLabelText = sLabel
    End If

  End Function

  ''' <summary>
  ''' This breaks text into lines no longer than iWrapWidth. It breaks at spaces, moves a partial
  ''' word to the next line, or hyphenates when no space is available.
  ''' </summary>
  Private Function WrapText(ByRef sExpression As String, ByRef iWrapWidth As Short) As String

    Dim bFirstCharacter As Boolean
    Dim bInNonWhiteSpaceWord As Boolean
    Dim bBeginNewLine As Boolean

    '*** WITHIN LINE BUFFER ... CHARACTERS IN MASTER EXPRESSION STRING
    Dim sChar As String
    Dim iLineBufferLength As Short
    Dim sLine As String
    Dim sLineBuffer As String

    Dim iCharPosition As Object

    Dim iExpressionLength As Object

    '*** POSITION IN THE OUTPUT (sLine) WHERE THE CURRENT LINE STARTS, AFTER ITS LAST LINE BREAK
    Dim iMasterCurrentPointer As Object

    '*** WITHIN WORD BUFFER ... WORD BUFFER GROWS UNTIL IT EXCEEDS WRAP LENGTH BOUNDARY
    Dim iWordBufferLength As Object

    '*** SET VARIABLES
    WrapText = sExpression

    '*** WRAP TEXT
    If iWrapWidth <= 0 Then
      '*** DON'T ADJUST WRAP TEXT ***
    Else

      '*** CHECK LENGTH OF MASTER EXPRESSION STRING VERSUS WRAP SIZE ...
      '*** IF GREATER THAN SIZE THEN CONTINUE ...
      '*** ELSE RETURN ACTUAL EXPRESSION STRING
      sExpression = Replace(sExpression, "$$NEWLINE", vbCrLf)
      ' sExpression is ByRef, so the caller's string also gets its $$NEWLINE tokens replaced.
      WrapText = sExpression

      iLineBufferLength = Len(WrapText)
      ' Text that already fits is returned as is, apart from the newline substitution.
      If iLineBufferLength <= iWrapWidth Then
        sLine = sExpression

      Else
        '*** LOOP THRU CHARACTERS IN TOTAL EXPRESSION STRING
        '*** NEW LINE CHUNKS ARE DETERMINED BY ITERATIVE PARSING OF
        '*** EXPRESSION STRING DETERMINED BY INPUT WRAP LINE LENGTH
        iExpressionLength = Len(sExpression)

        '*** INIT LINE BUFFER PARAMETERS
        sLine = ""
        bFirstCharacter = True
        bBeginNewLine = True
        bInNonWhiteSpaceWord = False

        '*** INIT LOOP COUNTER VARIABLES
        iMasterCurrentPointer = 0
        iCharPosition = 1

        ' Mid is 1-based, so the counter starts at 1 and runs through the last character.
        Do While iCharPosition <= iExpressionLength
          sChar = Mid(sExpression, iCharPosition, 1)

          '*** SEE IF WE FOUND A NEW LINE ($$NEWLINE IS CR + LF): THE LF BREAKS THE LINE
          If sChar = vbCr Or sChar = vbLf Then
            If sChar = vbLf Then sLine = sLine & vbCrLf
            iMasterCurrentPointer = Len(sLine)
            bBeginNewLine = True
            bInNonWhiteSpaceWord = False
            sChar = " "
          End If

          '*** SKIP SPACES AT THE BEGINNING OF A LINE
          If bBeginNewLine And StrComp(sChar, " ", vbTextCompare) = 0 Then
          Else
            '*** SET VARIABLE BASED UPON NEW CHARACTER ...
            If StrComp(sChar, " ", vbTextCompare) = 0 Then
              ' After a space, the letters that follow are counted as a word. Until the first
              ' space is seen, an overflow can only hyphenate.
              iWordBufferLength = 0
              bInNonWhiteSpaceWord = True
            Else
              If bInNonWhiteSpaceWord Then
                iWordBufferLength = iWordBufferLength + 1
              End If
            End If

            '*** WE CHECK TO SEE IF ADDING THIS CHARACTER MAKES
            '*** NEW LINE > LIMIT.  IF NOT THEN ADD CHARACTER TO LINE
            sLineBuffer = sLine & sChar
            iLineBufferLength = Len(sLineBuffer)

            '*** CHECK COMBINED LENGTH OF THE LINE VERSUS FIXED WIDTH
            If iLineBufferLength - iMasterCurrentPointer > iWrapWidth Then
              If bFirstCharacter Then
                Exit Function
              ElseIf StrComp(sChar, " ", vbTextCompare) = 0 Then
                '*** CASE 2 ... NEW CHARACTER IS A SPACE
                '*** ADD A NEW LINE ... RESUME STARTING AT PRESENT CHARACTER
                '*** RESET WORD BUFFER LENGTH ...
                sLine = sLine & vbCrLf
                bBeginNewLine = True
                bInNonWhiteSpaceWord = False
                iWordBufferLength = 0
                '*** UPDATE THE MASTER POINTER TO START AFTER THE NEWLINE (THE SPACE IS DROPPED)
                iMasterCurrentPointer = Len(sLine)
              ElseIf bInNonWhiteSpaceWord Then
                '*** CASE 3 ... NEW CHARACTER IS PART OF A WORD
                '*** MOVE THE WORD TO A NEW LINE
                sLine = Left(sLine, Len(sLine) - iWordBufferLength) & vbCrLf & Right(sLine, iWordBufferLength - 1) & sChar
                bBeginNewLine = False
                bInNonWhiteSpaceWord = False

                '*** UPDATE MASTER POINTER TO BEGIN WRAP AT THE START OF THE WORD
                iMasterCurrentPointer = Len(sLine) - iWordBufferLength
                iWordBufferLength = 0
              Else
                '*** CASE 4 ... NO WORD BREAK AVAILABLE ... BREAK WITH A DASH
                sLine = Left(sLine, Len(sLine) - 1) & "-" & vbCrLf & Right(sLine, 1) & sChar
                bBeginNewLine = False
                bInNonWhiteSpaceWord = False
                iWordBufferLength = 0

                '*** UPDATE MASTER POINTER TO BEGIN WRAP AT THE PREVIOUS CHARACTER
                iMasterCurrentPointer = Len(sLine) - 2
              End If
            Else
              '*** SIMPLY ADD THE CURRENT CHARACTER
              sLine = sLine & sChar

              bBeginNewLine = False
            End If
          End If

          iCharPosition = iCharPosition + 1
          bFirstCharacter = False
          If iCharPosition <= 0 Then Exit Function
        Loop
      End If


      '*** PASS THE WRAP TEXT OUT OF THE FUNCTION
      WrapText = sLine

    End If
  End Function
End Class
