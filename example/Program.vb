'*** THE START: PLAYS ARCMAP'S PART FOR THE SAMPLE DOCUMENT. WITH PAGE NUMBERS (1 2 5) IT DRAWS THOSE PAGES OF
'*** EVERY SERIES TEXT ELEMENT AS THE MAP BOOK WOULD; ELSE IT OPENS THE ELEMENT PROPERTIES WINDOW FOR THE NAMED
'*** (OR FIRST) SERIES TEXT ELEMENT AND PRINTS ITS TEXT WHEN THE WINDOW CLOSES.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ZalteVia

Module Program

    Function Main(ByVal args() As String) As Integer
        Dim pDocument As IMxDocument = SampleDocument.Open()
        Dim pSeriesTextElements As New List(Of ITextElement)
        Dim pManager As New ZalteViaManager
        Dim pElement As IElement
        pDocument.PageLayout.Reset()
        pElement = pDocument.PageLayout.Next
        While Not pElement Is Nothing
            If TypeOf pElement Is ITextElement AndAlso pManager.IsSeriesTextElement(pElement) Then pSeriesTextElements.Add(pElement)
            pElement = pDocument.PageLayout.Next
        End While

        If args.Length > 0 AndAlso args.All(Function(sArg) IsNumeric(sArg)) Then
            For Each pTextElement As ITextElement In pSeriesTextElements
                Dim pSeriesText As Object = CreateObject("ZalteVia.ZalteViaManager")
                pSeriesText.SetTextElement(pTextElement)
                For Each sPage As String In args
                    pSeriesText.SetTextToPageNumber(CInt(sPage))
                    Console.WriteLine(CType(pTextElement, IElementProperties).Name & ": " & pTextElement.Text)
                Next
            Next
            Return 0
        End If

        '*** AS AN INSTALLER WOULD, THEN AS ARCMAP DOES FOR THE SELECTED ELEMENT
        SeriesTextPropertyPage.RegisterFunction(GetType(SeriesTextPropertyPage))
        Dim pSelected As ITextElement = pSeriesTextElements.Find(Function(p) args.Length > 0 AndAlso CType(p, IElementProperties).Name = args(0))
        If pSelected Is Nothing Then pSelected = pSeriesTextElements(0)
        Dim pSelection As New SetClass
        pSelection.Add(pSelected)
        Application.Run(New ElementPropertiesWindow(pSelection))
        Console.WriteLine(CType(pSelected, IElementProperties).Name & ": " & pSelected.Text)
        Return 0
    End Function

End Module
