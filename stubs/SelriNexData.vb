'*** PART OF THE MAP BOOK REPLACEMENTS (MLCMapSeries, MLCThemes, MLCSeriesIndex): THE MAP BOOK KEEPS ITS
'*** DATA WHERE THE CODE KEEPS ITS OWN, IN AN ELEMENT'S CustomProperty PROPERTY SET UNDER "SelriNexProperties".
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem

Friend Module SelriNexData

    '*** THE ELEMENT'S PROPERTY SET OF THAT NAME, OR NOTHING WHEN THE ELEMENT HAS NONE
    Friend Function GetSelriNexProperties(ByVal pElement As Object, ByVal sName As String) As IPropertySet
        Try
            Dim pElementProperties As IElementProperties = pElement
            Dim pPropertySet As IPropertySet = pElementProperties.CustomProperty
            Dim pSelriNexProperties As IPropertySet = pPropertySet.GetProperty("SelriNexProperties")
            Return pSelriNexProperties.GetProperty(sName)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Module
