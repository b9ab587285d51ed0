' Provides an ArcMap property page that lets a user edit the series text settings stored in a
' property set on a selected text element, and then redraws that element's text. The host calls
' Applies to decide whether to show the page, SetObjects to capture the element and a working copy
' of its property set, and Activate to load that copy into the controls. PopulateForm scans the
' layout for eligible source frames and index elements to fill the dropdowns. Control events route
' through UpdateProperties, which writes the control values into the working copy and marks the
' page dirty. Apply hands a further copy and the element to SetSeriesTextProperties, then redraws
' the text at a page number chosen by source type; m_bInitializing keeps events raised during
' loading from writing back.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.CATIDs

<ComClass("84728876-FF22-45E8-BD02-1FD0D8F17EA9", "9ECAC8A8-0E0A-45EC-AB84-F45510E71637", "CDAC1916-694A-4EB6-A8AF-8677284C6987"), _
 ProgId("ZalteVia.SeriesTextPropertyPage")> _
Partial Public Class SeriesTextPropertyPage
    Inherits System.Windows.Forms.UserControl
    Implements IComPropertyPage

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM, for example by regasm, and passes the class
    ''' type on so the page is listed in the element property page category.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call

        'Cannot register as an Extension so no IExtensionConfig required

    End Sub

    ''' <summary>
    ''' Mirror of RegisterFunction for unregistration; it removes the class from the element
    ''' property page category.
    ''' </summary>
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

        'Cannot unregister as an Extension so no IExtensionConfig required

    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary>
    ''' Builds the class's CLSID registry key and registers it under the element property pages
    ''' category, which is how ArcMap finds this page for graphic elements.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are literal braces around the GUID, so the key reads
        ' HKEY_CLASSES_ROOT\CLSID\{84728876-FF22-45E8-BD02-1FD0D8F17EA9}, the class id given first
        ' in the ComClass attribute.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        'Register for Element Property Pages
        ElementPropertyPages.Register(sKey)
    End Sub
    ''' <summary>
    ''' Uses the same key format as registration so the exact category entry that was added is
    ''' removed.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        'Unregister for Element Property Pages
        ElementPropertyPages.Unregister(sKey)
    End Sub

#End Region
#End Region

#Region "class property variables"
    Private m_sMode As String
    ''' <summary>
    ''' Starts True so that control events raised by InitializeComponent in the constructor are
    ''' ignored; SetupForActivation sets it True again while loading and False at the end, and every
    ''' handler returns early while it is True.
    ''' </summary>
    Private m_bInitializing As Boolean = True  'True while setting up controls

    'Selected Text Element
    Private m_TextElement As ITextElement

    'ESRI Ptoperties class of series text properties
    '   Built and used by SeriesText Extension
    Private m_SeriesTextProperties As IPropertySet

    'Collections for populating frame choices
    Private m_pMapSeriesFrames As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' One-based collection of thematic series frames found in the layout that pass CanDrawThemes;
    ''' it is rebuilt on each PopulateForm call and is the source of the thematic dropdown.
    ''' </summary>
    Private m_pThematicSeriesFrames As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Set only in the map series branch of cmdExpression_Click from the manager's IndexLayer; its
    ''' display table feeds the expression builder.
    ''' </summary>
    Private m_pIndexLayer As IFeatureLayer
    ''' <summary>
    ''' Created fresh in PopulateForm and used there to test group elements with
    ''' IsSeriesIndexElement and CanDrawIndex.
    ''' </summary>
    Private m_pSeriesIndexManager As MLCSeriesIndex.MLCSeriesIndexManager
    ''' <summary>
    ''' One-based collection of group elements that qualified as drawable series index elements;
    ''' PopulateForm searches it by name to resolve the stored index element.
    ''' </summary>
    Private m_pSeriesIndexElements As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Assigned in PopulateForm only when a listed index element's name matches the stored name; it
    ''' stays Nothing otherwise, which triggers the fallback to the layout source.
    ''' </summary>
    Private m_pSeriesIndexElement As IGroupElement
    ''' <summary>
    ''' Holds the frame FindDataFrame returned for either a map series or a thematic source name;
    ''' Nothing after the lookup triggers the fallback to the layout source.
    ''' </summary>
    Private m_pSeriesMapFrame As IMapFrame

    ''' <summary>
    ''' Created in PopulateForm for the frame scan and reused, after Reset, in cmdExpression_Click
    ''' to bind the selected map series frame and read its index layer.
    ''' </summary>
    Private m_pMapSeriesManager As MLCMapSeries.MLCMapSeriesManager
    ''' <summary>
    ''' Created in PopulateForm and used only to test frames with IsThematicSeriesFrame and
    ''' CanDrawThemes.
    ''' </summary>
    Private m_pThematicSeriesManager As MLCThemes.MLCThematicSeriesManager

    'Expression Builder
    Private m_pExpressionBuilder As MLCExpressions.MLCExpressionEvaluator

    'Specified Text Source type
    Private m_sTextSourceType As String
    '   Selected Series Frames
    Private m_sMapSeriesFrameName As String
    ''' <summary>
    ''' Name of the chosen index element, or the "&lt;None&gt;" sentinel when none applies;
    ''' PopulateForm forces "&lt;None&gt;" unless the source type is SeriesIndexElement.
    ''' </summary>
    Private m_sSeriesIndexElementName As String
    ''' <summary>
    ''' Name of the chosen thematic frame or "&lt;None&gt;"; version 1 property sets have no such
    ''' key, so SetupForActivation supplies "&lt;None&gt;".
    ''' </summary>
    Private m_sThematicSeriesFrameName As String
    '   text contents
    Private m_sSeriesText As String
    ''' <summary>
    ''' Mirrors the HideText property and drives chkHideText; it is read once per activation and
    ''' written back only through the checkbox state in UpdateProperties.
    ''' </summary>
    Private m_bHideText As Boolean
    '   Text wrapping
    Private m_bWrapText As Boolean
    ''' <summary>
    ''' Short to match the stored WrapLength; UpdateProperties caps the stored value at
    ''' Short.MaxValue so it can be read back into this field.
    ''' </summary>
    Private m_iWrapLength As Short
    ''' <summary>
    ''' Set False by PopulateForm when a stored source no longer exists, and recomputed by
    ''' UpdateProperties as False whenever a frame-based source has no name chosen; the result is
    ''' stored as CanDrawText.
    ''' </summary>
    Private m_bCanDrawText As Boolean

    'Used for Property page functionality
    Private m_dirtyFlag As Boolean = False
    ''' <summary>
    ''' Supplied by the host through PageSite; PageChanged is called on it whenever the dirty state
    ''' changes so the host can update its Apply button.
    ''' </summary>
    Private m_pageSite As IComPropertyPageSite
    ''' <summary>
    ''' Fixed at construction and returned by Title; the Title setter ignores assignments, so this
    ''' stays "Series Text".
    ''' </summary>
    Private m_pageTitle As String
#End Region

    ''' <summary>
    ''' Builds the controls, enables visual styles for the process's Windows Forms, and sets the tab
    ''' title; no element data is loaded until SetObjects and Activate run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        System.Windows.Forms.Application.EnableVisualStyles()
        m_pageTitle = "Series Text"
    End Sub

    ''' <summary>
    ''' Notifies the site only when the flag really changes, so repeated calls with the same value
    ''' cost nothing; UpdateProperties sets the flag directly instead and notifies on every edit.
    ''' </summary>
    Private Sub SetPageDirty(ByVal dirty As Boolean)
        If m_dirtyFlag <> dirty Then
            m_dirtyFlag = dirty
            If Not (m_pageSite Is Nothing) Then
                m_pageSite.PageChanged()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the working property set into the controls, then clears the dirty flag so that merely
    ''' opening the page does not count as a change, and returns the control's window handle for the
    ''' host to embed.
    ''' </summary>
    Public Function Activate() As Integer Implements IComPropertyPage.Activate
        SetupForActivation()
        SetPageDirty(False)
        ' Reading Handle creates the window if it does not exist yet; the host receives it as a
        ' 32-bit integer.
        Activate = Me.Handle.ToInt32
    End Function

    ''' <summary>
    ''' Answers whether the page should appear for the selection: True as soon as one ITextElement
    ''' carries series text properties, False for a Nothing or empty set or when no text element
    ''' qualifies.
    ''' </summary>
    Public Function Applies(ByVal objects As ESRI.ArcGIS.esriSystem.ISet) As Boolean Implements IComPropertyPage.Applies
        'Only enable if valid text elements are selected
        Dim pObject As Object
        Dim pTextElement As ITextElement
        Dim bHasProperties As Boolean

        ' A Nothing or empty selection can't hold a series text element, so the page is not
        ' offered.
        If objects Is Nothing Then Return False
        If objects.Count = 0 Then Return False

        Applies = False

        ' Reset rewinds the set's enumerator so the scan starts at the first object even if the
        ' host enumerated it before.
        objects.Reset()
        pObject = objects.Next
        While Not (pObject Is Nothing)
            ' Objects that are not text elements are skipped, so a mixed selection still enables
            ' the page if any one text element qualifies.
            If TypeOf pObject Is ITextElement Then
                pTextElement = pObject
                bHasProperties = HasSeriesTextProperties(pTextElement)
                If bHasProperties Then
                    Applies = True
                    Exit While
                End If
            End If
            ' Advances the enumerator; Next returns Nothing after the last object, which ends the
            ' loop.
            pObject = objects.Next
        End While

    End Function


    ''' <summary>
    ''' Does nothing unless an edit has marked the page dirty; otherwise it pushes a copy of the
    ''' working property set onto the element, then redraws the element's text at a page number that
    ''' depends on the source type, and clears the dirty flag.
    ''' </summary>
    Public Sub Apply() Implements IComPropertyPage.Apply
        'Apply the property settings to the selected objects
        Dim pObjectCopy As ESRI.ArcGIS.esriSystem.IObjectCopy
        ' Receives a deep copy via IObjectCopy, so the property set handed over is separate from
        ' the working copy the controls keep editing.
        Dim pNewProperties As IPropertySet
        Dim pDataFrame As IMapFrame
        Dim lStartingPage As Integer
        Dim lPageNumber As Integer
        Dim vTotalPageCount As Object
        Dim pIndexElement As IGroupElement
        Dim pSeriesTextManager As ZalteViaManager
        Dim pMapSeriesManager As MLCMapSeries.MLCMapSeriesManager
        Dim pSeriesIndexManager As MLCSeriesIndex.MLCSeriesIndexManager

        If m_dirtyFlag Then

            'Dimension Copy Object
            pObjectCopy = New ObjectCopy

            'Setup property set for transfer
            pNewProperties = pObjectCopy.Copy(m_SeriesTextProperties)

            'Set the properties on the Property Set based on the Page contents
            SetSeriesTextProperties(m_TextElement, pNewProperties)

            'Setup the Text element
            pSeriesTextManager = New ZalteViaManager
            ' The manager is bound to the element after SetSeriesTextProperties, so CanDrawText
            ' and TextSourceType below reflect the values just applied.
            pSeriesTextManager.SetTextElement(m_TextElement)

            'Set text on page
            If pSeriesTextManager.CanDrawText(m_TextElement) Then
                ' A thematic source type matches none of these branches, so for it no page text is
                ' set here; the "Layout" branch uses page 1 because such labels do not depend on
                ' the page number, as the note below says.
                If pSeriesTextManager.TextSourceType = "Layout" Then
                    'For labels applying to the overall book or series, set the page number
                    'to any value - labels with this as the source don't incremented from
                    'the layout page number
                    pSeriesTextManager.SetTextToPageNumber(1)

                ElseIf pSeriesTextManager.TextSourceType = "MapSeriesFrame" Then
                    'Set series text name from the parent series map frame
                    pDataFrame = pSeriesTextManager.ParentMapSeriesFrame
                    ' A new manager is bound to the parent frame so its DefaultPage, StartingPage
                    ' and PageCount describe that frame's series.
                    pMapSeriesManager = New MLCMapSeries.MLCMapSeriesManager
                    pMapSeriesManager.SetMapFrame(pDataFrame)

                    ' DefaultPage is a position within the series, so it is clamped to PageCount
                    ' before the starting offset is added.
                    lPageNumber = pMapSeriesManager.DefaultPage
                    lStartingPage = pMapSeriesManager.StartingPage

                    ' Held as Object, so the comparison below is made late bound against the
                    ' integer page number.
                    vTotalPageCount = pMapSeriesManager.PageCount
                    If lPageNumber > vTotalPageCount Then
                        lPageNumber = vTotalPageCount
                    End If
                    ' Converts the series position to a displayed page number: DefaultPage 12,
                    ' PageCount 10 and StartingPage 5 clamp to 10 and give 10 + 5 - 1 = 14; with
                    ' StartingPage 1 the position is used as is.
                    pSeriesTextManager.SetTextToPageNumber(lPageNumber + lStartingPage - 1)

                ElseIf pSeriesTextManager.TextSourceType = "SeriesIndexElement" Then
                    'Set series text from the parent series index element
                    pIndexElement = pSeriesTextManager.ParentSeriesIndexElement
                    ' Same pattern for an index element source, but no starting page offset is
                    ' applied here.
                    pSeriesIndexManager = New MLCSeriesIndex.MLCSeriesIndexManager
                    pSeriesIndexManager.SetIndexElement(pIndexElement)

                    ' DefaultPage 7 with PageCount 4 is clamped to 4 and passed straight to
                    ' SetTextToPageNumber.
                    lPageNumber = pSeriesIndexManager.DefaultPage
                    vTotalPageCount = pSeriesIndexManager.PageCount
                    If lPageNumber > vTotalPageCount Then
                        lPageNumber = vTotalPageCount
                    End If

                    pSeriesTextManager.SetTextToPageNumber(lPageNumber)

                    ' Releases the local manager once the text has been set.
                    pSeriesIndexManager = Nothing

                End If
            End If


            'Clear the flag
            Call SetPageDirty(False)

        End If

    End Sub

    ''' <summary>
    ''' Only clears the dirty flag; the working property set keeps the user's edits, and it is
    ''' replaced when SetObjects runs again for a new selection.
    ''' </summary>
    Public Sub Cancel() Implements IComPropertyPage.Cancel
        'Given the opportunity to refuse to be dirty
        If m_dirtyFlag Then
            Call SetPageDirty(False)
        End If
    End Sub

    ''' <summary>
    ''' Drops every reference the page holds to the element, its property set, frames and managers,
    ''' then disposes the control itself, so the window whose handle Activate returned is destroyed.
    ''' </summary>
    Public Sub Deactivate() Implements IComPropertyPage.Deactivate

        m_TextElement = Nothing
        m_SeriesTextProperties = Nothing
        m_pMapSeriesFrames = Nothing
        m_pThematicSeriesFrames = Nothing
        m_pSeriesMapFrame = Nothing
        m_pMapSeriesManager = Nothing
        m_pThematicSeriesManager = Nothing
        m_pIndexLayer = Nothing
        m_pSeriesIndexManager = Nothing
        m_pSeriesIndexElements = Nothing
        m_pSeriesIndexElement = Nothing
        m_pExpressionBuilder = Nothing
        ' Dispose(True) is the UserControl's own disposal, which also disposes the child controls
        ' built by InitializeComponent.
        Me.Dispose(True)

    End Sub

    ''' <summary>
    ''' Named Height1 because UserControl already has a Height member; it reports the control's
    ''' current height to the host for layout.
    ''' </summary>
    Public ReadOnly Property Height1() As Integer Implements IComPropertyPage.Height
        Get
            Height1 = Me.Height
        End Get
    End Property

    ''' <summary>
    ''' Zero for every control id, so no context help is tied to this page.
    ''' </summary>
    Public ReadOnly Property HelpContextID(ByVal controlID As Integer) As Integer Implements IComPropertyPage.HelpContextID
        Get
            HelpContextID = 0
        End Get
    End Property

    ''' <summary>
    ''' An empty path means the page offers no help file.
    ''' </summary>
    Public ReadOnly Property HelpFile() As String Implements IComPropertyPage.HelpFile
        Get
            HelpFile = ""
        End Get
    End Property

    ''' <summary>
    ''' The host's hide request is not acted on; Show1 is likewise empty.
    ''' </summary>
    Public Sub Hide1() Implements IComPropertyPage.Hide

    End Sub

    ''' <summary>
    ''' Lets the host ask whether Apply has anything to do; it reflects edits made through
    ''' UpdateProperties since the last Activate, Apply or Cancel.
    ''' </summary>
    Public ReadOnly Property IsPageDirty() As Boolean Implements IComPropertyPage.IsPageDirty
        Get
            IsPageDirty = m_dirtyFlag
        End Get
    End Property

    ''' <summary>
    ''' The host passes its site here before activation; without it, dirty changes are still tracked
    ''' but never reported.
    ''' </summary>
    Public WriteOnly Property PageSite() As IComPropertyPageSite Implements IComPropertyPage.PageSite
        Set(ByVal Value As IComPropertyPageSite)
            m_pageSite = Value
        End Set
    End Property

    ''' <summary>
    ''' Always reports 0, and the setter discards assigned values.
    ''' </summary>
    Public Property Priority() As Integer Implements IComPropertyPage.Priority
        Get
            'Use this to set precedence
            Priority = 0
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    ''' <summary>
    ''' Captures the text element and a working copy of its series text properties for the page to
    ''' edit; a Nothing or empty set returns early and leaves earlier values in place.
    ''' </summary>
    Public Sub SetObjects(ByVal objects As ESRI.ArcGIS.esriSystem.ISet) Implements IComPropertyPage.SetObjects
        'Gets the current text element and its properties

        Dim pObject As Object
        Dim pTextElement As ITextElement
        Dim pSeriesTextProperties As IPropertySet
        Dim bHasProperties As Boolean

        If objects Is Nothing Then Return
        If objects.Count = 0 Then Return

        objects.Reset()
        pObject = objects.Next
        ' Unlike Applies, the scan does not stop at a match, so when several qualifying text
        ' elements are selected the last one enumerated is the one edited.
        While Not (pObject Is Nothing)
            If TypeOf pObject Is ITextElement Then
                'Get the selected text element
                pTextElement = pObject
                bHasProperties = HasSeriesTextProperties(pTextElement)
                If bHasProperties Then
                    ' SetupForActivation reads m_SeriesTextProperties, so at least one qualifying
                    ' element must have been seen here before Activate runs.
                    m_TextElement = pTextElement

                    'Get the SeriesTextProperties
                    pSeriesTextProperties = GetSeriesTextProperties(pTextElement)

                    'Copy Text Element Properties
                    Dim pObjectCopy As IObjectCopy
                    pObjectCopy = New ObjectCopy

                    'Copy of property set
                    m_SeriesTextProperties = pObjectCopy.Copy(pSeriesTextProperties)

                End If
            End If
            ' Advances to the next selected object; Nothing ends the loop.
            pObject = objects.Next
        End While

    End Sub

    ''' <summary>
    ''' The host's show request needs no action because Activate already loaded the controls.
    ''' </summary>
    Public Sub Show1() Implements IComPropertyPage.Show

    End Sub

    ''' <summary>
    ''' Reports the fixed page title; values assigned by the host are ignored.
    ''' </summary>
    Public Property Title() As String Implements IComPropertyPage.Title
        Get
            Title = m_pageTitle
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    ''' <summary>
    ''' Named Width1 to avoid UserControl's Width member; reports the control's current width to the
    ''' host.
    ''' </summary>
    Public ReadOnly Property Width1() As Integer Implements IComPropertyPage.Width
        Get
            Width1 = Me.Width
        End Get
    End Property


#Region "Custom methods"
    ''' <summary>
    ''' Reads the working property set into fields, fills the controls through PopulateForm, and
    ''' applies the license check, all with m_bInitializing True so control events do not write back
    ''' mid-load; it requires SetObjects to have set m_SeriesTextProperties.
    ''' </summary>
    Private Sub SetupForActivation()

        '*** Extract current object properties

        m_bInitializing = True
        Dim lVersion As Integer

        '   Series text source - get additional properties
        m_sTextSourceType = m_SeriesTextProperties.GetProperty("TextSourceType")
        ' Frame and index names are read for every source type; PopulateForm later resets the
        ' names of inactive types to "<None>".
        m_sMapSeriesFrameName = m_SeriesTextProperties.GetProperty("MapSeriesFrameName")
        m_sSeriesIndexElementName = m_SeriesTextProperties.GetProperty("SeriesIndexElementName")
        m_sSeriesText = m_SeriesTextProperties.GetProperty("SeriesText")
        m_bHideText = m_SeriesTextProperties.GetProperty("HideText")

        'Get version specific properties
        lVersion = m_SeriesTextProperties.GetProperty("Version")
        ' Version 1 sets lack the thematic and wrap keys, so defaults are used: no thematic frame,
        ' no wrapping, length 30; version 2 or later reads the stored values.
        If lVersion = 1 Then
            m_sThematicSeriesFrameName = "<None>"
            m_bWrapText = False
            m_iWrapLength = 30
        ElseIf lVersion >= 2 Then
            ' A version below 1 matches neither branch, and these three fields keep whatever they
            ' already held.
            m_sThematicSeriesFrameName = m_SeriesTextProperties.GetProperty("ThematicSeriesFrameName")
            m_bWrapText = m_SeriesTextProperties.GetProperty("WrapText")
            m_iWrapLength = m_SeriesTextProperties.GetProperty("WrapLength")
        End If

        '*** Set the form controls to object properties
        PopulateForm()

        '*** Set the form control availability based on license verification
        Dim bSuccess As Boolean
        ' When LicenseLevel returns a level below 1 the whole properties frame is disabled; the
        ' controls are still filled so the current settings remain visible.
        If LicenseLevel(bSuccess) < 1 Then
            Me.frameSeriesTextProperties.Enabled = False
        Else
            Me.frameSeriesTextProperties.Enabled = True
        End If

        ' Repaints with the loaded values before events are allowed to update the property set
        ' again.
        Me.Refresh()
        m_bInitializing = False


    End Sub

    '**********************************************************************************************
    'NOTES: This form populates the full list of series text sources regardless of whether or not
    '       they have valid source information.  When selected, the full list of specific report
    '       frames of that type should be provided.  This list is not dependent on the type of
    '       frame selected for the current text element (though this may be unique for a given
    '       label, etc.)
    '**********************************************************************************************
    Private Sub PopulateForm()

        ' Declared as Object because it serves as the counter of several loops over collections
        ' and group elements.
        Dim i As Object
        Dim pApp As IApplication
        Dim pMxDocument As IMxDocument
        Dim pLayoutGraphics As IGraphicsContainer
        Dim pLayoutElement As IElement
        Dim pGroupElement As IGroupElement
        Dim pEnumElement As IEnumElement
        Dim pElement As IElement
        Dim pElementProperties As IElementProperties
        Dim pMapFrame As IMapFrame


        '*** Get the application and the document interfaces
        pApp = CreateObject("esriFramework.AppRef")
        ' The AppRef object refers to the running ArcMap application, whose current document
        ' supplies the page layout scanned below.
        pMxDocument = pApp.Document

        '*** Initialize collections of applicable elements
        '   Map Series Frames		
        m_pMapSeriesFrames = New Microsoft.VisualBasic.Collection
        ' Each manager is created per population so frame tests start without state left from an
        ' earlier activation.
        m_pMapSeriesManager = New MLCMapSeries.MLCMapSeriesManager
        '   Thematic Series Frames
        m_pThematicSeriesFrames = New Microsoft.VisualBasic.Collection
        m_pThematicSeriesManager = New MLCThemes.MLCThematicSeriesManager
        '   Series Index Elements		
        m_pSeriesIndexElements = New Microsoft.VisualBasic.Collection
        m_pSeriesIndexManager = New MLCSeriesIndex.MLCSeriesIndexManager

        '*** Get all the elements in the layout
        '   Top level elements
        pLayoutGraphics = pMxDocument.PageLayout
        ' Enumerates only the layout's top-level elements; frames are also searched one level
        ' inside enumerable and group elements, but no deeper.
        pLayoutGraphics.Reset()
        pLayoutElement = pLayoutGraphics.Next
        ' A top-level map frame is checked first, so a frame is never also treated as an
        ' enumerable or group element.
        While Not (pLayoutElement Is Nothing)

            '   If it is a frame, process it
            If TypeOf pLayoutElement Is IMapFrame Then
                'Process this frame
                pMapFrame = pLayoutElement

                '   If it is a Map Series Frame, add it
                If m_pMapSeriesManager.IsMapSeriesFrame(pMapFrame) Then
                    'This is a Series Map Frame
                    If Not (m_pMapSeriesManager.CanDrawPages(pMapFrame)) Then
                    Else
                        'Add to collection
                        m_pMapSeriesFrames.Add(pMapFrame)
                    End If
                End If

                '   If it is a Thematic Series Frame, add it
                If m_pThematicSeriesManager.IsThematicSeriesFrame(pMapFrame) Then
                    'This is a Thematic Series Frame
                    If Not (m_pThematicSeriesManager.CanDrawThemes(pMapFrame)) Then
                    Else
                        'Add to collection
                        m_pThematicSeriesFrames.Add(pMapFrame)
                    End If
                End If

            ElseIf TypeOf pLayoutElement Is IEnumElement Then
                'Process all the child elements
                pEnumElement = pLayoutElement
                ' Children of an enumerable element get the same map series and thematic tests as
                ' top-level frames.
                pEnumElement.Reset()
                pElement = pEnumElement.Next
                ' A frame that passes both the map series and the thematic tests lands in both
                ' collections and both dropdowns.
                While Not (pElement Is Nothing)

                    'If it is a frame, process it
                    If TypeOf pElement Is IMapFrame Then
                        ' Only IMapFrame children are tested; other child elements are passed
                        ' over.
                        pMapFrame = pElement
                        '   If it is a Map Series Frame, add it
                        If m_pMapSeriesManager.IsMapSeriesFrame(pMapFrame) Then
                            'This is a Series Map Frame
                            If Not (m_pMapSeriesManager.CanDrawPages(pMapFrame)) Then
                            Else
                                'Add to collection
                                m_pMapSeriesFrames.Add(pMapFrame)
                            End If
                        End If

                        '   If it is a Thematic Series Frame, add it
                        If m_pThematicSeriesManager.IsThematicSeriesFrame(pMapFrame) Then
                            'This is a Thematic Series Frame
                            If Not (m_pThematicSeriesManager.CanDrawThemes(pMapFrame)) Then
                            Else
                                'Add to collection
                                m_pThematicSeriesFrames.Add(pMapFrame)
                            End If
                        End If

                    End If
                    ' Next returns Nothing after the last child, ending the inner loop.
                    pElement = pEnumElement.Next
                End While

            ElseIf TypeOf pLayoutElement Is IGroupElement Then
                'Process all the child elements
                pGroupElement = pLayoutElement

                '   If it is a Series Index Element, add it
                If (m_pSeriesIndexManager.IsSeriesIndexElement(pGroupElement)) Then
                    'This is a Series Index Element
                    If Not (m_pSeriesIndexManager.CanDrawIndex(pGroupElement)) Then
                    Else
                        'Add to collection
                        m_pSeriesIndexElements.Add(pGroupElement)
                    End If
                End If

                'Process children
                For i = 0 To pGroupElement.ElementCount - 1
                    ' Group element children are indexed from 0 to ElementCount - 1; a group with
                    ' no children skips this loop.
                    pElement = pGroupElement.Element(i)
                    ' Only map frame children are tested here; nested groups inside a group are
                    ' not examined as index elements.
                    If TypeOf pElement Is IMapFrame Then
                        pMapFrame = pElement
                        '   If it is a Map Series Frame, add it
                        If m_pMapSeriesManager.IsMapSeriesFrame(pMapFrame) Then
                            'This is a Series Map Frame
                            If Not (m_pMapSeriesManager.CanDrawPages(pMapFrame)) Then
                            Else
                                'Add to collection
                                m_pMapSeriesFrames.Add(pMapFrame)
                            End If
                        End If

                        '   If it is a Thematic Series Frame, add it
                        If m_pThematicSeriesManager.IsThematicSeriesFrame(pMapFrame) Then
                            'This is a Thematic Series Frame
                            If Not (m_pThematicSeriesManager.CanDrawThemes(pMapFrame)) Then
                            Else
                                'Add to collection
                                m_pThematicSeriesFrames.Add(pMapFrame)
                            End If
                        End If
                    End If
                Next i

            End If
            ' Moves to the next top-level element; Nothing ends the scan.
            pLayoutElement = pLayoutGraphics.Next
        End While


        '*** Populate the map frame dropdown
        cmbMapSeriesFrame.Items.Clear()
        ' "<None>" is always the first entry, so a dropdown with one item means no eligible frame
        ' was found.
        cmbMapSeriesFrame.Items.Add("<None>")
        ' Visual Basic collections are one-based, so items run from 1 to Count.
        For i = 1 To m_pMapSeriesFrames.Count
            pMapFrame = m_pMapSeriesFrames.Item(i)
            ' The frame is cast through IElement to IElementProperties to read the element name
            ' shown in the dropdown.
            pElement = pMapFrame
            pElementProperties = pElement
            cmbMapSeriesFrame.Items.Add(pElementProperties.Name)
        Next i

        '*** Populate the thematic frame dropdown
        cmbThematicSeriesFrame.Items.Clear()
        cmbThematicSeriesFrame.Items.Add("<None>")
        For i = 1 To m_pThematicSeriesFrames.Count
            pMapFrame = m_pThematicSeriesFrames.Item(i)
            pElement = pMapFrame
            pElementProperties = pElement
            cmbThematicSeriesFrame.Items.Add(pElementProperties.Name)
        Next i

        '*** Populate the series index dropdown
        cmbSeriesIndexElement.Items.Clear()
        ' Index element names are listed in the order the scan found them.
        cmbSeriesIndexElement.Items.Add("<None>")
        For i = 1 To m_pSeriesIndexElements.Count
            pElement = m_pSeriesIndexElements.Item(i)
            pElementProperties = pElement
            cmbSeriesIndexElement.Items.Add(pElementProperties.Name)
        Next i

        '*** Enable/disable based on availability of frames
        If cmbMapSeriesFrame.Items.Count <= 1 Then
            ' With no eligible map series frame, both the dropdown and its source option are
            ' disabled so the user can't choose an empty source.
            cmbMapSeriesFrame.Enabled = False
            OptTextSourceMapSeries.Enabled = False
        Else
            cmbMapSeriesFrame.Enabled = True
            OptTextSourceMapSeries.Enabled = True
        End If
        If cmbThematicSeriesFrame.Items.Count <= 1 Then
            ' Same rule for thematic frames: only "<None>" listed disables the option.
            cmbThematicSeriesFrame.Enabled = False
            OptTextSourceTheme.Enabled = False
        Else
            cmbThematicSeriesFrame.Enabled = True
            OptTextSourceTheme.Enabled = True
        End If
        If cmbSeriesIndexElement.Items.Count <= 1 Then
            ' Same rule for series index elements.
            cmbSeriesIndexElement.Enabled = False
            OptTextSourceSeriesIndex.Enabled = False
        Else
            cmbSeriesIndexElement.Enabled = True
            OptTextSourceSeriesIndex.Enabled = True
        End If

        '*** Select text source
        OptTextSourceLayout.Checked = m_sTextSourceType = "Layout"
        ' Each option is checked only when the stored type matches it exactly, so an unrecognized
        ' type leaves all four options unchecked.
        OptTextSourceMapSeries.Checked = m_sTextSourceType = "MapSeriesFrame"
        OptTextSourceSeriesIndex.Checked = m_sTextSourceType = "SeriesIndexElement"
        OptTextSourceTheme.Checked = m_sTextSourceType = "ThematicSeriesFrame"

        '   Clear values for inactive types
        If Not m_sTextSourceType = "MapSeriesFrame" Then
            ' Clearing the names of inactive types means UpdateProperties writes "<None>" for
            ' them, so stale names from an earlier source do not survive an edit.
            m_sMapSeriesFrameName = "<None>"
        End If
        If Not m_sTextSourceType = "ThematicSeriesFrame" Then
            m_sThematicSeriesFrameName = "<None>"
        End If
        If Not m_sTextSourceType = "SeriesIndexElement" Then
            m_sSeriesIndexElementName = "<None>"
        End If

        '*** Populate form controls
        If m_sTextSourceType = "Layout" Then
        ElseIf m_sTextSourceType = "MapSeriesFrame" Then
            '   Set the series map frame
            If Not (m_sMapSeriesFrameName = "<None>") Then
                ' Resolves the stored name to a frame in the current layout; Nothing means the
                ' frame was removed or renamed.
                m_pSeriesMapFrame = FindDataFrame(pMxDocument, m_sMapSeriesFrameName)
                If m_pSeriesMapFrame Is Nothing Then
                    ' The user is told once, and the page falls back to the layout source with
                    ' text drawing turned off.
                    MsgBox("Source Map Series Frame no longer exists in Layout!", _
                                MsgBoxStyle.Critical, "Map Series Not Found!")
                    m_sMapSeriesFrameName = "<None>"
                    m_sTextSourceType = "Layout"
                    ' This happens while m_bInitializing is True, so the option's handler returns
                    ' early and the fallback reaches the property set only when the user next
                    ' edits a control.
                    OptTextSourceLayout.Checked = True
                    m_bCanDrawText = False
                End If
            End If

        ElseIf m_sTextSourceType = "ThematicSeriesFrame" Then

            '   Set the series map frame
            If Not (m_sThematicSeriesFrameName = "<None>") Then
                ' Looked up the same way as a map series frame and stored in the same field.
                m_pSeriesMapFrame = FindDataFrame(pMxDocument, m_sThematicSeriesFrameName)
                If m_pSeriesMapFrame Is Nothing Then
                    MsgBox("Source Thematic Series Frame no longer exists in Layout!", _
                                MsgBoxStyle.Critical, "Thematic Series Not Found!")
                    m_sThematicSeriesFrameName = "<None>"
                    m_sTextSourceType = "Layout"
                    OptTextSourceLayout.Checked = True
                    m_bCanDrawText = False
                End If
            End If

        ElseIf m_sTextSourceType = "SeriesIndexElement" Then
            '   Set the series index element
            If m_sSeriesIndexElementName <> "<None>" Then

                'Check for an existing series index with this name
                For i = 1 To m_pSeriesIndexElements.Count
                    ' Matching is by element name against the drawable index elements found in the
                    ' scan; the first element with that name wins.
                    pElement = m_pSeriesIndexElements.Item(i)
                    pElementProperties = pElement
                    If pElementProperties.Name = m_sSeriesIndexElementName Then
                        m_pSeriesIndexElement = pElement
                        Exit For
                    End If
                Next i

                ' No drawable index element carries the stored name, so the page falls back to the
                ' layout source like the frame cases above.
                If m_pSeriesIndexElement Is Nothing Then
                    MsgBox("Source Series Index no longer exists in Layout!", _
                                MsgBoxStyle.Critical, "Series Index Not Found!")
                    m_sSeriesIndexElementName = "<None>"
                    m_sTextSourceType = "Layout"
                    OptTextSourceLayout.Checked = True
                    m_bCanDrawText = False
                End If

            End If
        End If


        '*** Populate Series Frame comboboxes
        cmbMapSeriesFrame.Text = m_sMapSeriesFrameName
        ' Setting Text on the combos can raise SelectedIndexChanged, which the m_bInitializing
        ' guard ignores.
        cmbThematicSeriesFrame.Text = m_sThematicSeriesFrameName
        cmbSeriesIndexElement.Text = m_sSeriesIndexElementName

        '*** Expression Builder
        cmdExpression.Enabled = True

        '*** Populate Series Text Controls
        '   Hide Text if frame not visible
        If m_bHideText Then
            ' Setting CheckState raises CheckStateChanged, also ignored during initialization.
            chkHideText.CheckState = CheckState.Checked
        Else
            chkHideText.CheckState = CheckState.Unchecked
        End If
        '   Text item text                    
        txtExpression.Text = m_sSeriesText

        '*** Populate Wrap properties
        '   Wrap Text
        If m_bWrapText Then
            ' Wrap state comes from the stored property or the version 1 default of unchecked.
            chkWrapText.CheckState = CheckState.Checked
        Else
            chkWrapText.CheckState = CheckState.Unchecked
        End If
        '   Wrap Length				
        txtWrapLength.Text = CStr(m_iWrapLength)

    End Sub


    ''' <summary>
    ''' Copies the current control values and selected names into the working property set,
    ''' recomputes CanDrawText, stamps Version 2 and marks the page dirty; every control handler
    ''' ends here.
    ''' </summary>
    Private Sub UpdateProperties()
        'Update the dialog properties

        'Exit while initializing
        If m_bInitializing Then Return

        '*** Set Series Text Source Type
        If OptTextSourceLayout.Checked Then
            ' The checked option decides the type; if none is checked the previous type is kept.
            m_sTextSourceType = "Layout"
        ElseIf OptTextSourceMapSeries.Checked Then
            m_sTextSourceType = "MapSeriesFrame"
        ElseIf OptTextSourceSeriesIndex.Checked Then
            m_sTextSourceType = "SeriesIndexElement"
        ElseIf OptTextSourceTheme.Checked Then
            m_sTextSourceType = "ThematicSeriesFrame"
        End If

        '*** Enable/disable Expression Builder based upon source availability
        If m_sTextSourceType = "Layout" Then
            ' The layout source needs no frame, so the builder is always available for it; every
            ' other source needs a chosen name.
            cmdExpression.Enabled = True
        ElseIf m_sTextSourceType = "MapSeriesFrame" Then
            If m_sMapSeriesFrameName = "<None>" Then
                cmdExpression.Enabled = False
            Else
                cmdExpression.Enabled = True
            End If
        ElseIf m_sTextSourceType = "ThematicSeriesFrame" Then
            If m_sThematicSeriesFrameName = "<None>" Then
                cmdExpression.Enabled = False
            Else
                cmdExpression.Enabled = True
            End If
        ElseIf m_sTextSourceType = "SeriesIndexElement" Then
            If m_sSeriesIndexElementName = "<None>" Then
                cmdExpression.Enabled = False
            Else
                cmdExpression.Enabled = True
            End If
        End If

        '*** Set property values
        '   Series Map Frame Name
        m_SeriesTextProperties.SetProperty("MapSeriesFrameName", m_sMapSeriesFrameName)
        ' All three names are written every time, including "<None>" for sources not in use.
        m_SeriesTextProperties.SetProperty("ThematicSeriesFrameName", m_sThematicSeriesFrameName)
        m_SeriesTextProperties.SetProperty("SeriesIndexElementName", m_sSeriesIndexElementName)
        '   Hide Text if Series Map Frame not visible
        If chkHideText.CheckState = CheckState.Checked Then
            ' Stored as a Boolean rather than the CheckState value.
            m_SeriesTextProperties.SetProperty("HideText", True)
        Else
            m_SeriesTextProperties.SetProperty("HideText", False)
        End If
        '   Series Text
        m_SeriesTextProperties.SetProperty("SeriesText", txtExpression.Text)
        '   Text Source Type
        m_SeriesTextProperties.SetProperty("TextSourceType", m_sTextSourceType)

        '   Wrap Text
        If chkWrapText.CheckState = CheckState.Checked Then
            m_SeriesTextProperties.SetProperty("WrapText", True)
        Else
            m_SeriesTextProperties.SetProperty("WrapText", False)
        End If
        '   Wrap Length
        If IsNumeric(txtWrapLength.Text) Then
            ' Wrap length is stored as a whole number capped at Short.MaxValue: "45" stores 45,
            ' "99999" stores 32767, while "0" or text that is not numeric, such as an empty box,
            ' stores 0.
            If Int(Val(txtWrapLength.Text)) > 0 Then
                ' The page and the manager read the length back as a Short, so it is stored as at most 32767.
                m_SeriesTextProperties.SetProperty("WrapLength", Math.Min(Int(Val(txtWrapLength.Text)), Short.MaxValue))
            Else
                ' Zero and negative values collapse to 0.
                m_SeriesTextProperties.SetProperty("WrapLength", 0)
            End If
        Else
            ' Text can reach the box by paste, since the KeyPress filter only screens typed
            ' characters.
            m_SeriesTextProperties.SetProperty("WrapLength", 0)
        End If


        '   Check to see if any additional settings change the return status of CanDrawText
        If ((m_sTextSourceType = "MapSeriesFrame") And _
                    (m_sMapSeriesFrameName = "<None>")) Then
            ' A map series source with no frame chosen can't draw, for example MapSeriesFrame with
            ' "<None>" gives False; a layout source always gives True.
            m_bCanDrawText = False

        ElseIf ((m_sTextSourceType = "SeriesIndexElement") And _
                    (m_sSeriesIndexElementName = "<None>")) Then
            m_bCanDrawText = False

        ElseIf ((m_sTextSourceType = "ThematicSeriesFrame") And _
                    (m_sThematicSeriesFrameName = "<None>")) Then
            m_bCanDrawText = False

        Else
            m_bCanDrawText = True
        End If
        ' Stored so the series text manager can read CanDrawText back from the element's
        ' properties.
        m_SeriesTextProperties.SetProperty("CanDrawText", m_bCanDrawText)

        '   Version
        m_SeriesTextProperties.SetProperty("Version", 2)

        'Set the dirty flag
        m_dirtyFlag = True
        ' Notifies the site on every edit, even when the page is already dirty, unlike
        ' SetPageDirty.
        If Not (m_pageSite Is Nothing) Then
            m_pageSite.PageChanged()
        End If

    End Sub

#End Region

#Region "UI Control Event Functions"

    ''' <summary>
    ''' Hide text changes write straight to the property set once loading is over.
    ''' </summary>
    Private Sub chkHideText_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkHideText.CheckStateChanged
        If m_bInitializing Then Exit Sub
        ' Update Extension properties
        UpdateProperties()
    End Sub

    ''' <summary>
    ''' Besides the wrap state, this handler also copies the map series combo's text into
    ''' m_sMapSeriesFrameName before updating.
    ''' </summary>
    Private Sub chkWrapText_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkWrapText.CheckStateChanged
        If m_bInitializing Then Exit Sub
        ' Update Extension properties
        m_sMapSeriesFrameName = cmbMapSeriesFrame.Text
        UpdateProperties()
    End Sub


    ''' <summary>
    ''' The combo text is either "&lt;None&gt;" or a frame name from the scan, and it becomes the
    ''' stored frame name.
    ''' </summary>
    Private Sub cmbMapSeriesFrame_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbMapSeriesFrame.SelectedIndexChanged
        If m_bInitializing Then Exit Sub
        ' Update Extension properties
        m_sMapSeriesFrameName = cmbMapSeriesFrame.Text
        UpdateProperties()
    End Sub

    ''' <summary>
    ''' Stores the chosen index element name; "&lt;None&gt;" disables the expression builder and
    ''' CanDrawText.
    ''' </summary>
    Private Sub cmbSeriesIndexElement_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbSeriesIndexElement.SelectedIndexChanged
        If m_bInitializing Then Exit Sub
        ' Update Extension properties
        m_sSeriesIndexElementName = cmbSeriesIndexElement.Text
        UpdateProperties()
    End Sub

    ''' <summary>
    ''' Stores the chosen thematic frame name with the same "&lt;None&gt;" rules.
    ''' </summary>
    Private Sub cmbThematicSeriesFrame_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbThematicSeriesFrame.SelectedIndexChanged
        If m_bInitializing Then Exit Sub
        ' Update Extension properties
        m_sThematicSeriesFrameName = cmbThematicSeriesFrame.Text
        UpdateProperties()
    End Sub

    ''' <summary>
    ''' Builds the list of tokens offered for the current source type and their descriptions, opens
    ''' the expression builder with the current text, and writes back any non-empty result; only the
    ''' map series branch supplies a data table, the others pass pTable as Nothing.
    ''' </summary>
    Private Sub cmdExpression_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExpression.Click
        Dim pApp As IApplication
        Dim pDisplayTable As IDisplayTable
        Dim pFds As IFeatureClass
        Dim pMxDoc As IMxDocument
        Dim pMapFrame As IMapFrame
        Dim cmpFields As Microsoft.VisualBasic.Collection
        Dim cmpDesc As Microsoft.VisualBasic.Collection
        Dim sTextExpression As String
        Dim pTable As ITable


        'Build expression collection of fields/info and descriptions
        cmpFields = New Microsoft.VisualBasic.Collection
        ' Descriptions are added with the token as the collection key, so adding the same token
        ' twice in one branch would raise an error; each branch lists a token once.
        cmpDesc = New Microsoft.VisualBasic.Collection

        '*** Initialize the Expression Builder
        m_pExpressionBuilder = New MLCExpressions.MLCExpressionEvaluator

        '   Get the current template manager
        Dim TemplateMgr As MLCTOCLayouts.MLCTOCLayoutsManager = New MLCTOCLayouts.MLCTOCLayoutsManager

        '   Get the application
        pApp = CreateObject("esriFramework.AppRef")

        '*** Setup calculation table for text source
        If m_sTextSourceType = "Layout" Then
            '**** Set field choice lists and descriptions

            '*** PAGE CONTENTS
            '*** Page number
            cmpFields.Add("$$PAGE_NUMBER")

            '*** Dates and times
            cmpFields.Add("$$DATE")
            ' Date and time tokens are offered for every source type.
            cmpFields.Add("$$DATE_SHORT")
            cmpFields.Add("$$DATE_MEDIUM")
            cmpFields.Add("$$DATE_LONG")
            cmpFields.Add("$$TIME_SHORT")
            cmpFields.Add("$$TIME_MEDIUM")
            cmpFields.Add("$$TIME_LONG")


            '*** PROJECT INFORMATION
            cmpFields.Add("$$PROJECT_NAME")
            cmpFields.Add("$$PROJECT_FULLNAME")
            cmpFields.Add("$$PROJECT_PATH")
            cmpFields.Add("$$PROJECT_DRIVE")

            ' Each description is keyed by its token so the builder can look up the text for a
            ' chosen field.
            cmpDesc.Add("Page number of current page", "$$PAGE_NUMBER")
            cmpDesc.Add("Today's Date", "$$DATE")
            cmpDesc.Add("Today's Date - Short Format", "$$DATE_SHORT")
            cmpDesc.Add("Today's Date - Medium Format", "$$DATE_MEDIUM")
            cmpDesc.Add("Today's Date - Long Format", "$$DATE_LONG")
            cmpDesc.Add("Current Time - Short Format", "$$TIME_SHORT")
            cmpDesc.Add("Current Time - Medium Format", "$$TIME_MEDIUM")
            cmpDesc.Add("Current Time - Long Format", "$$TIME_LONG")
            cmpDesc.Add("Name of current project (MXD)", "$$PROJECT_NAME")
            cmpDesc.Add("Name of current project (MXD) with file path", "$$PROJECT_FULLNAME")
            cmpDesc.Add("File path where current project (MXD) is stored", "$$PROJECT_PATH")
            cmpDesc.Add("Drive letter where current project (MXD) is stored", "$$PROJECT_DRIVE")

            'Get Template options for form
            If TemplateMgr.ActiveType = "SectionTemplate" Then
                ' Book and section tokens are offered only when the template manager's active type
                ' is "SectionTemplate"; otherwise only the template name is offered.
                cmpFields.Add("$$TEMPLATE_NAME")
                cmpFields.Add("$$SECTION_NAME")
                cmpFields.Add("$$BOOK_NAME")
                cmpFields.Add("$$TEMPLATE_PAGE_COUNT")
                cmpFields.Add("$$SECTION_PAGE_COUNT")
                cmpFields.Add("$$BOOK_PAGE_COUNT")
                cmpDesc.Add("Current template name", "$$TEMPLATE_NAME")
                cmpDesc.Add("Current section name", "$$SECTION_NAME")
                cmpDesc.Add("Current book name", "$$BOOK_NAME")
                cmpDesc.Add("Total number of pages in template", "$$TEMPLATE_PAGE_COUNT")
                cmpDesc.Add("Total number of pages in section", "$$SECTION_PAGE_COUNT")
                cmpDesc.Add("Total number of pages in book", "$$BOOK_PAGE_COUNT")
            Else
                ' Outside a section template, the template name is the only template token.
                cmpFields.Add("$$TEMPLATE_NAME")
                cmpDesc.Add("Current template name", "$$TEMPLATE_NAME")
            End If

            '   Create the calculation table
            sTextExpression = m_pExpressionBuilder.EditExpression(pTable, txtExpression.Text, cmpFields, cmpDesc)

        ElseIf m_sTextSourceType = "MapSeriesFrame" Then
            ''' Series Map Frame Properties Stored:
            '''   Map Series Frame Name 

            '   Define Expression fields and descriptions
            '***  PAGE CONTENTS
            '*** Page Number
            cmpFields.Add("$$PAGE_NUMBER")
            '   Adjacent Pages
            cmpFields.Add("$$ADJACENT_PAGE_TOP")
            ' Adjacent page tokens are offered only for map series sources.
            cmpFields.Add("$$ADJACENT_PAGE_BOTTOM")
            cmpFields.Add("$$ADJACENT_PAGE_LEFT")
            cmpFields.Add("$$ADJACENT_PAGE_RIGHT")
            cmpFields.Add("$$ADJACENT_PAGE_TOP_LEFT")
            cmpFields.Add("$$ADJACENT_PAGE_TOP_RIGHT")
            cmpFields.Add("$$ADJACENT_PAGE_BOTTOM_LEFT")
            cmpFields.Add("$$ADJACENT_PAGE_BOTTOM_RIGHT")
            cmpFields.Add("$$ADJACENT_PAGE_TOP_ALL")
            cmpFields.Add("$$ADJACENT_PAGE_BOTTOM_ALL")
            cmpFields.Add("$$ADJACENT_PAGE_LEFT_ALL")
            cmpFields.Add("$$ADJACENT_PAGE_RIGHT_ALL")
            cmpFields.Add("$$ADJACENT_PAGE_ALL")
            '*** DATES AND TIMES
            cmpFields.Add("$$DATE")
            cmpFields.Add("$$DATE_SHORT")
            cmpFields.Add("$$DATE_MEDIUM")
            cmpFields.Add("$$DATE_LONG")
            cmpFields.Add("$$TIME_SHORT")
            cmpFields.Add("$$TIME_MEDIUM")
            cmpFields.Add("$$TIME_LONG")
            ' Frame name is offered for map series and thematic sources.
            cmpFields.Add("$$FRAME_NAME")

            'Page Contents descriptions
            cmpDesc.Add("Page number of current page in Map Series", "$$PAGE_NUMBER")
            cmpDesc.Add("Adjacent page on top of map", "$$ADJACENT_PAGE_TOP")
            cmpDesc.Add("Adjacent page on bottom of map", "$$ADJACENT_PAGE_BOTTOM")
            cmpDesc.Add("Adjacent page to left of map", "$$ADJACENT_PAGE_LEFT")
            cmpDesc.Add("Adjacent page to right of map", "$$ADJACENT_PAGE_RIGHT")
            cmpDesc.Add("Adjacent page at top left corner of map", "$$ADJACENT_PAGE_TOP_LEFT")
            cmpDesc.Add("Adjacent page at top right corner of map", "$$ADJACENT_PAGE_TOP_RIGHT")
            cmpDesc.Add("Adjacent page at bottom left corner of map", "$$ADJACENT_PAGE_BOTTOM_LEFT")
            cmpDesc.Add("Adjacent page at bottom right corner of map", "$$ADJACENT_PAGE_BOTTOM_RIGHT")
            cmpDesc.Add("All adjacent pages on top of map", "$$ADJACENT_PAGE_TOP_ALL")
            cmpDesc.Add("All adjacent pages on bottom of map", "$$ADJACENT_PAGE_BOTTOM_ALL")
            cmpDesc.Add("All adjacent pages to left of map", "$$ADJACENT_PAGE_LEFT_ALL")
            cmpDesc.Add("All adjacent pages to right of map", "$$ADJACENT_PAGE_RIGHT_ALL")
            cmpDesc.Add("All adjacent pages around map", "$$ADJACENT_PAGE_ALL")

            cmpDesc.Add("Today's Date", "$$DATE")
            cmpDesc.Add("Today's Date - Short Format", "$$DATE_SHORT")
            cmpDesc.Add("Today's Date - Medium Format", "$$DATE_MEDIUM")
            cmpDesc.Add("Today's Date - Long Format", "$$DATE_LONG")
            cmpDesc.Add("Current Time - Short Format", "$$TIME_SHORT")
            cmpDesc.Add("Current Time - Medium Format", "$$TIME_MEDIUM")
            cmpDesc.Add("Current Time - Long Format", "$$TIME_LONG")
            cmpDesc.Add("Name of map series data frame", "$$FRAME_NAME")

            'Get Template options for form
            If TemplateMgr.ActiveType = "SectionTemplate" Then
                cmpFields.Add("$$TEMPLATE_NAME")
                cmpFields.Add("$$SECTION_NAME")
                cmpFields.Add("$$BOOK_NAME")
                cmpFields.Add("$$TEMPLATE_PAGE_COUNT")
                cmpFields.Add("$$SECTION_PAGE_COUNT")
                cmpFields.Add("$$BOOK_PAGE_COUNT")
                ' Book page number is added only for section templates in this branch.
                cmpFields.Add("$$BOOK_PAGE_NUMBER")
                cmpDesc.Add("Current template name", "$$TEMPLATE_NAME")
                cmpDesc.Add("Current section name", "$$SECTION_NAME")
                cmpDesc.Add("Current book name", "$$BOOK_NAME")
                cmpDesc.Add("Total number of pages in template", "$$TEMPLATE_PAGE_COUNT")
                cmpDesc.Add("Total number of pages in section", "$$SECTION_PAGE_COUNT")
                cmpDesc.Add("Total number of pages in book", "$$BOOK_PAGE_COUNT")
                cmpDesc.Add("Page number of current page in book", "$$BOOK_PAGE_NUMBER")
            Else
                cmpFields.Add("$$TEMPLATE_NAME")
                cmpDesc.Add("Current template name", "$$TEMPLATE_NAME")
            End If


            '*** Project Information
            cmpFields.Add("$$PROJECT_NAME")
            cmpFields.Add("$$PROJECT_FULLNAME")
            cmpFields.Add("$$PROJECT_PATH")
            cmpFields.Add("$$PROJECT_DRIVE")

            cmpDesc.Add("Name of current project (MXD)", "$$PROJECT_NAME")
            cmpDesc.Add("Name of current project (MXD) with file path", "$$PROJECT_FULLNAME")
            cmpDesc.Add("File path where current project (MXD) is stored", "$$PROJECT_PATH")
            cmpDesc.Add("Drive letter where current project (MXD) is stored", "$$PROJECT_DRIVE")

            'Get the document
            pMxDoc = pApp.Document

            '   Get the parent Map Series Frame
            pMapFrame = FindDataFrame(pMxDoc, m_sMapSeriesFrameName)

            ' A map series source whose frame can't be found raises a run-time error with this
            ' source and message instead of opening the builder; it propagates to whoever called
            ' the handler, including the text box click.
            If pMapFrame Is Nothing Then
                Err.Raise(vbObjectError + 513, "SeriesTextProperties.Expression", "Parent Map Series Frame no longer exists in Layout.")
                Exit Sub
            End If

            '   Set up the Map Series Manager
            m_pMapSeriesManager.Reset()
            ' Reset clears the manager's earlier binding before the frame is checked and bound
            ' again.
            If Not (m_pMapSeriesManager.IsMapSeriesFrame(pMapFrame)) Then
                Err.Raise(vbObjectError + 513, "SeriesTextProperties.Expression", "Parent Map Series Frame no longer has series properties.")
                Exit Sub
            End If
            ' A frame that is still a map series frame but can't draw pages raises its own error.
            If Not (m_pMapSeriesManager.CanDrawPages(pMapFrame)) Then
                Err.Raise(vbObjectError + 513, "SeriesTextProperties.Expression", "Parent Map Series Frame can't be drawn.")
                Exit Sub
            End If
            ' Binding the frame makes IndexLayer return that series' index layer.
            m_pMapSeriesManager.SetMapFrame(pMapFrame)

            '   Extract the index info
            m_pIndexLayer = m_pMapSeriesManager.IndexLayer
            pFds = m_pIndexLayer.FeatureClass
            ' The layer's display table is passed so the builder's field list can include the
            ' index layer's attribute fields.
            pDisplayTable = m_pIndexLayer

            'Call Expression Builder and populate property on dialog
            pTable = pDisplayTable.DisplayTable
            ' The index layer's table is passed alongside the token lists, unlike the other
            ' branches.
            sTextExpression = m_pExpressionBuilder.EditExpression(pTable, txtExpression.Text, cmpFields, cmpDesc)

        ElseIf m_sTextSourceType = "SeriesIndexElement" Then
            ''' Series Map Frame Properties Stored:
            '''   Series Index Name 

            '   Define Expression fields and descriptions
            cmpFields.Add("$$FIRST_LISTING")
            ' Listing tokens are offered only for series index sources.
            cmpFields.Add("$$LAST_LISTING")
            cmpFields.Add("$$FIRST_WORD")
            cmpFields.Add("$$LAST_WORD")
            cmpFields.Add("$$FIRST_CHAR")
            cmpFields.Add("$$LAST_CHAR")
            cmpFields.Add("$$FIRST_3CHAR")
            cmpFields.Add("$$LAST_3CHAR")

            ' Book page number is offered here regardless of template type.
            cmpFields.Add("$$PAGE_NUMBER")
            cmpFields.Add("$$BOOK_PAGE_NUMBER")
            cmpFields.Add("$$DATE")
            cmpFields.Add("$$DATE_SHORT")
            cmpFields.Add("$$DATE_MEDIUM")
            cmpFields.Add("$$DATE_LONG")
            cmpFields.Add("$$TIME_SHORT")
            cmpFields.Add("$$TIME_MEDIUM")
            cmpFields.Add("$$TIME_LONG")

            'Series Index Page Contents
            cmpDesc.Add("First listing appearing on current page in Series Index", "$$FIRST_LISTING")
            cmpDesc.Add("Last listing appearing on current page in Series Index", "$$LAST_LISTING")
            cmpDesc.Add("First Word in first listing appearing on current page", "$$FIRST_WORD")
            cmpDesc.Add("First Word in last listing appearing on current page", "$$LAST_WORD")
            cmpDesc.Add("First character in first listing appearing on current page", "$$FIRST_CHAR")
            cmpDesc.Add("First character in last listing appearing on current page", "$$LAST_CHAR")
            cmpDesc.Add("First 3 characters in first listing appearing on current page", "$$FIRST_3CHAR")
            cmpDesc.Add("First 3 characters in last listing appearing on current page", "$$LAST_3CHAR")


            '*** Page Number
            cmpDesc.Add("Page number of current page in Series Index", "$$PAGE_NUMBER")
            cmpDesc.Add("Page number of current page in book", "$$BOOK_PAGE_NUMBER")
            '*** Dates and times
            cmpDesc.Add("Today's Date", "$$DATE")
            cmpDesc.Add("Today's Date - Short Format", "$$DATE_SHORT")
            cmpDesc.Add("Today's Date - Medium Format", "$$DATE_MEDIUM")
            cmpDesc.Add("Today's Date - Long Format", "$$DATE_LONG")
            cmpDesc.Add("Current Time - Short Format", "$$TIME_SHORT")
            cmpDesc.Add("Current Time - Medium Format", "$$TIME_MEDIUM")
            cmpDesc.Add("Current Time - Long Format", "$$TIME_LONG")

            'Get Template options for form
            cmpFields.Add("$$TEMPLATE_NAME")
            ' Unlike the other branches, all template, section and book tokens are added without
            ' checking the active template type.
            cmpFields.Add("$$SECTION_NAME")
            cmpFields.Add("$$BOOK_NAME")
            cmpFields.Add("$$TEMPLATE_PAGE_COUNT")
            cmpFields.Add("$$SECTION_PAGE_COUNT")
            cmpFields.Add("$$BOOK_PAGE_COUNT")
            cmpDesc.Add("Current template name", "$$TEMPLATE_NAME")
            cmpDesc.Add("Current section name", "$$SECTION_NAME")
            cmpDesc.Add("Current book name", "$$BOOK_NAME")
            cmpDesc.Add("Total number of pages in template", "$$TEMPLATE_PAGE_COUNT")
            cmpDesc.Add("Total number of pages in section", "$$SECTION_PAGE_COUNT")
            cmpDesc.Add("Total number of pages in book", "$$BOOK_PAGE_COUNT")


            '*** Project Information
            cmpFields.Add("$$PROJECT_NAME")
            cmpFields.Add("$$PROJECT_FULLNAME")
            cmpFields.Add("$$PROJECT_PATH")
            cmpFields.Add("$$PROJECT_DRIVE")

            cmpDesc.Add("Name of current project (MXD)", "$$PROJECT_NAME")
            cmpDesc.Add("Name of current project (MXD) with file path", "$$PROJECT_FULLNAME")
            cmpDesc.Add("File path where current project (MXD) is stored", "$$PROJECT_PATH")
            cmpDesc.Add("Drive letter where current project (MXD) is stored", "$$PROJECT_DRIVE")


            'Create the calculation table
            '   Populate property on dialog
            sTextExpression = m_pExpressionBuilder.EditExpression(pTable, txtExpression.Text, _
                                                                    cmpFields, cmpDesc)

        ElseIf m_sTextSourceType = "ThematicSeriesFrame" Then
            'Series text source - get series frame properties
            cmpFields.Add("$$THEME_NAME")

            'Custom text fields
            cmpFields.Add("$$CUSTOM_TEXT_1")
            ' Four custom text tokens come from the active theme of a thematic source.
            cmpFields.Add("$$CUSTOM_TEXT_2")
            cmpFields.Add("$$CUSTOM_TEXT_3")
            cmpFields.Add("$$CUSTOM_TEXT_4")

            cmpFields.Add("$$PAGE_NUMBER")
            cmpFields.Add("$$DATE")
            cmpFields.Add("$$DATE_SHORT")
            cmpFields.Add("$$DATE_MEDIUM")
            cmpFields.Add("$$DATE_LONG")
            cmpFields.Add("$$TIME_SHORT")
            cmpFields.Add("$$TIME_MEDIUM")
            cmpFields.Add("$$TIME_LONG")
            cmpFields.Add("$$PROJECT_NAME")
            cmpFields.Add("$$PROJECT_FULLNAME")
            cmpFields.Add("$$PROJECT_PATH")
            cmpFields.Add("$$PROJECT_DRIVE")
            ' The thematic branch reuses the map series description of the frame name.
            cmpFields.Add("$$FRAME_NAME")

            cmpDesc.Add("Name of Active Theme", "$$THEME_NAME")
            'Custom text fields
            cmpDesc.Add("Theme's Custom Text #1", "$$CUSTOM_TEXT_1")
            cmpDesc.Add("Theme's Custom Text #2", "$$CUSTOM_TEXT_2")
            cmpDesc.Add("Theme's Custom Text #3", "$$CUSTOM_TEXT_3")
            cmpDesc.Add("Theme's Custom Text #4", "$$CUSTOM_TEXT_4")

            cmpDesc.Add("Page number of current page", "$$PAGE_NUMBER")
            cmpDesc.Add("Today's Date", "$$DATE")
            cmpDesc.Add("Today's Date - Short Format", "$$DATE_SHORT")
            cmpDesc.Add("Today's Date - Medium Format", "$$DATE_MEDIUM")
            cmpDesc.Add("Today's Date - Long Format", "$$DATE_LONG")
            cmpDesc.Add("Current Time - Short Format", "$$TIME_SHORT")
            cmpDesc.Add("Current Time - Medium Format", "$$TIME_MEDIUM")
            cmpDesc.Add("Current Time - Long Format", "$$TIME_LONG")
            cmpDesc.Add("Name of current project (MXD)", "$$PROJECT_NAME")
            cmpDesc.Add("Name of current project (MXD) with file path", "$$PROJECT_FULLNAME")
            cmpDesc.Add("File path where current project (MXD) is stored", "$$PROJECT_PATH")
            cmpDesc.Add("Drive letter where current project (MXD) is stored", "$$PROJECT_DRIVE")
            cmpDesc.Add("Name of map series data frame", "$$FRAME_NAME")

            'Get Template options for form
            If TemplateMgr.ActiveType = "SectionTemplate" Then
                cmpFields.Add("$$TEMPLATE_NAME")
                cmpFields.Add("$$SECTION_NAME")
                cmpFields.Add("$$BOOK_NAME")
                cmpFields.Add("$$TEMPLATE_PAGE_COUNT")
                cmpFields.Add("$$SECTION_PAGE_COUNT")
                cmpFields.Add("$$BOOK_PAGE_COUNT")
                cmpDesc.Add("Current template name", "$$TEMPLATE_NAME")
                cmpDesc.Add("Current section name", "$$SECTION_NAME")
                cmpDesc.Add("Current book name", "$$BOOK_NAME")
                cmpDesc.Add("Total number of pages in template", "$$TEMPLATE_PAGE_COUNT")
                cmpDesc.Add("Total number of pages in section", "$$SECTION_PAGE_COUNT")
                cmpDesc.Add("Total number of pages in book", "$$BOOK_PAGE_COUNT")
            Else
                cmpFields.Add("$$TEMPLATE_NAME")
                cmpDesc.Add("Current template name", "$$TEMPLATE_NAME")
            End If

            'Create the calculation table
            'Call Expression Builder and populate property on dialog
            sTextExpression = m_pExpressionBuilder.EditExpression(pTable, txtExpression.Text, cmpFields, cmpDesc)

        End If

        'Update the expression text
        If Not (sTextExpression = "") Then
            ' An empty result leaves the text as it was; a new expression raises TextChanged,
            ' which stores it through UpdateProperties.
            txtExpression.Text = sTextExpression
        End If

    End Sub

    ''' <summary>
    ''' Clicking the expression box opens the builder, but only while the button is enabled, so a
    ''' frame source without a chosen frame can't open it this way.
    ''' </summary>
    Private Sub txtExpression_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtExpression.MouseClick
        If cmdExpression.Enabled Then
            cmdExpression_Click(cmdExpression, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Any text change, including one made by the builder, is written to the property set once
    ''' loading has finished.
    ''' </summary>
    Private Sub txtExpression_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtExpression.TextChanged
        If m_bInitializing Then Exit Sub
        UpdateProperties()
    End Sub

    ''' <summary>
    ''' Wrap length edits are validated and capped inside UpdateProperties.
    ''' </summary>
    Private Sub txtWrapLength_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtWrapLength.TextChanged
        If m_bInitializing Then Exit Sub
        ' Update Extension properties
        UpdateProperties()
    End Sub

    ''' <summary>
    ''' Lets only digit keys and backspace into the wrap length box: '7' (code 55) passes, while 'a'
    ''' (code 97) or '-' (code 45) is replaced with 0 and marked handled so nothing is inserted.
    ''' </summary>
    Private Sub txtWrapLength_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtWrapLength.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)

        If (KeyAscii < 48 Or KeyAscii > 57) And _
                        Not (Chr(KeyAscii) = vbBack) Then
            KeyAscii = 0
        End If
        ' Writing back the unchanged character keeps accepted keys as typed.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' CheckedChanged fires on both the option losing and the option gaining the check; acting only
    ''' for the newly checked one runs UpdateProperties once per switch.
    ''' </summary>
    Private Sub OptTextSourceLayout_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTextSourceLayout.CheckedChanged
        If sender.Checked Then
            If m_bInitializing Then Exit Sub
            UpdateProperties()
        End If
    End Sub

    ''' <summary>
    ''' Selecting the map series source stores the type; the frame name comes from the dropdown
    ''' handler.
    ''' </summary>
    Private Sub OptTextSourceMapSeries_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTextSourceMapSeries.CheckedChanged
        If sender.Checked Then
            If m_bInitializing Then Exit Sub
            UpdateProperties()
        End If
    End Sub

    ''' <summary>
    ''' Same single-update rule for the thematic source option.
    ''' </summary>
    Private Sub OptTextSourceTheme_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTextSourceTheme.CheckedChanged
        If sender.Checked Then
            If m_bInitializing Then Exit Sub
            UpdateProperties()
        End If
    End Sub

    ''' <summary>
    ''' Same single-update rule for the series index source option.
    ''' </summary>
    Private Sub OptTextSourceSeriesIndex_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptTextSourceSeriesIndex.CheckedChanged
        If sender.Checked Then
            If m_bInitializing Then Exit Sub
            UpdateProperties()
        End If
    End Sub

#End Region

End Class
