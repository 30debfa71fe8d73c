' A user control for a browse dialog window. When it loads, it walks its child controls and gives
' its business object to each bindable control that does not yet have one. Callers on any thread
' can raise its RowChanged event. BusinessObject must be assigned before the Load event, or the
' load-time walk will not pick it up. The two window reference properties can be set only inside
' this assembly and are hidden from the designer, so they are never written into form code.
Imports VelmeNex.StrataFrame.Business
Imports VelmeNex.StrataFrame.Extensibility
Imports System.ComponentModel

Namespace UI.Windows.Forms
<ToolboxItem(False), DefaultEvent("RowChanged"), HideFromExtensibility()> _
Partial Public Class BrowseDialogInformationPanel
    Inherits UserControl
    Implements IBrowseDialogInformationPanel

#Region " Events "

    Public Event RowChanged(ByVal e As BrowseDialogRowChangedEventArgs)
    ''' <summary>
    ''' Matches the RowChanged signature so that InvokeRowChanged can be wrapped and passed to
    ''' Control.Invoke.
    ''' </summary>
    Private Delegate Sub RowChanged_Delegate(ByVal e As BrowseDialogRowChangedEventArgs)

    Private Sub InvokeRowChanged(ByVal e As BrowseDialogRowChangedEventArgs)
        RaiseEvent RowChanged(e)
    End Sub

    Public Sub RaiseRowChangedEvent(ByVal e As BrowseDialogRowChangedEventArgs) Implements IBrowseDialogInformationPanel.RaiseRowChangedEvent
        ' Invoke runs InvokeRowChanged on the thread that owns the control's handle and blocks the
        ' caller until the handlers return, so subscribers may touch UI controls even when the row
        ' change comes from a worker thread.
        If InvokeRequired Then
            Invoke(New RowChanged_Delegate(AddressOf InvokeRowChanged), New Object() {e})
        Else
            InvokeRowChanged(e)
        End If
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Recurses depth first through every nested Controls collection. A bindable control gets the
    ''' panel's business object only if it has none and its BindingField is non-blank. For example,
    ''' a text box with BindingField " Name " and no business object is assigned, while one with
    ''' BindingField "" is skipped.
    ''' </summary>
    Private Sub AssociateBusinessObject(ByVal ParentControl As Control)
        Dim c As Control

        For Each c In ParentControl.Controls
            If c.GetType.GetInterface("IBusinessBindable", True) IsNot Nothing Then
                Dim Bindable As IBusinessBindable = DirectCast(c, IBusinessBindable)

                If Bindable.BusinessObject Is Nothing AndAlso Bindable.BindingField.Trim.Length > 0 Then
                    Bindable.BusinessObject = _BusinessObject
                End If
                Bindable = Nothing
            End If
            ' Containers are descended whether or not they are bindable themselves.
            If c.Controls.Count > 0 Then
                AssociateBusinessObject(c)
            End If
        Next
    End Sub

#End Region

    Private _BusinessObjectType As String = ""

    Private Sub ResetBusinessObjectType()
        _BusinessObjectType = ""
    End Sub

    ''' <summary>
    ''' Designer convention: the property is written into form code only when it holds
    ''' non-whitespace text, and ResetBusinessObjectType restores the empty default.
    ''' </summary>
    Private Function ShouldSerializeBusinessObjectType() As Boolean
        Return _BusinessObjectType.Trim.Length > 0
    End Function

    Public Property BusinessObjectType() As String Implements IBrowseDialogInformationPanel.BusinessObjectType
        Get
            Return _BusinessObjectType
        End Get
        Set(ByVal Value As String)
            _BusinessObjectType = Value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Description("A reference to the active browse dialog control.")> _
    Public Property BrowseDialogReference() As BrowseDialog Implements IBrowseDialogInformationPanel.BrowseDialogReference
        Get
            Return _BrowseDialogReference
        End Get
        Friend Set(ByVal Value As BrowseDialog)
            _BrowseDialogReference = Value
        End Set
    End Property
    Private _BrowseDialogReference As BrowseDialog

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Description("A reference to the active browse dialog window on which this control sits when created.")> _
    Public Property BrowseDialogWindowReference() As BrowseDialogWindow Implements IBrowseDialogInformationPanel.BrowseDialogWindowReference
        Get
            Return _BrowseDialogWindowReference
        End Get
        Friend Set(ByVal Value As BrowseDialogWindow)
            _BrowseDialogWindowReference = Value
        End Set
    End Property
    Private _BrowseDialogWindowReference As BrowseDialogWindow

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property BusinessObject() As BusinessLayer Implements IBrowseDialogInformationPanel.BusinessObject
        Get
            Return _BusinessObject
        End Get
        Set(ByVal Value As BusinessLayer)
            _BusinessObject = Value
        End Set
    End Property
    Private _BusinessObject As BusinessLayer

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The association runs only here, once per load, so a business object assigned afterwards
    ''' reaches no child control.
    ''' </summary>
    Private Sub BrowseDialogInformationPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AssociateBusinessObject(Me)
    End Sub

End Class
End Namespace
