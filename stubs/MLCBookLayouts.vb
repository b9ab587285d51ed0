'*** REPLACEMENT FOR THE MAP BOOK'S MLCBookLayouts LIBRARY, WHICH CAN'T BE HAD: THE OPEN DOCUMENT'S BOOKS AS
'*** THE MAP BOOK HOLDS THEM IN MEMORY. A BOOK HAS SECTIONS, A SECTION HAS PAGES, AND EACH PAGE IS A TEMPLATE
'*** KEY AND THAT TEMPLATE'S PAGE NUMBER ("key$page"). COUNTS AND STARTING PAGES ARE COMPUTED FROM THE BOOK;
'*** AN UNKNOWN KEY GIVES "", 0 OR AN EMPTY COLLECTION.
Namespace MLCBookLayouts

    Public Class MLCBookLayoutManager
        Private Shared s_pBookNames As New Dictionary(Of String, String)
        Private Shared s_pTemplateNames As New Dictionary(Of String, String)
        Private Shared s_pSectionNames As New Dictionary(Of String, String)
        Private Shared s_pSectionBooks As New Dictionary(Of String, String)
        Private Shared s_pSectionPages As New Dictionary(Of String, List(Of String))

        '*** LOADING THE BOOK: ADDING A SECTION AGAIN STARTS IT EMPTY
        Public Shared Sub AddBook(ByVal sBookKey As String, ByVal sBookName As String)
            s_pBookNames(sBookKey) = sBookName
        End Sub

        Public Shared Sub AddTemplate(ByVal sTemplateKey As String, ByVal sTemplateName As String)
            s_pTemplateNames(sTemplateKey) = sTemplateName
        End Sub

        Public Shared Sub AddSection(ByVal sBookKey As String, ByVal sSectionKey As String, ByVal sSectionName As String)
            s_pSectionNames(sSectionKey) = sSectionName
            s_pSectionBooks(sSectionKey) = sBookKey
            s_pSectionPages(sSectionKey) = New List(Of String)
        End Sub

        Public Shared Sub AddSectionPage(ByVal sSectionKey As String, ByVal sTemplateKey As String, ByVal lTemplatePage As Integer)
            s_pSectionPages(sSectionKey).Add(sTemplateKey & "$" & lTemplatePage)
        End Sub

        '*** THE FIRST SECTION WITH A PAGE OF THE TEMPLATE
        Public Function ParentSectionKey(ByVal sTemplateKey As String) As String
            For Each sSectionKey As String In s_pSectionPages.Keys
                If s_pSectionPages(sSectionKey).Exists(Function(sPage) TemplateOf(sPage) = sTemplateKey) Then Return sSectionKey
            Next
            Return ""
        End Function

        Public Function ParentBookKey(ByVal sSectionKey As String) As String
            Return Lookup(s_pSectionBooks, sSectionKey)
        End Function

        Public Function SectionName(ByVal sSectionKey As String) As String
            Return Lookup(s_pSectionNames, sSectionKey)
        End Function

        Public Function BookName(ByVal sBookKey As String) As String
            Return Lookup(s_pBookNames, sBookKey)
        End Function

        Public Function TemplateName(ByVal sTemplateKey As String) As String
            Return Lookup(s_pTemplateNames, sTemplateKey)
        End Function

        Public Function SectionPageTemplateKeys(ByVal sSectionKey As String) As Collection
            Dim oColPages As New Collection
            For Each sPage As String In SectionPages(sSectionKey)
                oColPages.Add(sPage)
            Next
            Return oColPages
        End Function

        '*** THE PAGES OF THE TEMPLATE IN ALL SECTIONS
        Public Function TemplatePageCount(ByVal sTemplateKey As String) As Integer
            Return s_pSectionPages.Values.Sum(Function(pPages) pPages.Where(Function(sPage) TemplateOf(sPage) = sTemplateKey).Count())
        End Function

        Public Function SectionPageCount(ByVal sSectionKey As String) As Integer
            Return SectionPages(sSectionKey).Count
        End Function

        Public Function BookPageCount(ByVal sBookKey As String) As Integer
            Return BookSections(sBookKey).Sum(Function(sSectionKey) SectionPageCount(sSectionKey))
        End Function

        '*** 1 FOR THE BOOK'S FIRST SECTION, THEN AFTER THE PAGES OF THE SECTIONS BEFORE IT; 0 FOR AN UNKNOWN SECTION
        Public Function SectionStartingPageNumber(ByVal sSectionKey As String) As Integer
            If Not s_pSectionBooks.ContainsKey(sSectionKey) Then Return 0
            Return 1 + BookSections(s_pSectionBooks(sSectionKey)).TakeWhile(Function(sKey) sKey <> sSectionKey).Sum(Function(sKey) SectionPageCount(sKey))
        End Function

        Private Shared Function BookSections(ByVal sBookKey As String) As IEnumerable(Of String)
            Return s_pSectionBooks.Keys.Where(Function(sSectionKey) s_pSectionBooks(sSectionKey) = sBookKey)
        End Function

        Private Shared Function SectionPages(ByVal sSectionKey As String) As List(Of String)
            If Not s_pSectionPages.ContainsKey(sSectionKey) Then Return New List(Of String)
            Return s_pSectionPages(sSectionKey)
        End Function

        Private Shared Function TemplateOf(ByVal sPage As String) As String
            Return Split(sPage, "$")(0)
        End Function

        Private Shared Function Lookup(ByVal pNames As Dictionary(Of String, String), ByVal sKey As String) As String
            If Not pNames.ContainsKey(sKey) Then Return ""
            Return pNames(sKey)
        End Function
    End Class

End Namespace
