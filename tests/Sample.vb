'*** HELPERS: THE EXAMPLE'S SAMPLE DOCUMENT, ITS ELEMENTS AND THEIR PROPERTIES, THE ERRORS THAT THE EXCEPTION
'*** HANDLER REPORTS, AND THE EXAMPLE'S ELEMENT PROPERTIES WINDOW WITH THE PAGE IN IT.
Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ZalteViaExample

'*** THE SAMPLE DOCUMENT IS THE RUNNING APPLICATION'S, SO THE TESTS RUN ONE AT A TIME
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Module Sample

    Function Element(ByVal pDocument As IMxDocument, ByVal sName As String) As IElement
        Dim pElement As IElement
        pDocument.PageLayout.Reset()
        pElement = pDocument.PageLayout.Next
        While Not CType(pElement, IElementProperties).Name = sName
            pElement = pDocument.PageLayout.Next
        End While
        Return pElement
    End Function

    Function SelriNex(ByVal pElement As IElement, ByVal sName As String) As IPropertySet
        Return CType(CType(pElement, IElementProperties).CustomProperty, IPropertySet).GetProperty("SelriNexProperties").GetProperty(sName)
    End Function

    '*** THE NAMED PROPERTIES' VALUES, JOINED WITH "|"
    Function Joined(ByVal pProperties As IPropertySet, ByVal ParamArray sNames() As String) As String
        Return String.Join("|", sNames.Select(Function(sName) pProperties.GetProperty(sName)))
    End Function

    '*** THE TEXT THAT THE MAP BOOK DRAWS FOR THE PAGE
    Function Draw(ByVal pElement As IElement, ByVal lPage As Integer) As String
        Dim pManager As New ZalteViaManager
        pManager.SetTextElement(pElement)
        pManager.SetTextToPageNumber(lPage)
        Return CType(pElement, ITextElement).Text
    End Function

    '*** WHAT THE EXCEPTION HANDLER REPORTS WHILE THE ACTION RUNS
    Function Errors(ByVal pAction As Action) As String
        Dim pOldError As TextWriter = Console.Error
        Dim pError As New StringWriter
        Console.SetError(pError)
        Try
            pAction()
        Finally
            Console.SetError(pOldError)
        End Try
        Return pError.ToString()
    End Function

    '*** THE HOST'S WINDOW FOR THE SELECTED ELEMENT, SHOWN
    Function OpenWindow(ByVal pElement As IElement) As ElementPropertiesWindow
        SeriesTextPropertyPage.RegisterFunction(GetType(SeriesTextPropertyPage))
        Dim pSelection As New SetClass
        pSelection.Add(pElement)
        Dim pWindow As New ElementPropertiesWindow(pSelection)
        pWindow.Show()
        Return pWindow
    End Function

    Function Page(ByVal pWindow As Form) As SeriesTextPropertyPage
        Return pWindow.Controls.Find("SeriesTextPropertyPage", True)(0)
    End Function

    Function Button(ByVal pWindow As Form, ByVal sName As String) As Button
        Return pWindow.Controls.Find(sName, True)(0)
    End Function

    '*** THE NEXT MODAL DIALOG THAT OPENS IS HANDED TO pAnswer, WHICH CLOSES IT
    Function WhenDialogOpens(ByVal pAnswer As Action(Of Form)) As Timer
        Dim pTimer As New Timer With {.Interval = 50}
        AddHandler pTimer.Tick, Sub()
                                    Dim pDialog As Form = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(f) f.Modal)
                                    If pDialog Is Nothing Then Return
                                    pTimer.Stop()
                                    pAnswer(pDialog)
                                End Sub
        pTimer.Start()
        Return pTimer
    End Function

    '*** RAISES A PROTECTED EVENT METHOD (OnClick, OnKeyPress, OnMouseClick) AS A USER'S CLICK OR KEY WOULD
    Sub Raise(ByVal pControl As Control, ByVal sMethod As String, ByVal pArgs As EventArgs)
        GetType(Control).GetMethod(sMethod, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(pControl, {pArgs})
    End Sub

End Module
