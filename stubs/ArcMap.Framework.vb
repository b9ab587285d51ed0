'*** STAND-IN FOR ARCMAP (ArcObjects Framework), WHICH CAN'T BE HAD: AppRef STANDS FOR THE RUNNING
'*** APPLICATION AND THE DOCUMENT IT HAS OPEN; THE PROPERTY PAGE INTERFACES ARE THE ONES THE HOST CALLS.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Framework

    Public Interface IApplication
        ReadOnly Property Document() As IMxDocument
        ReadOnly Property Templates() As ITemplates
    End Interface

    Public Interface ITemplates
        ReadOnly Property Count() As Integer
        ReadOnly Property Item(ByVal Index As Integer) As String
    End Interface

    <ProgId("esriFramework.AppRef")> _
    Public Class AppRef
        Implements IApplication, ITemplates
        Private Shared s_pDocument As IMxDocument
        Private Shared s_sTemplates As String() = {}

        '*** THE HOST OPENS A DOCUMENT: THE TEMPLATES IT IS BASED ON, ITS OWN PATH LAST
        Public Shared Sub OpenDocument(ByVal pDocument As IMxDocument, ByVal ParamArray Templates() As String)
            ' Shared fields make every AppRef see this document; the library's AppRef has no such
            ' method and reaches the running application instead.
            s_pDocument = pDocument
            s_sTemplates = Templates
        End Sub

        Public ReadOnly Property Document() As IMxDocument Implements IApplication.Document
            Get
                Return s_pDocument
            End Get
        End Property

        Public ReadOnly Property Templates() As ITemplates Implements IApplication.Templates
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Count() As Integer Implements ITemplates.Count
            Get
                Return s_sTemplates.Length
            End Get
        End Property

        Public ReadOnly Property Item(ByVal Index As Integer) As String Implements ITemplates.Item
            Get
                Return s_sTemplates(Index)
            End Get
        End Property
    End Class

    Public Interface IComPropertyPageSite
        Sub PageChanged()
    End Interface

    Public Interface IComPropertyPage
        ReadOnly Property Height() As Integer
        ReadOnly Property Width() As Integer
        ReadOnly Property HelpContextID(ByVal controlID As Integer) As Integer
        ReadOnly Property HelpFile() As String
        ReadOnly Property IsPageDirty() As Boolean
        WriteOnly Property PageSite() As IComPropertyPageSite
        Property Priority() As Integer
        Property Title() As String
        Function Activate() As Integer
        Function Applies(ByVal objects As ISet) As Boolean
        Sub Apply()
        Sub Cancel()
        Sub Deactivate()
        Sub Hide()
        Sub Show()
        Sub SetObjects(ByVal objects As ISet)
    End Interface

End Namespace
