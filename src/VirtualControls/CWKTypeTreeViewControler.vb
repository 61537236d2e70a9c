' Tree view controller that adds work-type rows to the tree after the base class has loaded its
' own nodes. It uses the work-type table as its main table. When a node is selected, it publishes
' that node's shop and position IDs as application services.
Option Strict Off
Option Explicit On

Imports lbDataAccessHelper.lbnDragTree
Namespace VirtualControls
Public Class CWKTypeTreeViewControler
    Inherits CShopTreeViewControler

    Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal oTreeView As TreeView)
        MyBase.New(oApp, oTreeView)
        m_WKTypeTbl = New HumanResources.CWKTypeTbl(oApp, True)
    End Sub

    Private m_WKTypeTbl As HumanResources.CWKTypeTbl

    Protected Overloads Overrides Sub OnLoadTreeView()
        MyBase.OnLoadTreeView()
        With m_WKTypeTbl
            .LoadFromTable()
            Dim i As Integer
            With TreeViewManager
                For i = 0 To m_WKTypeTbl.Rows.UBound
                    .AddNode(m_WKTypeTbl.Rows(i))
                Next
            End With
        End With
    End Sub

    Protected Overloads Overrides ReadOnly Property MainTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        Get
            Return m_WKTypeTbl
        End Get
    End Property

    Protected Overrides Sub OnTreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        If Not e.Node Is Nothing Then
            ' The node name is split at "_": the left part is published as the shop ID and the
            ' right part as the position ID.
            Dim oShopID As String = lbDataAccessHelper.mdlFuncs.LeftString(e.Node.Name, "_")
            Dim oPosiID As String = lbDataAccessHelper.mdlFuncs.RightString(e.Node.Name, "_")

            App.AppService("SelectedShopID") = oShopID
            App.AppService("SelectedPosiID") = oPosiID
        Else
            ' With no node selected, the shop ID falls back to "0" and the position ID to empty.
            App.AppService("SelectedShopID") = "0"
            App.AppService("SelectedPosiID") = ""
        End If
    End Sub
End Class

End Namespace
