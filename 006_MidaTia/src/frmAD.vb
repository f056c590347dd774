Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Threading
Imports System.DirectoryServices.AccountManagement

Public Class frmAD
    Private msDomainController As String
    Private msSelectedContainerPath As String
    Private msUsername As String
    Private msPassword As String
    Private msDomainName As String


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' OKBtn_Click also handles btnOK.Click, so both handlers run on the same click. Without a
    ''' selected container and group this one leaves the account as it was.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If tvAD.SelectedNode Is Nothing OrElse lstAD.SelectedItem Is Nothing Then Exit Sub
        GetNetBiosDomainName()
        ' The account is built as NetBIOS name, backslash, group name, e.g. "CORP\Report Readers";
        ' GetNetBiosDomainName must run first because it overwrites msDomainName.
        gsSRSReaderAccount = msDomainName + "\" + lstAD.SelectedItem
        frmMain.txtSrsReader.Text = gsSRSReaderAccount
        frmMain.Refresh()

        ' Hiding instead of closing keeps this instance and its loaded tree for the next time it
        ' is shown.
        Me.Hide()
    End Sub

    Private Sub GetNetBiosDomainName()

        Dim sRootDomainDn As String = String.Empty

        Dim itemEntry As New DirectoryEntry("LDAP://RootDSE")
        sRootDomainDn = itemEntry.Properties("configurationNamingContext")(0).ToString()
        itemEntry.Dispose()

        Dim itemEntryConfig As New DirectoryEntry(Convert.ToString("LDAP://cn=Partitions,") & sRootDomainDn)

        Dim itemSearcher As New DirectorySearcher(itemEntryConfig)

        itemSearcher.SearchScope = SearchScope.OneLevel

        itemSearcher.PropertiesToLoad.Add("netbiosname")

        ' Partition crossRef objects map a DNS root to its NetBIOS name, so msDomainName must
        ' still hold the DNS form here, e.g. "corp.local" becomes "CORP"; if nothing matches, the
        ' value stays unchanged.
        itemSearcher.Filter = [String].Format("(&(objectcategory=Crossref)(dnsRoot={0})(netBIOSName=*))", msDomainName)

        Dim NetbiosSearchResult As SearchResult = itemSearcher.FindOne()

        If NetbiosSearchResult IsNot Nothing Then
            msDomainName = NetbiosSearchResult.Properties("netbiosname")(0).ToString()
        End If
        itemSearcher.Dispose()
        itemEntryConfig.Dispose()
    End Sub

    Private Sub frmAD_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CenterToParent()
    End Sub

    ''' <summary>
    ''' txtOU is hidden and only written by the tree selection, so every node selection reloads the
    ''' group list synchronously on the form thread.
    ''' </summary>
    Private Sub txtOU_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOU.TextChanged
        Me.Cursor = Cursors.WaitCursor
        UpdateGroups()
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub UpdateGroups()
        ' This context uses the process's own domain and credentials, not msDomainController,
        ' msUsername or msPassword.
        Dim context As New PrincipalContext(ContextType.Domain)
        Dim group As New GroupPrincipal(context)
        ' Define the Principal searcher
        Dim search As New PrincipalSearcher(group)
        Dim ouString As String = txtOU.Text.ToUpper

        ' With a "CN=" in the path, only that first relative name, e.g. "CN=USERS", is kept as the
        ' match text; otherwise the whole upper-cased path is used, so groups in nested OUs match
        ' too.
        Dim index As Integer = ouString.IndexOf("CN=")
        If index > -1 Then
            ouString = ouString.Substring(index)
            index = ouString.IndexOf(",")
            If index > -1 Then
                ouString = ouString.Substring(0, index)
            End If
        End If
        lstAD.Items.Clear()
        For Each p As Principal In search.FindAll()
            ' Matching is a case-insensitive substring test on each group's distinguished name,
            ' across every group found in the current user's domain.
            If p.DistinguishedName.ToUpper.Contains(ouString) Then
                lstAD.Items.Add(p.Name)
            End If
            p.Dispose()
        Next
        search.Dispose()
        group.Dispose()
        context.Dispose()
    End Sub


    Private Sub InitialLoad()
        Try
            If String.IsNullOrEmpty(msDomainName) Then
                msDomainName = ActiveDirectoryHelper.GetLocalDomainName()
            End If
            If String.IsNullOrEmpty(msDomainController) Then
                msDomainController = ActiveDirectoryHelper.GetSingleDomainController(msDomainName, msUsername, msPassword)
            End If
            Dim tRoot As New AdTreeNode()
            Using oDomainRootDSE As DirectoryEntry = Domain.GetDomain(ActiveDirectoryHelper.GetDomainContext(msDomainName, msUsername, msPassword)).GetDirectoryEntry()
                ' "/" separates the server from the DN in an LDAP path, so slashes inside the DN
                ' must be escaped before LoadAdNodes builds that path.
                tRoot.DistinguishedName = CType(oDomainRootDSE.Properties("distinguishedName").Value, String).Replace("/", "\/")
            End Using

            tRoot.DisplayName = msDomainName
            tRoot.Type = AdTreeNode.AdObjectType.Domain

            InitialLoadFinished(tRoot, Nothing)
        Catch ex1 As Exception
            ' In the event of any exception during the LDAP processing, report the error
            InitialLoadFinished(Nothing, ex1.Message)
        End Try
    End Sub

    Private Sub InitialLoadFinished(ByVal RootNode As AdTreeNode, ByVal ErrorMessage As String)
        If Me.InvokeRequired() Then
            ' If called on a different thread, re-call this method on this form thread (internally calls synchronously)
            Me.Invoke(New Action(Of AdTreeNode, String)(AddressOf InitialLoadFinished), RootNode, ErrorMessage)
        Else
            If Not Me.IsDisposed Then
                ' Called method on this form thread - update relevant properties
                Try
                    If String.IsNullOrEmpty(ErrorMessage) Then
                        ' The placeholder child gives the root an expand glyph; LoadFinished
                        ' clears it before adding the real children.
                        RootNode.Nodes.Add(New AdTreeNode() With {.DisplayName = "Loading..."})

                        Me.tvAD.Nodes.Add(RootNode)
                        Dim loadThread As New Thread(New ParameterizedThreadStart(AddressOf LoadAdNodes))
                        loadThread.Start(RootNode)
                    Else
                        MessageBox.Show("The domain tree load could not be completed due to the following error: " & ErrorMessage & vbCrLf & "Verify that the domain name specified is correct (and is a fully qualified DNS domain name) and the credentials used are valid.", "Error Encountered During Domain Tree Load", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' Setting DialogResult closes a modally shown dialog with Abort.
                        Me.DialogResult = DialogResult.Abort
                    End If
                Finally
                    Me.EnableForm()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts an AdTreeNode and AdTreeNode List for appending the child objects of the provided node
    ''' </summary>
    Private Sub LoadAdNodes(ByVal RootNodeObject As Object)
        ' Current node is provided as an object due to the parameterized thread invocation
        Dim oCurrentNode As AdTreeNode = DirectCast(RootNodeObject, AdTreeNode)
        Dim listNewChildren As New List(Of AdTreeNode)
        Try
            Using tBaseNode As New DirectoryEntry("LDAP://" & Me.msDomainController & ":389/" & oCurrentNode.DistinguishedName)
                tBaseNode.AuthenticationType = AuthenticationTypes.Secure
                ' With no username set, the bind uses the current Windows credentials.
                If Not String.IsNullOrEmpty(Me.msUsername) Then
                    tBaseNode.Username = Me.msUsername
                    tBaseNode.Password = Me.msPassword
                End If
                For Each tChildItem As DirectoryEntry In tBaseNode.Children
                    Try
                        Select Case tChildItem.SchemaClassName
                            Case "organizationalUnit", "container"
                                ' Only add if the item is an organizational unit or container
                                Dim tChildNode As New AdTreeNode()
                                tChildNode.DisplayName = CType(tChildItem.Properties("name").Value, String)
                                If tChildItem.SchemaClassName = "organizationalUnit" Then
                                    tChildNode.Type = AdTreeNode.AdObjectType.OU
                                ElseIf tChildItem.SchemaClassName = "container" Then
                                    tChildNode.Type = AdTreeNode.AdObjectType.Container
                                Else
                                    tChildNode.Type = AdTreeNode.AdObjectType.Unknown
                                End If
                                ' Convert unescaped (/) to escaped (\/) forward slash characters
                                tChildNode.DistinguishedName = CType(tChildItem.Properties("distinguishedName").Value, String).Replace("/", "\/")

                                ' Search for any container - if any are found, then add a "Loading" node as a workaround to 
                                '   avoid an expandable OU node that displays no children - only add one matching node
                                For Each tNestedChildItem As DirectoryEntry In tChildItem.Children
                                    Try
                                        If tNestedChildItem.SchemaClassName = "organizationalUnit" OrElse tNestedChildItem.SchemaClassName = "container" Then
                                            tChildNode.Nodes.Add(New AdTreeNode() With {.DisplayName = "Loading..."})

                                            ' One nested container is enough to mark the node
                                            ' expandable; the Finally block still disposes the
                                            ' entry when leaving the loop.
                                            Exit For
                                        End If
                                    Finally
                                        tNestedChildItem.Dispose()
                                    End Try
                                Next
                                ' Add new child node to the collection provided
                                listNewChildren.Add(tChildNode)
                        End Select
                    Finally
                        tChildItem.Dispose()
                    End Try
                Next
            End Using

            listNewChildren.Sort()
            ' Processing is finished on another thread, so use the form thread invocation method to update relevant properties
            LoadFinished(True, Nothing, oCurrentNode, listNewChildren)
        Catch ex1 As Exception
            ' On failure no node or list is passed; LoadFinished only touches them when Success is
            ' true.
            LoadFinished(False, "The following error was encountered whilst trying to load the domain objects: " & ex1.Message, Nothing, Nothing)
        End Try
    End Sub

    Private Sub LoadFinished(ByVal Success As Boolean, ByVal Message As String, ByVal Node As AdTreeNode, ByVal NewChildren As List(Of AdTreeNode))
        ' Invoke is synchronous, so the worker thread waits until the tree has been updated.
        If Me.InvokeRequired() Then
            ' If called on a different thread, re-call this method on this form thread (internally calls synchronously)
            Me.Invoke(New Action(Of Boolean, String, AdTreeNode, List(Of AdTreeNode))(AddressOf LoadFinished), Success, Message, Node, NewChildren)
        Else
            ' The worker may finish after the dialog has closed; touching a disposed form would
            ' throw.
            If Not Me.IsDisposed Then
                ' Called method on this form thread - update relevant properties
                Try
                    If Success Then
                        Node.Nodes.Clear()
                        For x As Integer = 0 To NewChildren.Count - 1
                            Node.Nodes.Add(NewChildren(x))
                        Next
                    Else
                        MessageBox.Show(Message, "Error Encountered During Load", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Catch ex1 As Exception
                    MessageBox.Show("Error adding completed node to tree: " & ex1.Message, "Error Encountered During Node Add", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Finally
                    ' EnableForm runs even after an error so the DisableForm from BeforeExpand or
                    ' Load is always undone.
                    Me.EnableForm()
                End Try
            End If
        End If
    End Sub

    Private Sub DomainTreeView_Afterselect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvAD.AfterSelect
        Me.txtOU.Text = DirectCast(Me.tvAD.SelectedNode, AdTreeNode).DistinguishedName
    End Sub

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If tvAD.SelectedNode Is Nothing Then
            MessageBox.Show("Please select a container before clicking OK", "No Container Selected", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            ' The stored path is the selected node's DN with slashes already escaped.
            Me.msSelectedContainerPath = DirectCast(Me.tvAD.SelectedNode, AdTreeNode).DistinguishedName
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' frmAD_Load also handles MyBase.Load; this handler owns the disable/background-load sequence
    ''' that InitialLoadFinished later undoes.
    ''' </summary>
    Private Sub AdTreeViewForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.DisableForm()
        Dim initialLoadThread As New Thread(AddressOf InitialLoad)
        ' Never allow this thread to block application unload
        initialLoadThread.IsBackground = True
        initialLoadThread.Start()
    End Sub

    Private Sub DomainTreeView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvAD.BeforeExpand
        Try
            ' Setup new node for loading any child entries
            Dim tStartNode As AdTreeNode = DirectCast(e.Node, AdTreeNode)

            ' Any child, placeholder or previously loaded, triggers a reload, so each expand
            ' queries the directory again.
            If tStartNode.Nodes.Count > 0 Then
                ' Disable form to avoid duplicate load requests
                Me.DisableForm()
                ' Start the asynchronous method on a different thread
                Dim loadThread As New Thread(New ParameterizedThreadStart(AddressOf LoadAdNodes))
                loadThread.Start(tStartNode)
            End If
        Catch ex1 As Exception
            MessageBox.Show("Internal Error - Failed to get required information from expanded container node: " & ex1.Message, "Container Expand Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.EnableForm()
        End Try
    End Sub

    ''' <summary>
    ''' Used to disable interaction with important form elements whilst asynchronous processing is occuring.
    ''' </summary>
    Private Sub DisableForm()
        Me.tvAD.Enabled = False
        Me.btnOK.Enabled = False
    End Sub

    ''' <summary>
    ''' Used to re-enable interaction with important form elements upon completion of asynchronous processing.
    ''' </summary>
    Private Sub EnableForm()
        Me.tvAD.Enabled = True
        Me.btnOK.Enabled = True
    End Sub
End Class
