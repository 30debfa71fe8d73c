' A Windows Forms tab control whose page list is exposed through a TabPageCollection built over
' the base control's own page collection, and which takes part in form-load initialization through
' IInitOnFormLoad. The TabPages setter points the stored collection back at the base pages through
' SetInnerList. LoadTabsIntoControl brings the base Controls list into line with that collection
' by dropping strays and re-adding pages in collection order. Assigning ParentContainer at run
' time registers the control with its container, while in the designer the container comes from
' the designer host's root component. Writes to SelectedIndex take effect only once a window
' handle exists.
Imports System.ComponentModel
Imports VelmeNex.StrataFrame.UI
Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms

    ''' <summary>
    ''' A tab control that is able to contain other controls which can initialize themselves
    ''' upon the MainForm's load event.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Designer("VelmeNex.StrataFrame.Extensibility.TabControlDesigner, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")>
    <System.Drawing.ToolboxBitmapAttribute(GetType(System.Windows.Forms.TabControl))>
    Public Class TabControl
        Inherits System.Windows.Forms.TabControl
        Implements IInitOnFormLoad


#Region " Private Members "
        Private _Loaded As Boolean = False
        ''' <summary>
        ''' The wrapper list that TabPages exposes; it is created in the constructor and replaced
        ''' only by the TabPages setter.
        ''' </summary>
        Private _TabPages As Global.VelmeNex.StrataFrame.UI.Windows.Forms.TabPageCollection
#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Exceptions from base disposal or from clearing the page list are swallowed, so this
            ' override never throws; the list is cleared only after the base has disposed.
            Try
                MyBase.Dispose(disposing)
                _TabPages.Clear()
            Catch ex As Exception
                'throw away
            End Try
        End Sub

        ''' <summary>
        ''' Content serialization makes the designer write out the pages inside the collection
        ''' rather than assign a new collection object, and Shadows means code typed as
        ''' System.Windows.Forms.TabControl still reaches the base TabPages.
        ''' </summary>
        <System.ComponentModel.Category("StrataFrame: Framework"),
         System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)>
        Public Shadows Property TabPages As Global.VelmeNex.StrataFrame.UI.Windows.Forms.TabPageCollection
            Get
                Return _TabPages
            End Get
            Set(ByVal value As Global.VelmeNex.StrataFrame.UI.Windows.Forms.TabPageCollection)
                ' The incoming pages are first copied into the current collection after it is
                ' cleared; a Nothing value throws in the loop before anything is replaced.
                _TabPages.Clear()
                For Each tab As TabPage In value
                    _TabPages.Add(tab)
                Next
                ' The given collection then becomes the stored one and is pointed at the base
                ' control's pages, so later edits go through the new object.
                _TabPages = value
                _TabPages.SetInnerList(MyBase.TabPages)
            End Set
        End Property

        ''' <summary>
        ''' Hidden from serialization, so the designer never writes a SelectedIndex assignment into
        ''' generated code.
        ''' </summary>
        <System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Shadows Property SelectedIndex As Integer
            Get
                Return MyBase.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                ' Before the handle exists the assignment is dropped, not queued, so setting
                ' SelectedIndex during construction has no effect; the getter always reads the
                ' base value.
                If MyBase.IsHandleCreated Then
                    MyBase.SelectedIndex = value
                End If
            End Set
        End Property

        Public Sub New()
            ' The collection receives the base TabPages at construction, so it exists before the
            ' designer or any caller touches TabPages.
            _TabPages = New Global.VelmeNex.StrataFrame.UI.Windows.Forms.TabPageCollection(MyBase.TabPages)
        End Sub

        Private _IndexChanged As Boolean = False
        Public Sub LoadTabsIntoControl()
            Dim tabsToRemove As New List(Of TabPage)
            ' Removals are gathered in a separate list first so Controls is not changed while it
            ' is being enumerated.
            For Each tabFromControl As TabPage In MyBase.Controls
                If Not _TabPages.Contains(tabFromControl) Then
                    tabsToRemove.Add(tabFromControl)
                End If
            Next
            For Each tabToRemove As TabPage In tabsToRemove
                MyBase.Controls.Remove(tabToRemove)
            Next
            ' Removing and re-adding each page moves it to the end, so afterwards Controls holds
            ' exactly the pages of _TabPages in their order; with Controls A, B, C and _TabPages
            ' C, A, page B is dropped and the result is C, A.
            For Each tab As TabPage In _TabPages
                If MyBase.Controls.Contains(tab) Then
                    MyBase.Controls.Remove(tab)
                End If
                MyBase.Controls.Add(tab)
            Next
        End Sub
#Region " IInitOnFormLoad "
        'These members hide the fact that this is an InitOnFormLoad

        <EditorBrowsable(EditorBrowsableState.Never),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property ParentContainer As IContainerControl Implements IInitOnFormLoad.ParentContainer
            Get
                Try
                    ' The lookup runs only in the designer and only while nothing is stored; at
                    ' run time the getter just returns what the setter stored.
                    If _ParentContainer Is Nothing AndAlso DesignMode Then
                        Dim host As System.ComponentModel.Design.IDesignerHost =
                        CType(GetService(GetType(System.ComponentModel.Design.IDesignerHost)),
                        System.ComponentModel.Design.IDesignerHost)

                        If host IsNot Nothing Then
                            ' The root component qualifies if it implements IContainerControl or
                            ' is this control itself, and a tab control being designed as the root
                            ' gets no container.
                            If Array.IndexOf(host.RootComponent.GetType().GetInterfaces(),
                               GetType(IContainerControl)) > -1 OrElse host.RootComponent Is Me Then
                                If host.RootComponent Is Me Then
                                    _ParentContainer = Nothing
                                Else
                                    _ParentContainer = CType(host.RootComponent, IContainerControl)
                                End If
                            Else
                                ' Any other root produces a warning box and leaves the container
                                ' as Nothing.
                                MsgBox("The object that the business object has been dropped on must implement " & vbCrLf &
                                    "VelmeNex.StrataFrame.UI.Windows.Forms.IContainerControl.",
                                    MsgBoxStyle.Exclamation, "Invalid StrataFrame Container")
                                _ParentContainer = Nothing
                            End If
                        End If
                    End If
                Catch ex As Exception
                    'Throw away
                End Try
                Return _ParentContainer
            End Get
            Set(ByVal value As IContainerControl)
                ' Registration happens only at run time and only for a non-Nothing value, before
                ' the value is stored; assigning Nothing just clears the field.
                If Not DesignMode AndAlso value IsNot Nothing Then
                    value.AddObjectToInitOnLoad(Me)
                End If
                _ParentContainer = value
            End Set
        End Property
        Private _ParentContainer As IContainerControl

        <EditorBrowsable(EditorBrowsableState.Never),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property InitializationPriority As Integer Implements IInitOnFormLoad.InitializationPriority
            Get
                Return _InitializationPriority
            End Get
            Set(ByVal value As Integer)
                _InitializationPriority = value
            End Set
        End Property
        ''' <summary>
        ''' Defaults to 150, the same as TabPage; its meaning belongs to the code that reads it
        ''' through IInitOnFormLoad.
        ''' </summary>
        Private _InitializationPriority As Integer = 150

        <EditorBrowsable(EditorBrowsableState.Never)>
        Public Event ParentFormLoading() Implements IInitOnFormLoad.ParentFormLoading

        ''' <summary>
        ''' Private and bound to the interface member, so only code holding this control as
        ''' IInitOnFormLoad can raise ParentFormLoading.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Private Sub RaiseParentFormLoadingEvent() Implements IInitOnFormLoad.RaiseParentFormLoadingEvent
            RaiseEvent ParentFormLoading()
        End Sub

        ''' <summary>
        ''' The tab control does no work of its own in the initialization step.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Protected Sub InitializeObject() Implements IInitOnFormLoad.InitializeObject
        End Sub

#End Region

    End Class
End Namespace
