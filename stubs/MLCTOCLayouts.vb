'*** REPLACEMENT FOR THE MAP BOOK'S MLCTOCLayouts LIBRARY, WHICH CAN'T BE HAD: THE ACTIVE LAYOUT OF THE OPEN
'*** DOCUMENT'S TABLE OF CONTENTS, AS THE MAP BOOK HOLDS IT IN MEMORY.
Namespace MLCTOCLayouts

    Public Class MLCTOCLayoutsManager
        Private Shared s_sActiveKey As String = ""
        Private Shared s_sActiveName As String = ""
        Private Shared s_sActiveType As String = ""

        '*** THE MAP BOOK MAKES A LAYOUT ACTIVE: ITS KEY, NAME AND TYPE ("SectionTemplate" OR "SeriesLayout")
        Public Shared Sub Activate(ByVal sKey As String, ByVal sName As String, ByVal sType As String)
            s_sActiveKey = sKey
            s_sActiveName = sName
            s_sActiveType = sType
        End Sub

        Public ReadOnly Property ActiveKey() As String
            Get
                Return s_sActiveKey
            End Get
        End Property

        Public ReadOnly Property ActiveName() As String
            Get
                Return s_sActiveName
            End Get
        End Property

        Public ReadOnly Property ActiveType() As String
            Get
                Return s_sActiveType
            End Get
        End Property
    End Class

End Namespace
