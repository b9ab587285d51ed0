'*** REPLACEMENT FOR THE MAP BOOK'S MLCThemes LIBRARY, WHICH CAN'T BE HAD. A MAP FRAME IS A THEMATIC SERIES
'*** FRAME WHEN IT HOLDS "ThematicSeriesProperties", WHOSE "Themes" ARE PROPERTY SETS IN PAGE ORDER, EACH
'*** WITH AN ID, A Name AND CustomText1 TO CustomText4.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem

Namespace MLCThemes

    Public Class MLCThematicSeriesManager
        Private m_pThemes As IPropertySet() = {}

        Public Sub Reset()
            m_pThemes = New IPropertySet() {}
        End Sub

        Public Function IsThematicSeriesFrame(ByVal pMapFrame As IMapFrame) As Boolean
            Return Not GetSelriNexProperties(pMapFrame, "ThematicSeriesProperties") Is Nothing
        End Function

        '*** FALSE FOR A FRAME WITH NO THEMES
        Public Function CanDrawThemes(ByVal pMapFrame As IMapFrame) As Boolean
            Return Themes(pMapFrame).Length > 0
        End Function

        Public Sub SetMapFrame(ByVal pMapFrame As IMapFrame)
            m_pThemes = Themes(pMapFrame)
        End Sub

        '*** THE ID OF THE PAGE'S THEME; -1 FOR A PAGE WITH NO THEME
        Public Function ThemeID(ByVal PageNumber As Integer) As Integer
            If PageNumber < 1 Or PageNumber > m_pThemes.Length Then Return -1
            Return m_pThemes(PageNumber - 1).GetProperty("ID")
        End Function

        Public Function ThemeName(ByVal ThemeID As Integer) As String
            Return ThemeValue("Name", ThemeID)
        End Function

        Public Function CustomTextByID(ByVal CustomTextName As String, ByVal ThemeID As Integer) As String
            Return ThemeValue(CustomTextName, ThemeID)
        End Function

        '*** "" WHEN NO THEME HAS THE ID
        Private Function ThemeValue(ByVal sName As String, ByVal lThemeID As Integer) As String
            For Each pTheme As IPropertySet In m_pThemes
                If pTheme.GetProperty("ID") = lThemeID Then Return pTheme.GetProperty(sName)
            Next
            Return ""
        End Function

        Private Function Themes(ByVal pMapFrame As IMapFrame) As IPropertySet()
            Dim pProperties As IPropertySet = GetSelriNexProperties(pMapFrame, "ThematicSeriesProperties")
            If pProperties Is Nothing Then Return New IPropertySet() {}
            Return pProperties.GetProperty("Themes")
        End Function
    End Class

End Namespace
