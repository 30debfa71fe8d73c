Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Extensibility

Namespace UI.Windows.Forms

    <ToolboxItem(False)> _
    <DefaultEvent("RowChanged")> _
    <HideFromExtensibility()> _
    Partial Public Class BrowseDialogInformationPanel : Inherits UserControl : Implements IBrowseDialogInformationPanel

#Region "Event-Related Methods"

        ''' <summary>
        ''' Raises the <see cref="BrowseDialogInformationPanel.RowChanged" /> event.
        ''' </summary>
        ''' <param name="e">A <see cref="BrowseDialogRowChangedEventArgs" /> object which contains the 
        '''  data related to the event.</param>
        Private Sub InvokeRowChanged(ByVal e As BrowseDialogRowChangedEventArgs)

            'Raise the event if it is assigned
            RaiseEvent RowChanged(e)

        End Sub

        ''' <summary>
        ''' Raises the <see cref="BrowseDialogInformationPanel.RowChanged" /> event
        ''' </summary>
        ''' <param name="e">A <see cref="BrowseDialogRowChangedEventArgs" /> object which contains
        ''' the data related to the event.</param>
        ''' <remarks>This method does the work of firing the 
        ''' <see cref="BrowseDialogInformationPanel.RowChanged" /> event.
        ''' If derived from the <see cref="IBrowseDialogInformationPanel" /> interface, this should be called
        ''' to execute the event.</remarks>
        Public Sub RaiseRowChangedEvent(ByVal e As BrowseDialogRowChangedEventArgs)

            ' Control.Invoke blocks the calling thread until the RowChanged handlers finish on the
            ' UI thread. InvokeRequired is False while no window handle exists, in which case the
            ' handlers run on the calling thread.
            If Me.InvokeRequired Then

                'Invoke the method
                Me.Invoke(New RowChanged_Delegate(AddressOf InvokeRowChanged), New Object() {e})

            Else

                'Invoke the method
                InvokeRowChanged(e)

            End If

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Determines whether or not the <see cref="BrowseDialogInformationPanel.BusinessObjectType" /> property
        ''' should be automatically serialzed when the form is serialized.
        ''' </summary>
        ''' <returns>True is the serialization method returns true, otherwise False.</returns>
        ''' <remarks>This is used by the forms designer to determine whether or not to serialze the value for the property.</remarks>
        Private Function ShouldSerializeBusinessObjectType() As Boolean

            ' Whitespace-only values are not serialized; the property counts as set only once it
            ' holds a non-blank character.
            Return (_BusinessObjectType.Trim.Length > 0)

        End Function

        ''' <summary>
        ''' Resets the <see cref="BrowseDialogInformationPanel.BusinessObjectType" /> property to its default value.
        ''' </summary>
        ''' <remarks>This is used by the forms designer to reset the value of the property</remarks>
        Private Sub ResetBusinessObjectType()

            ' Matches the DefaultValue of "", so the designer then treats the property as
            ' unchanged.
            _BusinessObjectType = ""

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the full class name of the <see cref="BusinessLayer" /> object
        ''' which is referred to by <see cref="BrowseDialog.BusinessObject" /> property.
        ''' </summary>
        ''' <value>A <b>String</b> representing the full class name of the business layer object.</value>
        ''' <remarks>This is used for design-purposes only.  It facilitates binding the business
        ''' object to particular controls in the container.</remarks>
        <Category("Data")> _
        <DefaultValue("")> _
        <Description("Gets or sets the full class name of the business object to which this control refers.")> _
        Public Property BusinessObjectType() As String = "" Implements IBrowseDialogInformationPanel.BusinessObjectType

        ''' <summary>
        ''' Gets or sets a reference to the active <see cref="BrowseDialog" />object of which this control is a part.
        ''' </summary>
        ''' <value>A <see cref="BrowseDialog" /> object.</value>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("A reference to the active browse dialog control.")> _
        Public Property BrowseDialogReference() As BrowseDialog

            Get

                Return _BrowseDialogReference

            End Get

            Friend Set(ByVal value As BrowseDialog)

                _BrowseDialogReference = value

            End Set

        End Property

        ''' <summary>
        ''' Gets or sets a reference to the active <see cref="BrowseDialogWindow" />object of which this control is a part.
        ''' </summary>
        ''' <value>A <see cref="BrowseDialogWindow" /> object.</value>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Description("A reference to the active browse dialog window on which this control sits when created.")> _
        Public Property BrowseDialogWindowReference() As BrowseDialogWindow

            Get

                Return _BrowseDialogWindowReference

            End Get

            Friend Set(ByVal value As BrowseDialogWindow)

                _BrowseDialogWindowReference = value

            End Set

        End Property

        ''' <summary>
        ''' Gets or sets a reference to the active <see cref="BrowseDialog" />.<see cref="BrowseDialog.BusinessObject" />
        ''' </summary>
        ''' <value>The current default <see cref="BusinessLayer" />-derived object in the dialog.</value>
        Public Property BusinessObject() As BusinessLayer

        'Create a new BrowseDialogInformationPanel
        Public Sub New()

            InitializeComponent()

        End Sub

        ''' <summary>
        ''' Associates a newly created business object with the active control.
        ''' </summary>
        ''' <param name="ParentControl">A <see cref="System.Windows.Forms.Control" />-derived object.</param>
        ''' <remarks>This method of binding is distinct from design time binding. It is automotically called
        ''' for all non-design time creation when the <see cref="UserControl" /> is new.  This allows binding
        ''' to all of the sub-controls with the new business object.</remarks>
        Private Sub AssociateBusinessObject(ByVal ParentControl As Control)

            ' Walks the whole control tree depth-first. A control receives the panel's
            ' BusinessObject only if it exposes IBusinessBindable (matched by interface name,
            ' ignoring case), has no BusinessObject yet, and has a non-blank BindingField.
            ' Controls bound at design time therefore keep their own object.
            For Each oControl As Control In ParentControl.Controls

                'Assign the business object assuming that the object does not already
                'have a data source.
                If oControl.GetType.GetInterface("IBusinessBindable", True) IsNot Nothing Then

                    With CType(oControl, IBusinessBindable)

                        'See if we have a data source associated
                        'if not, then we will assign the data source
                        If .BusinessObject Is Nothing AndAlso .BindingField.Trim.Length > 0 Then _
                            .BusinessObject = DirectCast(_BusinessObject, VelmeNex.StrataFrame.Business.BusinessLayerBase)

                    End With


                End If

                'If we have subcontrols then make the call
                'to associate to the subcontrols
                If oControl.Controls.Count > 0 Then

                    ' Children are searched even when their parent control was itself bound.
                    AssociateBusinessObject(oControl)

                End If

            Next

        End Sub

        ''' <summary>
        ''' Runs when Load is raised. BusinessObject must be set before that point, or the bindable
        ''' controls receive Nothing and this panel does not revisit them.
        ''' </summary>
        Private Sub BrowseDialogInformationPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            'Associate the business objects in every sub-control
            AssociateBusinessObject(Me)

        End Sub

#End Region

    End Class

End Namespace
