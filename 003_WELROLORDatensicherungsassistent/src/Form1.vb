' Builds a registry browser. On load, five top-level hives each get a root node, and their direct
' subkeys become child nodes that carry their key path in Tag. Clicking a node that has no
' children yet passes that Tag to a new clsRegistry through LoadKey. FillNode then adds the next
' level of subkeys and hands the same loaded key to FillListView, which lists its values. The tree
' is filled one level per click, and the Tag path string is the only link between a node and its
' registry key.
Imports WELROLOR.Registry

Imports System.Security.Principal

Public Class Form1

    ''' <summary>
    ''' Ladet eine Registry und befüllt den TreeView
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' One instance serves all five hives, and each block reads Name, Subkeys and getpath right
        ' after its own LoadKey call, so each block must stay directly after its own load.
        Dim oReg As New clsRegistry

        Dim oNewNode As TreeNode
        Dim oNode As TreeNode

        '' Registry vorbereiten
        oReg.LoadKey(clsRegistry.Registry.HKey_Classes_Root, "\")

        '' Knoten anlegen
        oNode = tvRegistry.Nodes.Add(oReg.Name)
        '' Alle Subkeys durchanen
        For Each oSubKey As String In oReg.Subkeys
            oNewNode = New TreeNode(oSubKey)
            ' This path is what LoadKey(Node) later hands back to clsRegistry when the node is
            ' clicked; the hive root nodes get no Tag.
            oNewNode.Tag = oReg.getpath & oSubKey
            oNode.Nodes.Add(oNewNode)
        Next

        '' Registry vorbereiten
        oReg.LoadKey(clsRegistry.Registry.HKey_Current_User, "\")

        '' Knoten anlegen
        oNode = tvRegistry.Nodes.Add(oReg.Name)
        '' Alle Subkeys durchanen
        For Each oSubKey As String In oReg.Subkeys
            oNewNode = New TreeNode(oSubKey)
            oNewNode.Tag = oReg.getpath & oSubKey
            oNode.Nodes.Add(oNewNode)
        Next

        '' Registry vorbereiten
        oReg.LoadKey(clsRegistry.Registry.HKey_Local_Maschine, "\")

        '' Knoten anlegen
        oNode = tvRegistry.Nodes.Add(oReg.Name)
        '' Alle Subkeys durchanen
        For Each oSubKey As String In oReg.Subkeys
            oNewNode = New TreeNode(oSubKey)
            oNewNode.Tag = oReg.getpath & oSubKey
            oNode.Nodes.Add(oNewNode)
        Next

        '' Registry vorbereiten
        oReg.LoadKey(clsRegistry.Registry.HKey_Users, "\")

        '' Knoten anlegen
        oNode = tvRegistry.Nodes.Add(oReg.Name)
        '' Alle Subkeys durchanen
        For Each oSubKey As String In oReg.Subkeys
            oNewNode = New TreeNode(oSubKey)
            oNewNode.Tag = oReg.getpath & oSubKey
            oNode.Nodes.Add(oNewNode)
        Next

        '' Registry vorbereiten
        oReg.LoadKey(clsRegistry.Registry.HKey_Current_Config, "\")

        '' Knoten anlegen
        oNode = tvRegistry.Nodes.Add(oReg.Name)
        '' Alle Subkeys durchanen
        For Each oSubKey As String In oReg.Subkeys
            oNewNode = New TreeNode(oSubKey)
            oNewNode.Tag = oReg.getpath & oSubKey
            oNode.Nodes.Add(oNewNode)
        Next

    End Sub

    Private Sub BeendenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles BeendenToolStripMenuItem.Click
        Me.Close()
    End Sub

#Region "Treeview"

    Private Sub tvRegistry_AfterSelect(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles tvRegistry.AfterSelect

    End Sub

    ''' <summary>
    ''' Only a node with zero children is loaded, so an already loaded node is not read again and
    ''' its value list is not refreshed. A key with no subkeys stays childless and is read again on
    ''' every click.
    ''' </summary>
    Private Sub tvRegistry_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tvRegistry.MouseUp
        '' Unterschlüssel dazuladen
        If tvRegistry.HitTest(e.X, e.Y).Node IsNot Nothing AndAlso tvRegistry.HitTest(e.X, e.Y).Node.Nodes.Count = 0 Then
            LoadKey(tvRegistry.HitTest(e.X, e.Y).Node)
        End If
    End Sub

    Private Sub LoadKey(Node As TreeNode)

        '' Einträge aus Registry laden
        If Node IsNot Nothing Then

            '' Registry vorbereiten
            Dim oReg As New clsRegistry

            ' Nodes without a Tag, such as the hive roots added in Form1_Load, are skipped here.
            If Node.Tag IsNot Nothing AndAlso Not Node.Tag = "" Then
                ' Nothing is added when LoadKey reports failure, so the node stays empty and a
                ' later click tries again.
                If oReg.LoadKey(Node.Tag) Then
                    FillNode(Node, oReg)
                End If
            End If
        End If


    End Sub

    Private Sub FillNode(node As TreeNode, registrykey As clsRegistry)
        '' Eintrage den in der Registry enthaltenen Unterschlüssel in Treenode schreiben
        '' Einträge aus Registry laden
        If node IsNot Nothing AndAlso registrykey IsNot Nothing Then

            For Each oSubKey As String In registrykey.Subkeys
                Dim oNewNode As New TreeNode(oSubKey)

                ' Joins path and name with one backslash: a path "Software" and subkey "Classes"
                ' give "Software\Classes", while a path already ending in "\" is used as it is.
                If Not registrykey.getpath.EndsWith("\") Then
                    oSubKey = "\" & oSubKey
                End If
                oNewNode.Tag = registrykey.getpath & oSubKey
                node.Nodes.Add(oNewNode)
            Next
            ' The key passed here is the one just loaded, so the list shows the values of the node
            ' that was just expanded.
            FillListView(node, registrykey)
        End If
    End Sub

    Private Sub FillListView(node As TreeNode, registrykey As clsRegistry)
        '' Listview leeren
        lstView.Items.Clear()
        ' Items and groups are cleared first, so the view only ever shows one key's values.
        lstView.Groups.Clear()

        '' Prüfen, ob Parameter vorhanden
        If node IsNot Nothing Then
            If node IsNot Nothing AndAlso registrykey IsNot Nothing Then
                Dim olvgroup As ListViewGroup

                olvgroup = New ListViewGroup(node.Text, HorizontalAlignment.Left)
                olvgroup.Header = node.Text
                olvgroup.Name = node.Text
                lstView.Groups.Add(olvgroup)

                lstView.View = View.List
                lstView.Columns.Add("Schlüssel", 100, HorizontalAlignment.Left)
                lstView.Columns.Add("Value", 100, HorizontalAlignment.Left)

                '' Alle Einträge in Listview übertragen
                For Each oName As String In registrykey.Values
                    Dim olvi As ListViewItem = New ListViewItem(oName)
                    olvi.SubItems.Add("Schlüssel")
                    olvi.SubItems.Add("Value")
                    olvi.Tag = registrykey.Name
                    ' This replaces the name given to the constructor, so an entry named "Version"
                    ' with value 2 shows as "Version 2".
                    olvi.Text = oName & " " & registrykey.Value(oName)
                    olvi.Group = olvgroup
                    lstView.Items.Add(olvi)
                Next

            End If
        End If
    End Sub

#End Region

#Region "Backuplaufwerk"

#End Region

End Class
