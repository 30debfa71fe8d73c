Imports System.ComponentModel

Namespace UI.Windows.Forms

    ''' <summary>
    ''' Provides a tree view where its nodes can support a checked-like state that allows nodes
    ''' to be checked, unchecked, and indeterminate
    ''' </summary>
    <ToolboxBitmapAttribute(GetType(System.Windows.Forms.TreeView))>
    Public Class CheckedTreeView
        Inherits TreeView

#Region " Constructors "

        Public Sub New()
            MyBase.New()

            ' create the state images
            StateImageList = New ImageList()
            ' Every state image is drawn in a 16 by 16 slot. GetClickedNode takes the check box
            ' size from this ImageSize, so changing it also moves the clickable area.
            StateImageList.ImageSize = New Size(16, 16)
            StateImageList.ColorDepth = ColorDepth.Depth16Bit

            ' add the state images
            StateImageList.Images.Add("unchecked.png", Images.Unchecked)
            ' The add order fixes the indices the rest of the class uses: unchecked 0, checked 1,
            ' intermediate 2. These also equal the Unchecked, Checked and Indeterminate values of
            ' CheckState, and GetNodeState and GetListOfNodesAtState depend on that match.
            StateImageList.Images.Add("checked.png", Images.Checked)
            StateImageList.Images.Add("intermediate.png", Images.Intermediate)

        End Sub

#End Region

#Region " Constants "

        ''' <summary>
        ''' We set the value of CheckBoxes (if someone is attempting to set it) to false because
        ''' we only want our checkboxes
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Shadows Property CheckBoxes() As Boolean
            Get
                Return MyBase.CheckBoxes
            End Get
            Set(ByVal value As Boolean)
                ' Any value passed is ignored and False is stored, so the built-in check boxes
                ' never take the place of the three state images.
                MyBase.CheckBoxes = False
            End Set
        End Property

        ''' <summary>
        ''' This hides StateImageList so users can't set it and ensures we always use our
        ''' set of images
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Browsable(False),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Shadows Property StateImageList() As ImageList
            Get
                Return MyBase.StateImageList
            End Get
            Set(ByVal value As ImageList)
                ' The value is still passed through because the constructor assigns the list here.
                ' The property is hidden from the designer, not locked.
                MyBase.StateImageList = value
            End Set
        End Property

#End Region

#Region " Events "

        ''' <summary>
        ''' Delegate providing the method signature for the NodeStateChanged event
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Delegate Sub NodeStateChangedEventHandler(ByVal sender As Object, ByVal e As TreeNodeEventArgs)

        ''' <summary>
        ''' Event raised when a node changes states
        ''' </summary>
        ''' <remarks></remarks>
        Public Event NodeStateChanged As NodeStateChangedEventHandler

        ''' <summary>
        ''' Raises the NodeStateChanged event
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnNodeStateChanged(ByVal e As TreeNodeEventArgs)
            RaiseEvent NodeStateChanged(Me, e)
        End Sub

        ''' <summary>
        ''' Event raised after the change of one or more nodes and any cascaded changes have
        ''' completed
        ''' </summary>
        ''' <remarks></remarks>
        Public Event NodeStateChangingDone As System.EventHandler

        ''' <summary>
        ''' Raises the NodeStateChangingDone event
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub OnNodeStateChangingDone()
            RaiseEvent NodeStateChangingDone(Me, EventArgs.Empty)
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Image displayed when a node is in the checked state
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("StrataFrame: Appearance"),
        Description("The image used for the checked state of nodes within the tree view."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property CheckedImage() As System.Drawing.Image
            Get
                ' Index 1 is the checked slot filled by the constructor.
                Return Me.StateImageList.Images(1)
            End Get
            Set(ByVal value As System.Drawing.Image)
                Me.StateImageList.Images(1) = value
                ' Marks the image as custom so ShouldSerializeCheckedImage lets the designer save
                ' it. ResetCheckedImage clears the mark. The other two images follow the same
                ' rule.
                _CustomCheckedImage = True
            End Set
        End Property
        Private _CustomCheckedImage As Boolean = False

        ''' <summary>
        ''' Image displayed when a node is in the intermediate state
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("StrataFrame: Appearance"),
        Description("The image used for the intermediate state of nodes within the tree view."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property IntermediateImage() As System.Drawing.Image
            Get
                Return StateImageList.Images(2)
            End Get
            Set(ByVal value As System.Drawing.Image)
                Me.StateImageList.Images(2) = value
                _CustomIntermediateImage = True
            End Set
        End Property
        Private _CustomIntermediateImage As Boolean = False

        ''' <summary>
        ''' Image displayed when a node is in the unchecked state
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <Category("StrataFrame: Appearance"),
        Description("The image used for the unchecked state of nodes within the tree view."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property UncheckedImage() As System.Drawing.Image
            Get
                Return Me.StateImageList.Images(0)
            End Get
            Set(ByVal value As System.Drawing.Image)
                Me.StateImageList.Images(0) = value
                _CustomUncheckedImage = True
            End Set
        End Property
        Private _CustomUncheckedImage As Boolean = False

#End Region

#Region " Methods "

        ''' <summary>
        ''' Sets a nodes state to Checked if the node is being set checked or sets the
        ''' state to unchecked if the node is being unchecked
        ''' </summary>
        ''' <param name="Node"></param>
        ''' <param name="Checked"></param>
        ''' <remarks></remarks>
        Private Sub CascadeChildNodeState(ByVal Node As TreeNode, ByVal Checked As Boolean)
            ' A child is never set indeterminate here. The whole subtree takes the clicked node's
            ' checked or unchecked value.
            If Checked Then
                SetNodeImageState(Node, 1)
            Else
                SetNodeImageState(Node, 0)
            End If

            ' set the state of all the child nodes
            For Each ChildNode As TreeNode In Node.Nodes
                CascadeChildNodeState(ChildNode, Checked)
            Next
        End Sub

        ''' <summary>
        ''' Evaluates the state images of child nodes and determines the state of the parent
        ''' </summary>
        ''' <param name="Node"></param>
        ''' <remarks></remarks>
        Private Sub CascadeParentNodeState(ByVal Node As TreeNode)
            ' These flags mean that at least one child was seen in that state, not that all
            ' children were. Example: children checked, checked give checked; checked, unchecked
            ' give indeterminate; any indeterminate child gives indeterminate.
            Dim AllChecked As Boolean = False
            Dim AllUnchecked As Boolean = False
            Dim AllIndeterminate As Boolean = False

            ' determine the state of the child nodes
            For Each Child As TreeNode In Node.Nodes
                ' A child without a state image (index -1) matches no case and is ignored. If no
                ' child has a state, the parent ends up unchecked.
                Select Case Child.StateImageIndex
                    Case 0
                        AllUnchecked = True
                    Case 1
                        AllChecked = True
                    Case 2
                        AllIndeterminate = True
                End Select

                ' stop processing once the parent is known to be indeterminate
                If AllChecked AndAlso AllUnchecked Then
                    ' Once both checked and unchecked have been seen the result is indeterminate,
                    ' so the remaining children need not be read.
                    Exit For
                End If
                If AllIndeterminate Then
                    Exit For
                End If
            Next

            ' set the state of the parent node
            If (AllChecked AndAlso AllUnchecked) OrElse AllIndeterminate Then
                ' mixed child states, set to indeterminate
                SetNodeImageState(Node, 2)
            Else
                If AllChecked Then
                    SetNodeImageState(Node, 1)  ' set to checked
                Else
                    SetNodeImageState(Node, 0)  ' set to unchecked
                End If
            End If

            ' recurse up the parent nodes
            If Not Node.Parent Is Nothing Then
                ' Each ancestor is recomputed in turn up to the root, so a change deep in the tree
                ' can alter every level above it.
                CascadeParentNodeState(Node.Parent)
            End If
        End Sub

        ''' <summary>
        ''' Returns the node that was clicked on at the location provided.  If the location
        ''' is not on the checked box of a node, then nothing is returned.  We can't use
        ''' HitTest.Location of the treeview here, because we need to know if it was the
        ''' checkbox of a node that was clicked on
        ''' </summary>
        ''' <param name="Location"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetClickedNode(ByVal Location As Point) As TreeNode
            ' find out which node (if any) has been clicked on
            Dim ClickedNode As TreeNode = Nothing

            ' GetNodeAt provides the node at the location, if any
            ClickedNode = Me.GetNodeAt(Location)
            If Not (ClickedNode Is Nothing) Then
                ' check if it has a state image
                If Not (ClickedNode.StateImageIndex <> -1) Then
                    ClickedNode = Nothing
                Else
                    ' figure out where the checkbox is, if the mouse wasn't over the checkbox, then
                    ' we don't want to intercept the click
                    Dim CheckboxLocation As Rectangle
                    Dim CheckboxLeft As Integer
                    Dim CheckboxTop As Integer
                    If Me.ImageList Is Nothing Then
                        ' The box is taken to end 3 pixels left of the node's text bounds.
                        ' Example: Bounds.Left 40 and a 16 wide state image give a box from 21 to
                        ' 36.
                        CheckboxLeft = (ClickedNode.Bounds.Left - 3) - Me.StateImageList.ImageSize.Width
                    Else
                        ' A node image from ImageList sits between the box and the text, so the
                        ' box moves further left by that width: 40 - 3 - 16 - 16 gives 5.
                        CheckboxLeft = ((ClickedNode.Bounds.Left - 3) - Me.StateImageList.ImageSize.Width) - Me.ImageList.ImageSize.Width
                    End If
                    ' The box is aligned to the bottom of the row. Top 20, Height 18 and a 16 high
                    ' image give a top of 22.
                    CheckboxTop = ClickedNode.Bounds.Top + (ClickedNode.Bounds.Height - Me.StateImageList.ImageSize.Height)
                    ' Rectangle.Contains excludes the right and bottom edges, so a click exactly
                    ' at Left + Width misses the box.
                    CheckboxLocation = New Rectangle(CheckboxLeft, CheckboxTop, Me.StateImageList.ImageSize.Width, Me.StateImageList.ImageSize.Height)

                    ' if the mouse doesn't click on the checkbox, then return nothing
                    If Not CheckboxLocation.Contains(Location) Then
                        ClickedNode = Nothing
                    End If
                End If
            End If
            Return ClickedNode
        End Function

        ''' <summary>
        ''' Toggles the state of the node whose checkbox was clicked at the given location
        ''' </summary>
        ''' <param name="Location"></param>
        ''' <remarks></remarks>
        Private Sub HandleClick(ByVal Location As Point)
            ' find out which node (if any) has been clicked on
            Dim ClickedNode As TreeNode = GetClickedNode(Location)
            ' NodeStateChangingDone fires once per handled click, after the node, its subtree and
            ' its ancestors are all updated. NodeStateChanged has already fired for each node that
            ' changed.
            If Not (ClickedNode Is Nothing) Then
                ' toggle the state of the node
                Select Case ClickedNode.StateImageIndex
                    Case 0
                        SetNodeState(ClickedNode, True)
                    Case 1
                        SetNodeState(ClickedNode, False)
                    ' An indeterminate node becomes checked, not unchecked. Only a checked node is
                    ' cleared.
                    Case 2
                        SetNodeState(ClickedNode, True)
                End Select

                ' fire the NodeStateChangingDone event
                OnNodeStateChangingDone()
            End If
        End Sub

        ''' <summary>
        ''' Used by the designer's Reset command. It restores the built-in image and clears the
        ''' custom mark, so the property is no longer serialized.
        ''' </summary>
        Private Sub ResetCheckedImage()
            StateImageList.Images(1) = Images.Checked
            _CustomCheckedImage = False
        End Sub

        Private Sub ResetIntermediateImage()
            StateImageList.Images(2) = Images.Intermediate
            _CustomIntermediateImage = False
        End Sub

        Private Sub ResetUncheckedImage()
            StateImageList.Images(0) = Images.Unchecked
            _CustomUncheckedImage = False
        End Sub

        ''' <summary>
        ''' Handles changing the tree node's state image.
        ''' </summary>
        ''' <param name="Node">Node whose state image is being changed.</param>
        ''' <param name="State">State image index being set on the node.</param>
        ''' <remarks>Raises the NodeStateChanged event if the state of the node is being changed.</remarks>
        Private Sub SetNodeImageState(ByVal Node As TreeNode, ByVal State As Integer)
            ' Compared before the assignment so NodeStateChanged fires only for real changes.
            ' Cascades that reach nodes already in the target state raise nothing.
            Dim Changing As Boolean = Node.StateImageIndex <> State
            Node.StateImageIndex = State
            If Changing Then
                OnNodeStateChanged(New TreeNodeEventArgs(Node))
            End If
        End Sub

        Private Function ShouldSerializeCheckedImage() As Boolean
            Return _CustomCheckedImage
        End Function

        Private Function ShouldSerializeIntermediateImage() As Boolean
            Return _CustomIntermediateImage
        End Function

        Private Function ShouldSerializeUncheckedImage() As Boolean
            Return _CustomUncheckedImage
        End Function

#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' Whenever a node is expanded or collapsed, we set ChangingNode to true (during the
        ''' expand or collapse). This allows us to ignore a click/double click during an expand
        ''' or collapse (which raise clicks), which we don't want to react to
        ''' </summary>
        ''' <remarks></remarks>
        Private _ChangingNode As Boolean = False
        Protected Overrides Sub OnBeforeCollapse(ByVal e As TreeViewCancelEventArgs)
            ' Stays True until the next mouse down or mouse up, so clicks that arrive before then
            ' are not treated as box clicks.
            Me._ChangingNode = True
            MyBase.OnBeforeCollapse(e)
        End Sub
        Protected Overrides Sub OnBeforeExpand(ByVal e As TreeViewCancelEventArgs)
            Me._ChangingNode = True
            MyBase.OnBeforeExpand(e)
        End Sub
        ''' <summary>
        ''' Handles mouse click to determine if node state needs to be toggled (i.e. Clicked on
        ''' a checkbox)
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            ' HandleClick runs before the base call, so MouseClick subscribers already see the new
            ' state.
            If Not Me._ChangingNode Then
                HandleClick(e.Location)
            End If
            MyBase.OnMouseClick(e)
        End Sub
        ''' <summary>
        ''' Handles mouse click to determine if node state needs to be toggled (i.e. Clicked on
        ''' a checkbox)
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            ' Handled like a single click so the second click of a quick pair still toggles the
            ' box.
            If Not Me._ChangingNode Then
                HandleClick(e.Location)
            End If
            MyBase.OnMouseDoubleClick(e)
        End Sub
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            ' A new press starts a fresh click, so a guard left by a code or keyboard expand or
            ' collapse is cleared here.
            Me._ChangingNode = False
            MyBase.OnMouseDown(e)
        End Sub
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            ' The expand and collapse guard is cleared here and on mouse down.
            Me._ChangingNode = False
            MyBase.OnMouseUp(e)
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Returns an array of nodes from across the entire CheckedTreeView that match the 
        ''' designated state.
        ''' </summary>
        ''' <param name="State"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetListOfNodesAtState(State As CheckState) As TreeNode()
            ' Root nodes are visited in tree order, and each subtree is visited node first, then
            ' its children.
            Dim Results As New List(Of TreeNode)

            For Each Node As TreeNode In Me.Nodes
                Results.AddRange(GetListOfNodesAtState(State, Node))
            Next

            Return Results.ToArray
        End Function

        ''' <summary>
        ''' Returns an array of nodes from within the designated node that match the designated
        ''' state.
        ''' </summary>
        ''' <param name="State"></param>
        ''' <param name="Node"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetListOfNodesAtState(State As CheckState, Node As TreeNode) As TreeNode()
            Dim Results As New List(Of TreeNode)

            ' CInt of a CheckState gives 0, 1 or 2, which compares directly with the state image
            ' index.
            If Node.StateImageIndex = CInt(State) Then
                Results.Add(Node)
            End If
            For Each ChildNode As TreeNode In Node.Nodes
                Results.AddRange(GetListOfNodesAtState(State, ChildNode))
            Next

            Return Results.ToArray
        End Function

        ''' <summary>
        ''' Returns the check state of the node
        ''' </summary>
        ''' <param name="Node"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetNodeState(ByVal Node As TreeNode) As CheckState
            Select Case Node.StateImageIndex
                Case 0
                    Return CheckState.Unchecked
                Case 1
                    Return CheckState.Checked
                Case 2
                    Return CheckState.Indeterminate
            End Select
            ' Any other index, including -1 for no state image, reports Unchecked.
            Return CheckState.Unchecked
        End Function

        ''' <summary>
        ''' Sets the state of a node (and its children recursively) to checked or unchecked
        ''' </summary>
        ''' <param name="Node"></param>
        ''' <param name="Checked"></param>
        ''' <remarks></remarks>
        Public Sub SetNodeState(ByVal Node As TreeNode, ByVal Checked As Boolean)
            ' The node's own index is set first because CascadeParentNodeState reads it among its
            ' parent's children. Calls from code raise NodeStateChanged for each changed node but
            ' never NodeStateChangingDone; only a click raises that event.
            If Checked Then
                SetNodeImageState(Node, 1)
            Else
                SetNodeImageState(Node, 0)
            End If

            ' set the state of all the child nodes
            For Each ChildNode As TreeNode In Node.Nodes
                CascadeChildNodeState(ChildNode, Checked)
            Next

            ' set the state of all the parent nodes
            If Not Node.Parent Is Nothing Then
                CascadeParentNodeState(Node.Parent)
            End If
        End Sub

#End Region

    End Class

End Namespace
