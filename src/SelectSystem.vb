Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services

''' <summary>
''' Dialog to choose a system of the model: the tree holds the plant's root and the systems that
''' support one of the interfaces of the SystemInterfaceList parameter. PathToSystem is the
''' chosen system's path of names; its system is selected again when the dialog opens.
''' </summary>
Public Class SelectSystem
  Inherits Form

  Private WithEvents trvSystems As New TreeView
  Private WithEvents btnOK As New Button
  Private btnCancel As New Button

  Public Property PathToSystem As String = ""
  Public Property SystemObject As BusinessObject = Nothing

  Public Sub New()
    Text = "Select System"
    ClientSize = New Size(400, 450)
    StartPosition = FormStartPosition.CenterParent
    trvSystems.SetBounds(8, 8, 384, 398)
    trvSystems.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
    trvSystems.HideSelection = False
    btnOK.SetBounds(8, 414, 90, 28)
    btnOK.Text = "OK"
    btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
    btnCancel.SetBounds(302, 414, 90, 28)
    btnCancel.Text = "Cancel"
    btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
    btnCancel.DialogResult = DialogResult.Cancel
    Controls.AddRange(New Control() {trvSystems, btnOK, btnCancel})
    AcceptButton = btnOK
    CancelButton = btnCancel
  End Sub

  Private Sub SelectSystem_Load(sender As Object, e As EventArgs) Handles Me.Load
    trvSystems.Nodes.Clear()
    Dim oRoot As BusinessObject = MiddleServiceProvider.SiteMgr.ActiveSite.ActivePlant.PlantModel.RootSystem
    If oRoot Is Nothing Then Exit Sub
    Dim asInterfaces() As String = gParameters.SystemInterface.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
    Dim oRootNode As TreeNode = trvSystems.Nodes.Add(oRoot.ToString)
    oRootNode.Tag = oRoot
    AddChildren(oRoot, oRootNode, asInterfaces)
    oRootNode.Expand()
    trvSystems.SelectedNode = FindPath(trvSystems.Nodes, PathToSystem)
  End Sub

  ''' <summary>
  ''' A system that supports none of the interfaces is not shown, but its systems are, under the
  ''' nearest shown one.
  ''' </summary>
  Private Sub AddChildren(ByVal oParent As BusinessObject, ByVal oNode As TreeNode, ByVal asInterfaces() As String)
    Dim oSys As ISystem = TryCast(oParent, ISystem)
    If oSys Is Nothing Then Exit Sub
    For Each oChild As BusinessObject In oSys.SystemChildren.OrderBy(Function(o) o.ToString)
      If Not TypeOf oChild Is ISystem Then Continue For
      Dim oChildNode As TreeNode = oNode
      If asInterfaces.Any(Function(s) oChild.SupportsInterface(s.Trim)) Then
        oChildNode = oNode.Nodes.Add(oChild.ToString)
        oChildNode.Tag = oChild
      End If
      AddChildren(oChild, oChildNode, asInterfaces)
    Next
  End Sub

  Private Function FindPath(ByVal oNodes As TreeNodeCollection, ByVal sPath As String) As TreeNode
    For Each oNode As TreeNode In oNodes
      If oNode.FullPath = sPath Then Return oNode
      Dim oFound As TreeNode = FindPath(oNode.Nodes, sPath)
      If oFound IsNot Nothing Then Return oFound
    Next
    Return Nothing
  End Function

  Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
    If trvSystems.SelectedNode Is Nothing Then Exit Sub
    SystemObject = trvSystems.SelectedNode.Tag
    PathToSystem = trvSystems.SelectedNode.FullPath
    DialogResult = DialogResult.OK
  End Sub

  Private Sub trvSystems_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles trvSystems.NodeMouseDoubleClick
    trvSystems.SelectedNode = e.Node
    btnOK.PerformClick()
  End Sub
End Class
