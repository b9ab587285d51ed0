'*** ARCMAP'S ELEMENT PROPERTIES WINDOW: A TAB FOR EACH PAGE OF THE ELEMENT PROPERTY PAGES CATEGORY THAT APPLIES
'*** TO THE SELECTION; OK APPLIES AND CLOSES, CANCEL CLOSES, APPLY APPLIES. CLOSING DEACTIVATES THE PAGES.
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework

''' <summary>
''' The pages that applied, in tab order; each later gets Apply, Cancel and Deactivate.
''' </summary>
Public Class ElementPropertiesWindow
    Inherits Form
    Implements IComPropertyPageSite
    Private m_pPages As New List(Of IComPropertyPage)
    Private tabPages As New TabControl With {.Dock = DockStyle.Fill}
    Private pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
    Private WithEvents cmdApply As New Button With {.Name = "cmdApply", .Text = "Apply", .Enabled = False}
    Private WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "Cancel"}
    Private WithEvents cmdOK As New Button With {.Name = "cmdOK", .Text = "OK"}

    Public Sub New(ByVal pSelection As ISet)
        Text = "Properties"
        For Each sKey As String In ElementPropertyPages.Keys
            ' A key like HKEY_CLASSES_ROOT\CLSID\{guid} is cut from its first brace, which Guid
            ' parses; a key without a brace, or a GUID that no loaded type carries, throws here.
            Dim pPage As IComPropertyPage = Activator.CreateInstance(FindClass(New Guid(sKey.Substring(sKey.IndexOf("{"c)))))
            If pPage.Applies(pSelection) Then
                pPage.SetObjects(pSelection)
                pPage.PageSite = Me
                Dim pTab As New TabPage(pPage.Title)
                ' Activate returns a window handle, which Control.FromHandle maps back only to a
                ' Windows Forms control of this process, else Nothing.
                pTab.Controls.Add(Control.FromHandle(New IntPtr(pPage.Activate())))
                tabPages.TabPages.Add(pTab)
                m_pPages.Add(pPage)
                ' The window only grows: pages of 300×200 and 250×260 need at least 316×270, with
                ' room for tab borders, tabs and buttons.
                ClientSize = New Size(Math.Max(ClientSize.Width, pPage.Width + 16), Math.Max(ClientSize.Height, pPage.Height + 70))
            End If
        Next
        ' Right-to-left flow puts Apply at the right edge and OK at the left.
        pnlButtons.Controls.AddRange(New Control() {cmdApply, cmdCancel, cmdOK})
        Controls.AddRange(New Control() {tabPages, pnlButtons})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    '*** NO COM HERE: THE PAGE'S CLASS IS THE LOADED CLASS WHOSE GUID IS THE CLSID IN ITS KEY
    Private Shared Function FindClass(ByVal pClsid As Guid) As Type
        For Each pAssembly As Assembly In AppDomain.CurrentDomain.GetAssemblies()
            Try
                ' Assemblies whose types cannot all load are skipped; otherwise the first match in
                ' load order wins.
                For Each pType As Type In pAssembly.GetTypes()
                    If pType.GUID = pClsid Then Return pType
                Next
            Catch ex As ReflectionTypeLoadException
            End Try
        Next
        Return Nothing
    End Function

    Public Sub PageChanged() Implements IComPropertyPageSite.PageChanged
        ' Pages call this through their site; after each report, Apply is enabled only if some
        ' page is dirty.
        cmdApply.Enabled = m_pPages.Exists(Function(pPage) pPage.IsPageDirty)
    End Sub

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApply.Click
        m_pPages.ForEach(Sub(pPage) pPage.Apply())
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        m_pPages.ForEach(Sub(pPage) pPage.Apply())
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Close()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' Any close but OK leaves DialogResult other than OK, so the pages cancel; all of them are
        ' deactivated either way.
        If DialogResult <> DialogResult.OK Then m_pPages.ForEach(Sub(pPage) pPage.Cancel())
        m_pPages.ForEach(Sub(pPage) pPage.Deactivate())
        MyBase.OnFormClosed(e)
    End Sub

End Class
