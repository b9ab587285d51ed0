Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF
Partial Module General_Functions

#Region "Functions"
    Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hDC As Integer, ByVal nIndex As Integer) As Integer

    '----------------------------------------------------------------------------------------
    'Procedure:Function ImageFromSymbol(symbol As ESRI.ArcGIS.Display.ISymbol, width As Integer, height As Integer) As System.Drawing.Image
    'Purpose:Function to draw a bitmap image from an ArcGIS Symbol object
    'Input:
    '	ISymbol   symbol  the ArcGIS symbol to be drawn to the canvas
    '	Integer  width   width of image in pixels
    '	Integer  height  height of image in pixels
    'Output:image
    '----------------------------------------------------------------------------------------
    'NOTES:
    'This function creates a System.Drawing.Image from an ArcGIS Symbol object.
    'From VB.NET, GDI+ (found in the .NET System.Drawing name space) is the image drawing API
    'GDI+ works with Bitmap objects that correspond with designated screen areas.  Therefore,
    'to create an Image from an ArcGIS Symbol object, we will create a Bitmap first.
    'The Bitmap class will wrap a handle to the screen (HDC) and set aside a memory area for
    'the image.  The Graphics class represents the ability to draw in 2 Dimensions.
    'A Graphics object is created from a Bitmap object, in this routine.  To draw onto a Bitmap,
    'you need a Graphics object to facilitate the drawing.  Draw a symbol using GDI+ calls 
    'to the GDI32 dll.  GDI+ is a wrapper for the graphics API contained in the GDI32 dll.
    'If GDI+ wasn't available, you could accomplish this same task by using GDI32
    'calls directly.
    '
    'Since the Image object creation is linked to GDI+, this task requires the
    'use of GDI+.
    'For more information about drawing an image on to a device context using GDI+:
    '	http://msdn.microsoft.com/library/en-us/dv_vstechart/html/vbtchCustomGDIPlusControl.asp
    'or search MSDN within the VB.NET help for: "Drawing"
    '
    Public Function ImageFromSymbol(ByVal symbol As ISymbol, ByVal width As Integer, ByVal height As Integer) As System.Drawing.Image

        ' Bitmap throws if width or height is zero or negative. The bitmap is not disposed here,
        ' so the caller owns it.
        Dim Bitmap As System.Drawing.Bitmap = New System.Drawing.Bitmap(width, height)
        Dim graphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Bitmap)
        Dim hdc As IntPtr ' Handle to the device context.
        Dim geometry As IGeometry ' Geometry to draw with.

        ' Get a handle to the device context
        hdc = graphics.GetHdc
        geometry = Nothing ' Initialize geometry object
        ' If no HDC is obtained, the bitmap comes back blank without an error.
        If Not (hdc.Equals(IntPtr.Zero)) Then

            ' Inset applied to the drawing envelope; with 0 the envelope spans the full bitmap
            ' width.
            Dim iBorderSize As Integer = 0 'set this value
            'size the env according to the symbol type
            Dim pEnv As IEnvelope = New EnvelopeClass
            If TypeOf symbol Is IMarkerSymbol Then
                ' Marker, text and line symbols get the upper band from (height - border) / 2 to
                ' height - border. "/" gives a Double, so a height of 41 yields a YMin of 20.5.
                pEnv.PutCoords(iBorderSize, (height - iBorderSize) / 2, width - iBorderSize, height - iBorderSize) ' Provide a buffer around the symbol in the DC
            ElseIf TypeOf symbol Is ITextSymbol Then
                pEnv.PutCoords(iBorderSize, (height - iBorderSize) / 2, width - iBorderSize, height - iBorderSize) ' Provide a buffer around the symbol in the DC
            ElseIf TypeOf symbol Is ILineSymbol Or TypeOf symbol Is ITextSymbol Then
                pEnv.PutCoords(iBorderSize, (height - iBorderSize) / 2, width - iBorderSize, height - iBorderSize) ' Provide a buffer at the top and the bottom of the line symbol in the DC
            Else
                pEnv.PutCoords(iBorderSize, iBorderSize, width - iBorderSize, height - iBorderSize) ' 0, 0 is the upper left hand corner of the client area.
            End If

            ' Create a transformation.
            Dim transformation As ITransformation = CreateTransFromDC(hdc, width, height)
            ' CreateSymShape turns the envelope into a point, a line or the envelope itself,
            ' depending on the symbol type.
            geometry = CreateSymShape(symbol, pEnv) 'pass the env to the new function
            If Not transformation Is Nothing And Not geometry Is Nothing Then
                ' Draw the symbol to the hdc
                symbol.SetupDC(hdc, transformation)
                ' Draw is valid only between SetupDC and ResetDC, and ResetDC must run before the
                ' HDC is released below.
                symbol.Draw(geometry)
                symbol.ResetDC()
            Else
                Err.Raise(-2147214496, "basDrawSymbol.DrawToDC", "Could not create required Transformation or Geometry for this draw operation.")
            End If
        End If

        ' After the symbol has been drawn, release the HDC, and dispose of the graphics object.
        graphics.ReleaseHdc(hdc)
        ' Dispose only after ReleaseHdc has returned the handle; the bitmap stays alive for the
        ' caller.
        graphics.Dispose()

        ' Return the Image object
        Return Bitmap
    End Function

    'function to turn symbol to graphic
    Public Function CreateSymShape(ByVal pSymbol As ESRI.ArcGIS.Display.ISymbol, ByVal pEnvelope As IEnvelope) As IGeometry
        Dim qGeometry As IGeometry = Nothing

        'get symbol type and see which graphic shape to create
        'if it is a line then create a line and set the envelope fromPoint
        'as the FromPoint and the envelope toPoint as the ToPoint
        'Return this back to the calling function as an IGeometry object
        If TypeOf pSymbol Is ESRI.ArcGIS.Display.IMarkerSymbol Then
            ' For a 100 x 40 bitmap with no border, the envelope is (0, 20)-(100, 40) and the
            ' marker is drawn at its centroid (50, 30).
            Dim pArea As IArea = pEnvelope
            qGeometry = pArea.Centroid
        ElseIf TypeOf pSymbol Is ESRI.ArcGIS.Display.ILineSymbol Or TypeOf pSymbol Is ESRI.ArcGIS.Display.ITextSymbol Then
            ' Line and text symbols are drawn along the envelope's bottom edge: (0, 20) to (100,
            ' 20) for the same 100 x 40 bitmap.
            Dim pPolyline As IPolyline = New PolylineClass
            pPolyline.FromPoint = pEnvelope.LowerLeft
            pPolyline.ToPoint = pEnvelope.LowerRight
            qGeometry = pPolyline
        Else
            ' Any other symbol, such as a fill, is drawn over the whole envelope.
            qGeometry = pEnvelope
        End If

        Return qGeometry

    End Function

    'function to build the transformation for drawing to a device of width x height pixels
    Public Function CreateTransFromDC(ByVal hDC As IntPtr, ByVal width As Integer, ByVal height As Integer) As IDisplayTransformation
        ' The visible bounds and the device frame both span the bitmap, so one map unit is one pixel.
        Dim pEnv As IEnvelope = New EnvelopeClass
        pEnv.PutCoords(0, 0, width, height)
        Dim deviceRect As tagRECT
        deviceRect.right = width
        deviceRect.bottom = height

        Dim pDisplayTransformation As IDisplayTransformation = New DisplayTransformation
        pDisplayTransformation.VisibleBounds = pEnv
        pDisplayTransformation.DeviceFrame = deviceRect
        ' 88 is LOGPIXELSX, the device's horizontal resolution in dots per inch.
        pDisplayTransformation.Resolution = GetDeviceCaps(hDC.ToInt32, 88)

        Return pDisplayTransformation
    End Function

    Public Function GetSeriesTextProperties(ByRef TextElement As ITextElement) As IPropertySet
        ' This raises vbObjectError + 1 instead of returning Nothing, so callers that cannot rule
        ' out a missing entry should test HasSeriesTextProperties first.
        If HasSeriesTextProperties(TextElement) Then
            Dim pElement As IElement = TextElement
            Dim pElementProps As IElementProperties = pElement
            Dim pPropSet As IPropertySet = pElementProps.CustomProperty
            Dim pSelriNexProps As IPropertySet = pPropSet.GetProperty("SelriNexProperties")
            Dim pSeriesTextProps As IPropertySet = pSelriNexProps.GetProperty("SeriesTextProperties")
            GetSeriesTextProperties = pSeriesTextProps
        Else
            Err.Raise(vbObjectError + 1, "SeriesTextProperties.GetSeriesTextProperties", "TextElement has no series text properties.")
        End If
    End Function
    Public Function HasSeriesTextProperties(ByRef TextElement As ITextElement) As Boolean
        Dim TextElementHasProperties As Boolean = False
        Dim pElement As IElement = TextElement
        Dim pSelriNexProps As IPropertySet
        If HasSelriNexProperties(pElement) Then
            Dim pElementProps As IElementProperties = pElement
            Dim pPropSet As IPropertySet = pElementProps.CustomProperty
            pSelriNexProps = pPropSet.GetProperty("SelriNexProperties")
            ' Errors from the lookups below are swallowed until On Error GoTo 0, so a missing key
            ' or a stored value that is not a property set leaves the result False instead of
            ' raising.
            On Error Resume Next
            Dim pSeriesTextProps As IPropertySet = pSelriNexProps.GetProperty("SeriesTextProperties")
            If TypeName(pSeriesTextProps) <> "Nothing" Then
                ' The lookup is repeated here, so the result is True only when the stored value is
                ' itself a property set.
                If TypeOf pSelriNexProps.GetProperty("SeriesTextProperties") Is IPropertySet Then
                    TextElementHasProperties = True
                End If
            End If
            On Error GoTo 0
        End If
        HasSeriesTextProperties = TextElementHasProperties
    End Function


    Private Function HasSelriNexProperties(ByRef pElement As IElement) As Boolean
        HasSelriNexProperties = False
        Dim pElementProps As IElementProperties = pElement

        ' An element with no custom property has no SelriNexProperties container at all.
        If IsNothing(pElementProps.CustomProperty) Then
            Exit Function
        End If

        Dim pHostPropSet As IPropertySet
        ' Only a property set can hold the SelriNexProperties entry; any other CustomProperty value
        ' gives False.
        If TypeOf pElementProps.CustomProperty Is IPropertySet Then
            pHostPropSet = pElementProps.CustomProperty
            ' This handler stays active until the On Error GoTo 0 after End If, so any failure in
            ' the lookup below just leaves the result False.
            On Error Resume Next
            Dim pSelriNexProps As IPropertySet = pHostPropSet.GetProperty("SelriNexProperties")
            If TypeName(pSelriNexProps) <> "Nothing" Then
                If TypeOf pHostPropSet.GetProperty("SelriNexProperties") Is IPropertySet Then

                    HasSelriNexProperties = True
                End If
            End If
        End If

        On Error GoTo 0
    End Function

    '----------------------------------------------------------------------------------------
    'FUNCTION: FindDataFrame
    'PURPOSE:Find a given DataFrame object by name, if it exists.
    'INPUT:pMxDoc     ArcGIS MxDocument
    '         sDataFrameName   Name of DataFrame
    'OUTPUT: return DataFrame if it  exists.  If not, return nothing.
    '----------------------------------------------------------------------------------------
    Public Function FindDataFrame(ByRef pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument, ByRef sDataFrameName As String) As ESRI.ArcGIS.Carto.IMapFrame
        Dim pMap As ESRI.ArcGIS.Carto.IMap
        Dim pFrameElement As ESRI.ArcGIS.Carto.IFrameElement
        Dim pGraphicsContainer As ESRI.ArcGIS.Carto.IGraphicsContainer
        Dim pMapFrame As ESRI.ArcGIS.Carto.IMapFrame

        pGraphicsContainer = pMxDoc.PageLayout
        ' FindMap returns Nothing when no map has this name.
        pMap = FindMap(pMxDoc, sDataFrameName)
        pFrameElement = pGraphicsContainer.FindFrame(pMap)
        pMapFrame = pFrameElement
        FindDataFrame = pMapFrame

    End Function


    '-----------------------------------------------------------------------------
    ' FUNCTION: FindElementByName
    ' PURPOSE: Find an ArcMap Element by its name
    ' INPUT:  pMxDoc    ArcMap Document
    '			sElementName    Name of the Element
    ' OUTPUT: Returns element if it exists, otherwise return nothing
    '-----------------------------------------------------------------------------

    Public Function FindElementByName(ByRef pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument, ByRef sElementName As String) As ESRI.ArcGIS.Carto.IElement
        Dim pGraphicsContainer As ESRI.ArcGIS.Carto.IGraphicsContainer
        Dim pElement As ESRI.ArcGIS.Carto.IElement
        Dim pElementProps As ESRI.ArcGIS.Carto.IElementProperties
        Dim qElement As ESRI.ArcGIS.Carto.IElement
        Dim pEnumItem As ESRI.ArcGIS.Carto.IElement
        Dim pEnumElement As ESRI.ArcGIS.Carto.IEnumElement
        Dim i As Object
        Dim bFound As Boolean

        pGraphicsContainer = pMxDoc.PageLayout
        pGraphicsContainer.Reset()
        pElement = pGraphicsContainer.Next
        bFound = False
        ' Loop through elements in the PageLayout.graphicsContainer collection
        While Not pElement Is Nothing
            pElementProps = pElement
            ' If element name matches, return it
            If pElementProps.Name = sElementName Then
                qElement = pElement
                bFound = True
                Exit While
            End If
            ' Only one level of children is searched; elements nested inside a child group are not
            ' reached.
            If TypeOf pElement Is ESRI.ArcGIS.Carto.IEnumElement Then
                pEnumElement = pElement
                pEnumElement.Reset()
                pEnumItem = pEnumElement.Next
                While Not pEnumItem Is Nothing
                    pElementProps = pEnumItem
                    If pElementProps.Name = sElementName Then
                        qElement = pEnumItem
                        bFound = True
                        Exit While
                    End If
                    pEnumItem = pEnumElement.Next
                End While
            ElseIf TypeOf pElement Is ESRI.ArcGIS.Carto.IGroupElement Then
                Dim pGrElement As IGroupElement
                Dim tempElement As IElement
                pGrElement = pElement
                For i = 0 To pGrElement.ElementCount - 1 Step 1
                    tempElement = pGrElement.Element(i)
                    pElementProps = tempElement
                    If pElementProps.Name = sElementName Then
                        qElement = tempElement
                        bFound = True
                        Exit For
                    End If
                Next
            End If
            ' The Exit While and Exit For above leave only the inner loop, so this check is what
            ' stops the outer scan once a child matches.
            If bFound Then Exit While
            pElement = pGraphicsContainer.Next

        End While

        FindElementByName = qElement
    End Function

    '-----------------------------------------------------------------------------
    ' FUNCTION: FindMap
    ' PURPOSE: Find a Map object with the given name in an ArcMap Document
    ' INPUT: pDoc   The ArcMap Document to search for map
    '          sFrameName  Name of map to find
    ' OUTPUT: Returns ESRI.ArcGIS.Carto.Map if found, otherwise return nothing
    '-----------------------------------------------------------------------------
    Public Function FindMap(ByRef pDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument, ByRef sFrameName As String) As ESRI.ArcGIS.Carto.IMap
        Dim pMap As ESRI.ArcGIS.Carto.IMap
        Dim i As Integer
        pMap = Nothing
        ' The first map with a matching name wins; Nothing is returned when none matches.
        For i = 0 To pDoc.Maps.Count - 1
            If pDoc.Maps.Item(i).Name = sFrameName Then
                pMap = pDoc.Maps.Item(i)
                Exit For
            End If
        Next

        FindMap = pMap
    End Function
    ' FUNCTION: FindLayer
    ' PURPOSE: Find a layer object with the given name in an ArcMap Document
    ' INPUT: sLayerName   Name of layer to find
    'pMap     The mapo the layer is in
    ' OUTPUT: Returns ESRI.ArcGIS.Carto.FeatureLayer if found, otherwise returnsNothing
    '-----------------------------------------------------------------------------
    Public Function FindLayer(ByRef sLayerName As String, ByRef pMap As ESRI.ArcGIS.Carto.IMap) As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim i As Short
        Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer

        For i = 0 To pMap.LayerCount - 1
            ' Only feature layers are matched; other layer types with the same name are skipped.
            If TypeOf pMap.Layer(i) Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                pFeatureLayer = pMap.Layer(i)
                ' UCase on both sides makes the match case-insensitive, so "Roads" finds "ROADS".
                If UCase(pFeatureLayer.Name) = UCase(sLayerName) Then
                    FindLayer = pFeatureLayer
                    Exit Function
                End If
            End If
        Next i
        FindLayer = Nothing
    End Function

    ' FUNCTION: NewSeriesTextProperties
    ' PURPOSE: Create and return a new property set with the default values for SeriesText properties
    ' INPUT: None
    ' OUTPUT: Returns IPropertySet, otherwise returns Nothing
    '-------------------------------------------------

    Public Function NewSeriesTextProperties() As IPropertySet
        ' These are the defaults for a new element. WrapLength is stored as a Short, the flags as
        ' Boolean and Version as an Integer, so readers must convert accordingly.
        Dim pProperties As IPropertySet
        pProperties = New PropertySet

        Dim sMapSeriesFrameName As String = "<None>"
        Dim sThematicSeriesFrameName As String = "<None>"
        Dim sSeriesTextString As String = "Page $$PAGE_NUMBER"
        Dim bHideText As Boolean = True
        Dim sSeriesIndexElementName As String = "<None>"
        Dim sTextSourceType As String = "Layout"
        Dim bWrapText As Boolean = False
        Dim iWrapLength As Short = 30
        Dim bCanDrawText As Boolean = False

        pProperties.SetProperty("MapSeriesFrameName", sMapSeriesFrameName)
        pProperties.SetProperty("ThematicSeriesFrameName", sThematicSeriesFrameName)

        'SeriesText, BookTitle, etc.
        pProperties.SetProperty("SeriesText", sSeriesTextString)
        pProperties.SetProperty("HideText", bHideText)
        pProperties.SetProperty("SeriesIndexElementName", sSeriesIndexElementName)
        pProperties.SetProperty("TextSourceType", sTextSourceType)
        pProperties.SetProperty("WrapText", bWrapText)
        pProperties.SetProperty("WrapLength", iWrapLength)
        pProperties.SetProperty("CanDrawText", bCanDrawText)
        pProperties.SetProperty("Version", 2)

        NewSeriesTextProperties = pProperties
    End Function

    ' FUNCTION: SetSeriesTextProperties
    ' PURPOSE: For a given TextElement, set the SeriesTextProperties from a given propertyset
    ' INPUT: TextElement
    '        Properties
    ' OUTPUT: Returns True when the properties have been set
    '-------------------------------------------------

    Public Function SetSeriesTextProperties(ByRef pTextElement As ESRI.ArcGIS.Carto.ITextElement, ByRef pProperties As ESRI.ArcGIS.esriSystem.IPropertySet) As Boolean
        Dim pElement As ESRI.ArcGIS.Carto.IElement
        pElement = pTextElement
        Dim pElementProps As ESRI.ArcGIS.Carto.IElementProperties
        pElementProps = pElement

        SetSeriesTextProperties = False

        Dim pHostPropSet As ESRI.ArcGIS.esriSystem.IPropertySet
        Dim pSelriNexProps As IPropertySet

        ' When the container is missing, a CustomProperty that is not a property set is replaced
        ' and its old value is lost. An existing property set is reused, so its other keys stay.
        If Not HasSelriNexProperties(pElement) Then
            If IsNothing(pElementProps.CustomProperty) Then
                pHostPropSet = New PropertySet
                pElementProps.CustomProperty = pHostPropSet
            ElseIf Not TypeOf pElementProps.CustomProperty Is IPropertySet Then
                pHostPropSet = New PropertySet
                pElementProps.CustomProperty = pHostPropSet
            Else
                pHostPropSet = pElementProps.CustomProperty
            End If

            pSelriNexProps = New PropertySet
            pHostPropSet.SetProperty("SelriNexProperties", pSelriNexProps)
        Else
            pHostPropSet = pElementProps.CustomProperty
            pSelriNexProps = pHostPropSet.GetProperty("SelriNexProperties")
        End If
        ' Overwrites any earlier SeriesTextProperties entry in the container.
        pSelriNexProps.SetProperty("SeriesTextProperties", pProperties)
        ' Reaching this line always returns True; failures surface as errors, not as False.
        SetSeriesTextProperties = True
    End Function

    ' FUNCTION: DeleteSeriesTextProperties
    ' PURPOSE: For a given TextElement, Delete the SeriesTextProperties from a given propertyset
    ' INPUT: TextElement
    ' OUTPUT: None
    '-------------------------------------------------
    Public Sub DeleteSeriesTextProperties(ByRef pTextElement As ESRI.ArcGIS.Carto.ITextElement)
        Dim pElement As ESRI.ArcGIS.Carto.IElement
        pElement = pTextElement
        Dim pElementProps As ESRI.ArcGIS.Carto.IElementProperties
        pElementProps = pElement

        ' Does nothing when there are no series text properties. Only the SeriesTextProperties
        ' entry is removed; the SelriNexProperties container stays, so HasSelriNexProperties is
        ' still True afterwards.
        If HasSeriesTextProperties(pTextElement) Then
            Dim pHostPropSet As IPropertySet
            pHostPropSet = pElementProps.CustomProperty
            Dim pSelriNexProps As IPropertySet
            pSelriNexProps = pHostPropSet.GetProperty("SelriNexProperties")
            pSelriNexProps.RemoveProperty("SeriesTextProperties")
        End If

    End Sub

    'Function that builds a dataframe name if it is not predetermined, such as when reading a layout title into a MapSeries structure
    Public Function MakeDataFrameName(ByRef pDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument, ByRef Name As String) As String
        Dim sUnique As String
        Dim n As Object

        ' A number is always appended, even when Name itself is free: "Map" gives "Map 1", or "Map
        ' 2" if "Map 1" is already taken.
        n = 1
        sUnique = Name & " " & n
        While Not FindMap(pDoc, sUnique) Is Nothing
            n = n + 1
            sUnique = Name & " " & n
        End While

        MakeDataFrameName = sUnique

    End Function


    '****************************************************************************************
    'Procedure:Function ParsePath(strPath As String, strPart As String) As String
    'Purpose:Function to return part of a file path
    'Input:String strPath, String strPart
    'Output:String representing the part of the file path specified by strPart.
    '----------------------------------------------------------------------------------------
    'This function will take a filename and return either the Filename, Path, Drive or Extension
    'depending on what the second parameter is set to.  The strPart parameter is one of the
    'strings FILE_ONLY, PATH_ONLY, DRIVE_ONLY or FILEEXT_ONLY.
    '****************************************************************************************
    Public Function ParsePath(ByRef strPath As String, ByRef strPart As String) As String
        Dim lngSlash As Integer
        Dim blnDot As Boolean
        Dim strResult As String
        ' InStrRev returns 0 when there is no backslash, so the whole string then counts as the
        ' file part.
        lngSlash = InStrRev(strPath, "\", -1)
        ' A dot counts only after the last backslash, so "C:\data.v1\plan" has no extension.
        ' Forward slashes are not treated as separators.
        blnDot = (InStrRev(strPath, ".", -1) > lngSlash)
        Select Case strPart
            'Filename only
            Case "FILE_ONLY"
                If blnDot = True Then
                    ' For "C:\maps\plan.mxd" this gives "plan.mxd"; without an extension the
                    ' result is empty.
                    strResult = Right(strPath, Len(strPath) - lngSlash)
                Else
                    strResult = ""
                End If
                'Path only
            Case "PATH_ONLY"
                If blnDot = True Then
                    ' Keeps the trailing backslash: "C:\maps\plan.mxd" gives "C:\maps\". Without
                    ' an extension the whole input is returned as the path.
                    strResult = Left(strPath, lngSlash)
                Else
                    strResult = strPath
                End If
                'Drive only
            Case "DRIVE_ONLY"
                ' Takes the first three characters whatever they are, e.g. "C:\" for
                ' "C:\maps\plan.mxd".
                strResult = Left(strPath, 3)
                'File extension only
            Case "FILEEXT_ONLY"
                If blnDot = True Then
                    ' At most three characters after the dot are kept: "plan.mxd" gives "mxd" and
                    ' "image.tiff" gives "tif".
                    strResult = Mid(strPath, InStrRev(strPath, ".", -1) + 1, 3)
                Else
                    strResult = ""
                End If
            ' Unrecognised part names return an empty string rather than raising.
            Case Else
                strResult = ""
        End Select
        ParsePath = strResult
    End Function


    '****************************************************************************************
    'Procedure:Function ExistsInProperties(pPropertySet As IPropertySet, pItem As Object) As Boolean
    'Purpose:Function to determine if the given object exists as either a key or a value in the
    '       given ESRI.ArcGIS.esriSystem.IPropertySet
    '        when returning from a function, always assume the function got an error
    '        unless explicity told otherwise
    ' inputs
    ' 	pPropertySet (IPropertySet)   propertyset to search
    ' 	 pItem (Object)   item to search for
    ' 	AsKey (Boolean)   If AsKey is set to True, then search in PropertieSet.GetAllProperties.Keys
    '                             (I.E. search for the item as a key).  If AsKey is set to False,
    '                             then search in PropertySet.GetAllProperties.Items.
    '                             (I.E. search for the item as a property value)
    'output
    '	Boolean   True if found, False if not found
    '----------------------------------------------------------------------------------------
    Public Function ExistsInProperties(ByRef pPropertySet As ESRI.ArcGIS.esriSystem.IPropertySet, ByRef pItem As Object, ByRef AsKey As Boolean) As Boolean
        ExistsInProperties = False
        Dim pKeys, pItems, n As Object

        ' Return properties and keys from a ESRI.ArcGIS.esriSystem.IPropertySet
        pPropertySet.GetAllProperties(pKeys, pItems)

        ' For each key/Item pair, compare each key or Item in ESRI.ArcGIS.esriSystem.IPropertySet
        'to the one being searched for
        For n = 0 To pPropertySet.Count - 1
            ' An empty property set gives False; the first equal key or value ends the search.
            If AsKey Then
                If pKeys(n) = pItem Then
                    'they are equal, no need to search further
                    ExistsInProperties = True
                    Exit For
                End If
            Else
                If pItems(n) = pItem Then
                    ExistsInProperties = True
                    Exit For
                End If
            End If
        Next
    End Function


    ' sort the given string and return
    Public Function SortDelimitedString(ByVal SortString As String, ByVal StringDelimiter As String) As String
        Dim newStrings As String() 'array of the delimited values
        Dim asInt As Boolean
        Dim m As Object
        Dim returnString As String
        SortDelimitedString = SortString
        ' sort the string
        If InStr(SortString, StringDelimiter, CompareMethod.Text) > 0 Then
            'we have multiple values
            newStrings = Split(SortString, StringDelimiter)
            ' This string order is the result unless every entry passes the integer test below.
            System.Array.Sort(newStrings) 'sort it

            ' check to make sure that what we are sorting is numeric and could be sorted as an integer
            asInt = True
            For m = newStrings.GetLowerBound(0) To newStrings.GetUpperBound(0)
                If IsNumeric(newStrings(m)) = False Then
                    asInt = False  'we already know it isn't an integer
                Else
                    ' if it is a numeric, then check to make sure that the string doesn't have a decimal or comma
                    ' and that it parses as an Integer: IsNumeric also takes "1E3" and numbers past the Int32 range
                    If InStr(1, newStrings(m), ".", CompareMethod.Text) > 0 Or InStr(1, newStrings(m), ",", CompareMethod.Text) > 0 Or Not Integer.TryParse(newStrings(m), 0) Then
                        asInt = False 'probably a decimal
                    End If
                End If
            Next

            'now build the sorted result string
            returnString = ""
            ' Numeric order differs from string order: "10;9;100" sorts to "9;10;100" here but to
            ' "10;100;9" as strings.
            If asInt = True Then
                'reserver space for the int array
                Dim intArray As Array
                intArray = System.Array.CreateInstance(GetType(System.Int32), newStrings.Length)

                'populate the array
                For m = newStrings.GetLowerBound(0) To newStrings.GetUpperBound(0)
                    ' Every entry passed Integer.TryParse above, so Integer.Parse does not throw.
                    intArray(m) = Integer.Parse(newStrings(m))
                Next

                'sort it
                System.Array.Sort(intArray)
                For m = intArray.GetLowerBound(0) To intArray.GetUpperBound(0)
                    If Len(returnString) <= 0 Then
                        returnString = intArray(m)
                    Else
                        returnString = returnString & StringDelimiter & CStr(intArray(m))
                    End If
                Next
            Else
                'process as strings the array we just sorted
                For m = newStrings.GetLowerBound(0) To newStrings.GetUpperBound(0)
                    ' Empty entries sort first and add no delimiter while the result is still
                    ' empty, so "b,,a" comes back as "a,b".
                    If Len(returnString) <= 0 Then
                        returnString = newStrings(m)
                    Else
                        returnString = returnString & StringDelimiter & newStrings(m)
                    End If
                Next
            End If

            SortDelimitedString = returnString
        End If

    End Function

#End Region

End Module
